' Stand-in for the online mods host, which can't be had here: a small HTTP server on 127.0.0.1 that
' answers the program's scripts/modloader2.php queries and serves and takes mod files.
' Usage: mono ModsHost.exe PORT DATAFOLDER
' The data folder holds state.xml (posted mods, schemes and translations), mods\ (mod files, served
' under ModsRoot), and, put there by an operator, updates.txt (one app update file a line: version,
' source and destination, tab-separated; an empty source deletes the destination) with the files
' under updates\ (served under UpdatesRoot).
Module ModsHostServer
    Private Data As String

    Sub Main(args() As String)
        Data = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Path.Combine(Data, "mods"))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Handle(context)
                context.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                ' A client that left mid-reply can't be told 500 once the headers are out: drop the connection.
                Try
                    context.Response.StatusCode = 500
                    context.Response.Close()
                Catch
                    context.Response.Abort()
                End Try
            End Try
        End While
    End Sub

    Private Sub Handle(context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim parts() As String = request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim file As String = If(parts.Length = 2 AndAlso (parts(0) = "mods" Or parts(0) = "updates"), Path.GetFullPath(Path.Combine(Data, parts(0), Uri.UnescapeDataString(parts(1)))), Nothing)
        If parts.Length = 2 AndAlso parts(0) = "scripts" Then
            Dim reply As XmlDocument = Answer(request.QueryString, request.RemoteEndPoint.Address.ToString())
            If reply Is Nothing Then
                context.Response.StatusCode = 400
            Else
                context.Response.ContentType = "text/xml"
                reply.Save(context.Response.OutputStream)
            End If
        ElseIf file IsNot Nothing AndAlso Path.GetDirectoryName(file) = Path.Combine(Data, parts(0)) Then
            If request.HttpMethod = "POST" Or request.HttpMethod = "PUT" Then
                IO.File.WriteAllBytes(file, Uploaded(request))
            ElseIf IO.File.Exists(file) Then
                Dim bytes() As Byte = IO.File.ReadAllBytes(file)
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
        Else
            context.Response.StatusCode = 404
        End If
    End Sub

    ' The file's bytes from a PUT body, or from the one part of a multipart/form-data POST.
    Private Function Uploaded(request As HttpListenerRequest) As Byte()
        Dim body As New MemoryStream
        request.InputStream.CopyTo(body)
        Dim bytes() As Byte = body.ToArray()
        If request.ContentType Is Nothing OrElse Not request.ContentType.StartsWith("multipart/form-data") Then Return bytes
        Dim boundary As String = "--" & request.ContentType.Substring(request.ContentType.IndexOf("boundary=") + 9).Trim(""""c)
        Dim start As Integer = IndexOf(bytes, Text.Encoding.ASCII.GetBytes(vbCrLf & vbCrLf), 0) + 4
        Dim [end] As Integer = IndexOf(bytes, Text.Encoding.ASCII.GetBytes(vbCrLf & boundary), start)
        Return bytes.Skip(start).Take([end] - start).ToArray()
    End Function

    Private Function IndexOf(bytes() As Byte, pattern() As Byte, from As Integer) As Integer
        For i As Integer = from To bytes.Length - pattern.Length
            If bytes.Skip(i).Take(pattern.Length).SequenceEqual(pattern) Then Return i
        Next
        Throw New InvalidDataException("Malformed upload")
    End Function

    Private Function Answer(query As Specialized.NameValueCollection, address As String) As XmlDocument
        Dim state As New XmlDocument
        Dim stateFile As String = Path.Combine(Data, "state.xml")
        If IO.File.Exists(stateFile) Then
            state.Load(stateFile)
        Else
            state.LoadXml("<State><Mods/><Schemes/><Translations/></State>")
        End If
        Dim mods As XmlElement = state.DocumentElement("Mods")
        Dim updates As New List(Of String())
        If IO.File.Exists(Path.Combine(Data, "updates.txt")) Then
            For Each line As String In IO.File.ReadAllLines(Path.Combine(Data, "updates.txt"))
                If line.Trim() <> "" Then updates.Add(line.Split(ControlChars.Tab))
            Next
        End If
        Dim appVersion As Long = updates.Select(Function(u) CLng(u(0))).DefaultIfEmpty(0).Max()
        Dim modsRevision As Long = mods.ChildNodes.Cast(Of XmlElement).Select(Function(m) CLng(m.GetAttribute("revision"))).DefaultIfEmpty(0).Max()

        Dim doc As New XmlDocument
        Dim root As XmlElement = doc.AppendChild(doc.CreateElement("ModLoader"))
        Select Case query("query")
            Case "appversion"
                Add(root, "AppVersion", appVersion)
            Case "modsrevision"
                Add(root, "ModsRevision", modsRevision)
            Case "modlist"
                Add(root, "ModsRoot", "mods/")
                Dim list As XmlElement = Add(root, "ModList", Nothing)
                For Each m As XmlElement In mods.ChildNodes
                    If CLng(m.GetAttribute("revision")) > CLng(query("lastrevision")) Then
                        Add(list, "Mod", Nothing).SetAttribute("id", m.GetAttribute("id"))
                        Add(list.LastChild, "Filename", m("Filename").InnerText)
                    End If
                Next
            Case "updatelist"
                Add(root, "AppVersion", appVersion)
                Add(root, "UpdatesRoot", "updates/")
                Dim files As XmlElement = Add(root, "Files", Nothing)
                For Each update As String() In updates
                    If CLng(update(0)) > CLng(query("lastversion")) Then
                        Dim file As XmlElement = Add(files, "File", Nothing)
                        Add(file, "Source", update(1))
                        Add(file, "Destination", update(2))
                    End If
                Next
            Case "getschemes"
                root.AppendChild(doc.ImportNode(state.DocumentElement("Schemes"), True))
            Case "postscheme"
                Dim schemes As XmlElement = state.DocumentElement("Schemes")
                Dim scheme As XmlElement = Add(schemes, "Scheme", Nothing)
                scheme.SetAttribute("id", schemes.ChildNodes.Count)
                Add(scheme, "UserIP", address)
                Add(scheme, "Name", query("name"))
                Add(scheme, "Code", query("code"))
                Add(root, "SchemeID", schemes.ChildNodes.Count)
            Case "postmod"
                Dim id As Long = CLng(query("id"))
                If id = 0 Then id = mods.ChildNodes.Cast(Of XmlElement).Select(Function(m) CLng(m.GetAttribute("id"))).DefaultIfEmpty(0).Max() + 1
                Dim entry As XmlElement = mods.SelectSingleNode("Mod[@id='" & id & "']")
                If entry IsNot Nothing Then mods.RemoveChild(entry)
                entry = Add(mods, "Mod", Nothing)
                entry.SetAttribute("id", id)
                entry.SetAttribute("revision", modsRevision + 1)
                Dim fields() As String = {"Filename", "Name", "Description", "Author", "Category"}
                Dim keys() As String = {"filename", "name", "desc", "author", "cat"}
                For i As Integer = 0 To fields.Length - 1
                    Add(entry, fields(i), query(keys(i)))
                Next
                Add(root, "ModId", id)
                Add(root, "ModRevision", modsRevision + 1)
            Case "posttranslation"
                Dim translation As XmlElement = Add(state.DocumentElement("Translations"), "Translation", Nothing)
                For Each field As String In {"id", "lang", "name", "desc", "author"}
                    translation.SetAttribute(field, query(field))
                Next
                Add(root, "Result", "OK")
            Case Else
                Return Nothing
        End Select
        state.Save(stateFile)
        Return doc
    End Function

    Private Function Add(parent As XmlNode, name As String, value As Object) As XmlElement
        Dim element As XmlElement = parent.OwnerDocument.CreateElement(name)
        ' An empty value stays an empty element (<Source />): Mono saves an empty element that has an end
        ' tag with a line break inside, which would make the value non-empty for the reader.
        If value IsNot Nothing AndAlso value.ToString() <> "" Then element.InnerText = value.ToString()
        Return parent.AppendChild(element)
    End Function
End Module
