' Stands in for SpreadsheetLight (an .xlsx writer): the members the Excel export uses, handed on to
' ClosedXML, which writes the workbook.
Imports System.Globalization
Imports ClosedXML.Excel

Public Class SLDocument
    Private ReadOnly kitap As New XLWorkbook()
    Private ReadOnly sayfa As IXLWorksheet = kitap.Worksheets.Add("Sheet1")

    ''' <summary>
    ''' Unlike SpreadsheetLight, whose SetCellValue and SetCellStyle return a Boolean telling
    ''' whether the cell reference was valid, these are Subs, so a caller gets no such result from
    ''' this stub.
    ''' </summary>
    Public Sub SetCellValue(cellReference As String, data As Boolean)
        sayfa.Cell(cellReference).SetValue(data)
    End Sub

    Public Sub SetCellValue(cellReference As String, data As Integer)
        sayfa.Cell(cellReference).SetValue(data)
    End Sub

    Public Sub SetCellValue(cellReference As String, data As Double)
        sayfa.Cell(cellReference).SetValue(data)
    End Sub

    Public Sub SetCellValue(cellReference As String, data As DateTime)
        sayfa.Cell(cellReference).SetValue(data)
    End Sub

    Public Sub SetCellValue(cellReference As String, data As String)
        Metin(sayfa.Cell(cellReference), data)
    End Sub

    Public Sub SetCellValue(rowIndex As Integer, columnIndex As Integer, data As Boolean)
        sayfa.Cell(rowIndex, columnIndex).SetValue(data)
    End Sub

    Public Sub SetCellValue(rowIndex As Integer, columnIndex As Integer, data As Integer)
        sayfa.Cell(rowIndex, columnIndex).SetValue(data)
    End Sub

    Public Sub SetCellValue(rowIndex As Integer, columnIndex As Integer, data As Double)
        sayfa.Cell(rowIndex, columnIndex).SetValue(data)
    End Sub

    Public Sub SetCellValue(rowIndex As Integer, columnIndex As Integer, data As DateTime)
        sayfa.Cell(rowIndex, columnIndex).SetValue(data)
    End Sub

    Public Sub SetCellValue(rowIndex As Integer, columnIndex As Integer, data As String)
        Metin(sayfa.Cell(rowIndex, columnIndex), data)
    End Sub

    ' Text that begins with "=" is a formula.
    Private Shared Sub Metin(hucre As IXLCell, data As String)
        If data.StartsWith("=") Then
            hucre.FormulaA1 = data
        Else
            hucre.SetValue(data)
        End If
    End Sub

    ' The number is given as text in the file's own form, with a point.
    Public Sub SetCellValueNumeric(rowIndex As Integer, columnIndex As Integer, data As String)
        sayfa.Cell(rowIndex, columnIndex).SetValue(Double.Parse(data, CultureInfo.InvariantCulture))
    End Sub

    Public Function CreateStyle() As SLStyle
        Return New SLStyle()
    End Function

    ' The cell takes the style as it is now; a later change to the style does not reach it.
    Public Sub SetCellStyle(cellReference As String, style As SLStyle)
        sayfa.Cell(cellReference).Style.NumberFormat.Format = style.FormatCode
    End Sub

    Public Sub SetCellStyle(rowIndex As Integer, columnIndex As Integer, style As SLStyle)
        sayfa.Cell(rowIndex, columnIndex).Style.NumberFormat.Format = style.FormatCode
    End Sub

    Public Sub SaveAs(fileName As String)
        kitap.SaveAs(fileName)
    End Sub
End Class

Public Class SLStyle
    Public Property FormatCode As String
End Class

Public Class SLConvert
    Public Shared Function ToCellReference(rowIndex As Integer, columnIndex As Integer) As String
        Return XLHelper.GetColumnLetterFromNumber(columnIndex) & rowIndex
    End Function

    Public Shared Function ToCellRange(startRowIndex As Integer, startColumnIndex As Integer, endRowIndex As Integer, endColumnIndex As Integer) As String
        Return ToCellReference(startRowIndex, startColumnIndex) & ":" & ToCellReference(endRowIndex, endColumnIndex)
    End Function
End Class
