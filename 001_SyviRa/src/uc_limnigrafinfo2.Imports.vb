Imports SyviRa.PHS_Toolkit


Imports System.Data.SqlClient
Imports System.Net.Mail
Imports PHS.Modbus

Imports System.ServiceModel

Imports Oracle.ManagedDataAccess.Client
Imports SpreadsheetLight
Imports System.Windows.Interop
Imports Microsoft.Office.Interop

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

End Class
