' Caches game text files in memory as line lists, writes them back into the game's install folder,
' and keeps one copy of each changed file in a Backups folder beside the application so the
' originals can be put back. GetFile loads a file once and returns the same GameFile object on
' later calls, so edits to its Lines build up until SaveFiles writes them and empties the cache.
' The install folder is read from the registry once and shared by all instances.
Imports System.IO

''' <summary>
''' Holds one file's name, relative to the install folder, and its text lines; whatever Lines holds
''' at save time is what SaveFiles writes.
''' </summary>
Public Class GameFile
    Public FileName As String
    Public Lines As New ArrayList
End Class

Public Class GameFiles
    ''' <summary>
    ''' Cache of GameFile objects filled by GetFile; SaveFiles clears it, so the next GetFile reads
    ''' the file from disk again.
    ''' </summary>
    Protected Files As New ArrayList

    ''' <summary>
    ''' Shared across instances and set on the first successful registry lookup in GetWormsDir.
    ''' </summary>
    Private Shared WormsDirectory As String = Nothing

    Protected Function LoadFile(ByVal FileName As String) As GameFile
        Dim reader As New StreamReader(PathInside(GetWormsDir(), FileName))
        Dim file As New GameFile
        file.FileName = FileName
        ' Peek returns -1 at end of stream, so every line is read, including a last line with no
        ' newline; line endings are dropped.
        While reader.Peek <> -1
            file.Lines.Add(reader.ReadLine)
        End While
        reader.Close()
        Return file
    End Function

    Public Function GetFile(ByVal FileName As String) As GameFile
        For Each cached As GameFile In Files
            ' Names are compared without case, so "Data.txt" and "data.txt" share one cache entry.
            If String.Equals(cached.FileName, FileName, StringComparison.OrdinalIgnoreCase) Then
                Return cached
            End If
        Next
        Dim result As GameFile = LoadFile(FileName)
        Files.Add(result)
        Return result
    End Function

    Public Sub SaveFiles() 'do not use for backing up files, use BackupFile() instead
        For Each cached As GameFile In Files
            ' The backup is taken before the file is overwritten; BackupFile keeps an existing
            ' backup, so the first saved copy stays.
            If Not BackupFile(cached.FileName) Then
                Continue For
            End If
            Dim writer As New StreamWriter(PathInside(GetWormsDir(), cached.FileName), False)
            For Each line As String In cached.Lines
                ' Empty lines are skipped on write, so a file with blank lines comes back shorter
                ' than it was read.
                If Not String.IsNullOrEmpty(line) Then
                    writer.WriteLine(line)
                End If
            Next
            writer.Close()
        Next
        Files.Clear()
    End Sub

    Public Sub AddFile(ByVal stream As Stream, ByVal FileName As String) 'do not use for backing up files, use BackupFile() instead
        Dim output As IO.FileStream = IO.File.Create(PathInside(GetWormsDir(), FileName))
        ' Rewinds so the whole stream is copied even if it was read before; the stream must be
        ' seekable.
        stream.Position = 0
        While True
            Dim n As Integer = stream.ReadByte
            If n = -1 Then
                Exit While
            End If
            output.WriteByte(CType(n, Byte))
        End While
        output.Close()
    End Sub

    Public Sub ReplaceFile(ByVal stream As Stream, ByVal FileName As String)
        ' Backs up the current game file before AddFile overwrites it, so RestoreAllFiles can put
        ' it back.
        BackupFile(FileName)
        AddFile(stream, FileName)
    End Sub

    Public Function BackupFile(ByVal FileName As String) As Boolean
        Dim backupPath As String = PathInside(Application.StartupPath & "\Backups", FileName)
        ' An existing backup is never overwritten, so only the copy taken before the first change
        ' is kept.
        If Not My.Computer.FileSystem.FileExists(backupPath) Then
            My.Computer.FileSystem.CopyFile(PathInside(GetWormsDir(), FileName), backupPath, True)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Joins a relative name onto a folder and rejects any result outside it: with root C:\Game\,
    ''' the name ..\x.txt resolves to C:\x.txt, which does not start with C:\Game\, so
    ''' ArgumentException is thrown. An empty or null folder falls back to the current directory.
    ''' </summary>
    Private Shared Function PathInside(ByVal baseDir As String, ByVal FileName As String) As String
        Dim root As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir))
        ' The trailing separator stops C:\Game from matching as a prefix of C:\GameOther.
        If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            root &= Path.DirectorySeparatorChar
        End If
        Dim full As String = Path.GetFullPath(root & FileName)
        If Not full.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("File name points outside its folder: " & FileName)
        End If
        Return full
    End Function

    Public Shared Function GetWormsDir() As String
        If String.IsNullOrEmpty(WormsDirectory) Then
            Dim rKey As Microsoft.Win32.RegistryKey
            rKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\CODEMASTERS\Worms 4 Mayhem")
            ' A missing key returns Nothing without caching, so the registry is read again on the
            ' next call.
            If rKey Is Nothing Then
                Return Nothing
            End If
            WormsDirectory = rKey.GetValue("InstallDir") & "\"
        End If
        Return WormsDirectory
    End Function

    Public Sub RestoreAllFiles()
        Dim BackupDir As String = Application.StartupPath & "\Backups"
        If Not My.Computer.FileSystem.DirectoryExists(BackupDir) Then Exit Sub
        For Each backupPath As String In My.Computer.FileSystem.GetFiles(BackupDir, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
            ' Removes the Backups folder and its separator to get the relative name, then copies
            ' the backup over the game file and deletes the backup.
            Dim FileName As String = backupPath.Remove(0, BackupDir.Length + 1)
            My.Computer.FileSystem.CopyFile(backupPath, GetWormsDir() & FileName, True)
            My.Computer.FileSystem.DeleteFile(backupPath)
        Next
    End Sub

End Class
