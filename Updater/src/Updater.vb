' Installs a staged update: it waits for the running program to close, copies or deletes files
' named in two XML lists under the Updates folder, records the new version and restarts the
' program. ApplyUpdates checks every entry before it changes any file, so a missing file or a path
' that leaves its folder returns False with nothing altered. IsInside performs that path check for
' both source and target folders. Main relaunches the program whatever ApplyUpdates returns.
Imports System.Xml
Imports System.IO

Module Updater

    Sub Main()
        Dim pid As Integer = 0
        If My.Application.CommandLineArgs.Count > 0 Then
            ' The first argument is the id of the process that must close before its files are
            ' replaced.
            pid = My.Application.CommandLineArgs.Item(0)
        End If

        ' Without an id there is no program to wait for (id 0 is the system's idle process), and
        ' GetProcessById throws ArgumentException when no such process is running, so in both cases
        ' the update goes ahead at once.
        If pid <> 0 Then
            Try
                With Process.GetProcessById(pid)
                    ' CloseMainWindow only asks the program to close, and WaitForExit blocks until
                    ' it has, so files it holds open are released before copying starts.
                    .CloseMainWindow()
                    .WaitForExit()
                End With
            Catch ex As ArgumentException
            End Try
        End If

        ApplyUpdates()
        Shell(Application.StartupPath & "\Worms Mods 2.exe", AppWinStyle.NormalFocus)
    End Sub

    Function ApplyUpdates() As Boolean
        Dim updatepath As String = Application.StartupPath & "\Updates\"
        Dim filename As String
        ' Both lists must exist, and if either is absent nothing is updated.
        If My.Computer.FileSystem.FileExists(updatepath + "modlist.xml") = False Or My.Computer.FileSystem.FileExists(updatepath & "updatelist.xml") = False Then Return False
        Dim modlist As New XmlDocument
        Dim updatelist As New XmlDocument
        modlist.Load(updatepath + "modlist.xml")
        updatelist.Load(updatepath & "updatelist.xml")
        Dim appversion As Long
        ' The version is read before any file changes, so a malformed value throws while the
        ' install folder is still untouched.
        appversion = CLng(updatelist.DocumentElement.Item("AppVersion").InnerText)

        'Ensure all required updates are present
        For Each node As XmlNode In modlist.DocumentElement.Item("ModList").ChildNodes
            filename = node.Item("Filename").InnerText
            If Not IsInside(updatepath & "Mods\", filename) OrElse Not IsInside(Application.StartupPath & "\Mods\", filename) Then Return False
            ' An id of 0 marks a mod to delete, so only entries with a nonzero id need a staged
            ' file in Updates\Mods.
            If CUInt(node.Attributes("id").Value) <> 0 AndAlso Not My.Computer.FileSystem.FileExists(updatepath & "Mods\" & filename) Then Return False
        Next
        For Each node As XmlNode In updatelist.DocumentElement.Item("Files").ChildNodes
            filename = node.Item("Source").InnerText
            If Not IsInside(Application.StartupPath & "\", node.Item("Destination").InnerText) Then Return False
            ' An empty Source means the Destination is deleted, so no staged file is checked for
            ' it.
            If Not String.IsNullOrEmpty(filename) AndAlso Not IsInside(updatepath & "Files\", filename) Then Return False
            If Not String.IsNullOrEmpty(filename) AndAlso Not My.Computer.FileSystem.FileExists(updatepath & "Files\" & filename) Then Return False
        Next

        For Each node As XmlNode In modlist.DocumentElement.Item("ModList").ChildNodes
            filename = node.Item("Filename").InnerText
            If CUInt(node.Attributes("id").Value) = 0 Then
                If My.Computer.FileSystem.FileExists(Application.StartupPath + "\Mods\" & filename) Then My.Computer.FileSystem.DeleteFile(Application.StartupPath + "\Mods\" & filename)
            Else
                ' The installed copy always takes the w4m extension, whatever the staged file's
                ' extension, and overwrites any existing copy.
                My.Computer.FileSystem.CopyFile(updatepath & "Mods\" & filename, Application.StartupPath + "\Mods\" & Path.ChangeExtension(filename, "w4m"), True)
            End If
        Next
        For Each node As XmlNode In updatelist.DocumentElement.Item("Files").ChildNodes
            filename = node.Item("Source").InnerText
            Dim destination As String = node.Item("Destination").InnerText
            If String.IsNullOrEmpty(filename) Then
                If My.Computer.FileSystem.FileExists(Application.StartupPath & "\" & destination) Then My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\" & destination)
            Else
                My.Computer.FileSystem.CopyFile(updatepath & "Files\" & filename, Application.StartupPath & "\" & destination, True)
            End If
        Next

        Dim writer As New BinaryWriter(File.OpenWrite(Application.StartupPath & "\loader.dat"))
        ' BinaryWriter stores the Long as eight little-endian bytes.
        writer.Write(appversion)    'Version update number is embeded in.
        writer.Close()

        Return True
    End Function

    Private Function IsInside(baseFolder As String, relativePath As String) As Boolean
        ' The trailing separator stops a sibling folder from matching by prefix. With base
        ' C:\App\Mods\, the path ..\ModsX\a resolves to C:\App\ModsX\a, which doesn't start with
        ' C:\App\Mods\ and so fails.
        Dim root As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(baseFolder & relativePath)
        Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
