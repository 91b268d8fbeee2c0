''' <summary>
''' Keeps a list of schemes that can be saved to and loaded from a binary file. The file holds a
''' 32-bit version header followed by name and code string pairs. It can also fetch schemes from the
''' mods host as XML and post one back. Scheme turns its mod ids to and from a dash-separated hex
''' code and checks them against a Loader. OnlineScheme adds the server id and uploader fields read
''' from the fetched XML.
''' </summary>
Public Class Schemes
    Public schemes As New ArrayList
    Public Const CurrentVersion As Integer = 1
    Public Sub Load(ByVal FileName As String)
        If Not My.Computer.FileSystem.FileExists(FileName) Then
            Return
        End If
        Dim br As New IO.BinaryReader(IO.File.OpenRead(FileName))
        Dim schemeCode As String
        Dim schemeName As String
        Dim version As Integer
        ' A file shorter than four bytes ends the read early and leaves version at 0, so the
        ' mismatch check below rejects it.
        Try
            version = br.ReadInt32()
        Catch ex As IO.EndOfStreamException
        End Try
        If version <> CurrentVersion Then
            br.Close()
            Return
        End If
        ' Records are read until end of stream, and loaded schemes are appended after any already
        ' in the list; a record cut off after its name is dropped because the exception comes
        ' before Add.
        While True
            Try
                schemeName = br.ReadString()
                schemeCode = br.ReadString()
                Dim newScheme As New Scheme
                newScheme.Name = schemeName
                newScheme.FromStringCode(schemeCode)
                schemes.Add(newScheme)
            Catch ex As IO.EndOfStreamException
                Exit While
            End Try
        End While
        br.Close()
    End Sub
    Public Function Save(ByVal FileName As String) As Boolean
        ' FileMode.Create truncates an existing file; the method returns True whenever writing
        ' finishes without an exception.
        Dim bw As New IO.BinaryWriter(IO.File.Open(FileName, IO.FileMode.Create))
        bw.Write(CurrentVersion)
        For Each item As Scheme In schemes
            bw.Write(item.Name)
            bw.Write(item.GetStringCode())
        Next
        bw.Close()
        Return True
    End Function
    Public Shared Function GetOnlineSchemes() As Scheme()
        Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=getschemes")
        If xmlDoc.DocumentElement Is Nothing Then
            Return Nothing
        End If
        Dim schemesNode As Xml.XmlElement = xmlDoc.DocumentElement.Item("Schemes")
        If schemesNode Is Nothing Then
            Return Nothing
        End If
        ' Sized from the child count, so an empty Schemes element gives a zero-length array; every
        ' child needs an id attribute and UserIP, Name and Code elements.
        Dim onlineSchemes(schemesNode.ChildNodes.Count - 1) As OnlineScheme
        For i As Integer = 0 To schemesNode.ChildNodes.Count - 1
            Dim schemeNode As Xml.XmlNode = schemesNode.ChildNodes(i)
            onlineSchemes(i) = New OnlineScheme
            onlineSchemes(i).SchemeID = CLng(schemeNode.Attributes("id").Value)
            onlineSchemes(i).UserIP = schemeNode.Item("UserIP").InnerText
            onlineSchemes(i).Name = schemeNode.Item("Name").InnerText
            onlineSchemes(i).FromStringCode(schemeNode.Item("Code").InnerText)
        Next
        Return onlineSchemes
    End Function
    Public Shared Function PostScheme(ByVal scheme As Scheme) As Boolean
        Dim EscSchemeName As String = Uri.EscapeDataString(scheme.Name)
        ' The code holds only hex digits and dashes, which are legal in a query string, so only
        ' the name is escaped.
        Dim EscSchemeCode As String = scheme.GetStringCode()
        Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=postscheme&name=" & EscSchemeName & "&code=" & EscSchemeCode)
        If xmlDoc.DocumentElement Is Nothing Then
            Return False
        End If
        ' The server signals a stored scheme by returning a nonzero SchemeID.
        If CLng(xmlDoc.DocumentElement.Item("SchemeID").InnerText) = 0 Then
            Return False
        End If
        Return True
    End Function
End Class
Public Class Scheme
    Public ModIds As New ArrayList
    Public Name As String
    Public Function FromStringCode(ByVal code As String) As Boolean
        ' For example, "1A-FF" yields ids 26 and 255, appended to any existing ids; an empty
        ' string splits into one empty part, which fails to parse and returns False.
        Dim ids() As String = code.Split("-"c)
        Dim id As UInteger
        For Each modId As String In ids
            If UInteger.TryParse(modId, System.Globalization.NumberStyles.HexNumber, Nothing, id) = False Then
                Return False
            End If
            ModIds.Add(id)
        Next
        Return True
    End Function
    Public Function GetStringCode() As String
        Dim res As String = ""
        For i As Integer = 0 To ModIds.Count - 1
            ' Uppercase hex without padding, so ids 26 and 255 give "1A-FF", which FromStringCode
            ' parses back.
            res = res & CUInt(ModIds(i)).ToString("X")
            If i < (ModIds.Count - 1) Then
                res = res & "-"
            End If
        Next
        Return res
    End Function
    Public Function IsValid(ByVal loader As Loader) As Boolean
        Dim mfs As New ArrayList
        ' Used only as a set to detect a mod id listed twice; the stored value is ignored.
        Dim mids As New Dictionary(Of UInteger, Integer)

        For Each mid As UInteger In ModIds
            If mids.ContainsKey(mid) = True Then _
                Return False

            Dim mf As ModFile = loader.FindMod(mid)
            If mf Is Nothing Then _
                Return False

            mfs.Add(mf)
            mids.Add(mid, 0)
        Next

        ' Checks each unordered pair once; with fewer than two mods the outer loop never runs and
        ' the scheme is valid.
        For i As Integer = 0 To mfs.Count - 2
            For j As Integer = i + 1 To mfs.Count - 1
                Dim firstMod As ModFile = DirectCast(mfs(i), ModFile), secondMod As ModFile = DirectCast(mfs(j), ModFile)
                If firstMod.Conflicts(secondMod) = True Then _
                    Return False
            Next
        Next

        Return True
    End Function
    ''' <summary>
    ''' The form's list box shows this text for each scheme.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
Public Class OnlineScheme : Inherits Scheme
    Public UserIP As String
    Public SchemeID As Long
End Class
