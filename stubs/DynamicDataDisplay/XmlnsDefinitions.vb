' Stands in for the XAML namespace mapping of DynamicDataDisplay: the URI the markup uses names these CLR namespaces.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://research.microsoft.com/DynamicDataDisplay/1.0", "Microsoft.Research.DynamicDataDisplay")>
<Assembly: XmlnsDefinition("http://research.microsoft.com/DynamicDataDisplay/1.0", "Microsoft.Research.DynamicDataDisplay.DataSources")>
