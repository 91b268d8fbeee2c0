' Helpers for reaching the mod server. The server address is the first line of host.dat beside the
' application, or Nothing if that file is absent. Pages are fetched as text or parsed as XML. A
' network error gives Nothing instead of throwing, and a failed download or malformed XML gives an
' empty XmlDocument, so callers must check for missing content.
Imports System.IO
Imports System.Xml

Public Class Host
    Public Shared ReadOnly Property ModsHost() As String
        Get
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\host.dat") Then
                Dim reader As StreamReader = IO.File.OpenText(Application.StartupPath & "\host.dat")
                Dim result As String = reader.ReadLine
                reader.Close()
                Return result
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Shared Function GetWebText(ByVal url As String) As String
        Try
            Dim request As System.Net.WebRequest = Net.WebRequest.Create(url)
            request.Headers.Add("Application", "ModLoader2")
            Dim response As System.Net.WebResponse = request.GetResponse
            Dim reader As New StreamReader(response.GetResponseStream)
            Dim text As String = reader.ReadToEnd
            response.Close()
            Return text
        Catch e As System.Net.WebException
            Return Nothing
        End Try
    End Function

    Public Shared Function GetWebXml(ByVal url As String) As XmlDocument
        Dim XmlDoc As New XmlDocument
        ' With no resolver, external DTDs and entities named in downloaded XML are not fetched.
        XmlDoc.XmlResolver = Nothing
        Try
            Dim content As String = GetWebText(url)
            If Not String.IsNullOrEmpty(content) Then
                XmlDoc.LoadXml(content)
            End If
        Catch e As System.Xml.XmlException
        End Try
        Return XmlDoc
    End Function
End Class
