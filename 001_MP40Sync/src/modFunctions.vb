' Downloads JSON from a URL and turns it into a DataTable by converting the JSON to XML and
' loading that XML into a DataSet. GetJSON first tries the single-root wrapping in
' ConvertJsonStringToDataSet. If that throws, it converts through an XML node built with "root"
' and "array" names and hands its markup to ConvertJSONToDataSet_Complex. Only the first table of
' the resulting DataSet is returned, and any failure is logged and yields Nothing.
Imports System.IO
Imports System.Xml

Module modFunctions

    Public Function GetJSON(ByVal query As String) As DataTable

        Try
            Dim wc As New Net.WebClient
            wc.Encoding = System.Text.Encoding.UTF8
            ' These settings are process-wide, so every later request in the process uses them
            ' too, not only this download.
            Net.ServicePointManager.Expect100Continue = True
            Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            Dim jSonResponse = wc.DownloadString(query)
            _logging.LogMessageToFile("GetJSON: " & query)
            _logging.LogMessageToFile("GetJSON: " & jSonResponse)

            Dim output As DataSet
            Try
                output = ConvertJsonStringToDataSet(jSonResponse)
            Catch ex As Exception
                output = ConvertJSONToDataSet_Complex(JsonDataTable.JsonExtensions.DeserializeXmlNode(jSonResponse, "root", "array").InnerXml)
            End Try

            ' When neither conversion produced a table, the function ends without Return and so
            ' gives Nothing.
            If output IsNot Nothing AndAlso output.Tables.Count > 0 Then

                Return output.Tables(0)

            End If

        Catch ex As Exception

            _logging.LogMessageToFile("GetJSON error: " & ex.Message)

        End Try

    End Function

    Public Function ConvertJsonStringToDataSet(jsonString As String) As DataSet

        Try

            Dim xmlDoc As XmlDocument = New XmlDocument()

            ' Wraps the object under one root, e.g. {"a":1} becomes { "rootNode": {"a":1} }. Only its own
            ' outer braces are taken off, so a nested object at either end stays whole.
            jsonString = "{ ""rootNode"": {" + Text.RegularExpressions.Regex.Replace(jsonString.Trim(), "^\{|\}$", "") + "} }"
            xmlDoc = Newtonsoft.Json.JsonConvert.DeserializeXmlNode(jsonString)

            Dim ds As DataSet = New DataSet()
            ds.ReadXml(New XmlNodeReader(xmlDoc))

            Return ds

        Catch ex As Exception

            ' Any parse failure comes out as ArgumentException, which GetJSON catches to switch to
            ' the second conversion path.
            Throw New ArgumentException(ex.Message)

        End Try

    End Function

    Public Function ConvertJSONToDataSet_Complex(jsondata As String) As DataSet

        Dim sr As StringReader = Nothing

        Dim xtr As XmlTextReader = Nothing

        Try

            Dim ds As DataSet = New DataSet()

            sr = New StringReader(jsondata)

            xtr = New XmlTextReader(sr)
            ' With no resolver, external DTDs or entities named in the input are not fetched.
            xtr.XmlResolver = Nothing

            ds.ReadXml(xtr)

            Return ds

        Catch ex As Exception

            ' Returning Nothing here makes GetJSON return Nothing instead of raising.
            Return Nothing

        Finally

            If xtr IsNot Nothing Then xtr.Close()

        End Try

    End Function

End Module
