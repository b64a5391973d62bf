Imports System.Xml
Imports Newtonsoft.Json

Namespace JsonDataTable
    Public Module JsonExtensions
        ''' <summary>
        ''' Turns a JSON array into an XmlDocument whose root element rootName holds one arrayName
        ''' element per item.
        ''' </summary>
        Public Function DeserializeXmlNode(ByVal json As String, ByVal rootName As String, ByVal arrayName As String) As XmlDocument
            Return JsonConvert.DeserializeXmlNode("{""" & arrayName & """:" & json & "}", rootName)
        End Function
    End Module
End Namespace
