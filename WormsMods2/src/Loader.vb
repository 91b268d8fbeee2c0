' Central state for the mod loader. It reads .w4m mod files from a folder, tracks permanently
' installed mods by ID, and writes the game files by applying the installed mods and then a
' scheme's mods. Each apply starts from restored backups, so changes do not stack on earlier runs.
' Installed IDs are kept in InstalledMods.dat and the app version in loader.dat, and CheckUpdates
' compares these with the values from Updater.
Imports System.IO
Imports System.Xml

Public Class Loader
    ''' <summary>
    ''' Loaded mods, one per nonzero ID; FindMod searches this list in order.
    ''' </summary>
    Public Mods As New ArrayList
    Public CurrentScheme As New Scheme
    ''' <summary>
    ''' UInt32 IDs of installed mods; when loaded from disk, each appears once and has a matching
    ''' entry in Mods.
    ''' </summary>
    Public InstalledMods As New ArrayList
    Public LockedMods As New ArrayList
    ''' <summary>
    ''' Read from loader.dat in the constructor and left at 0 when that file is absent, so
    ''' CheckUpdates reports an update whenever Updater gives a positive version.
    ''' </summary>
    Public AppVersion As Int64 = 0
    ''' <summary>
    ''' Highest RevisionNumber among the loaded mods.
    ''' </summary>
    Public ModsRevision As Int64 = 0
    Public gameFiles As New GameFiles
    Public schemes As New Schemes
    Public DefaultImage As Image = My.Resources.DefaultImage

    Public Sub New()
        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\loader.dat") Then
            Dim reader As New BinaryReader(File.OpenRead(Application.StartupPath & "\loader.dat"))
            ' Only the first eight bytes of loader.dat are read, as one Int64.
            AppVersion = reader.ReadInt64
            reader.Close()
        End If
    End Sub

    Public Sub OpenMods(ByVal modDir As String)
        Dim doc As XmlDocument = Nothing
        ' The translation file is optional; without it, Translate receives Nothing.
        If My.Computer.FileSystem.FileExists(modDir & "\translation.xml") Then
            doc = New XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(modDir & "\translation.xml")
        End If

        For Each modPath As String In My.Computer.FileSystem.GetFiles(modDir, FileIO.SearchOption.SearchTopLevelOnly, "*.w4m")
            Dim mod_file As New ModFile
            If (mod_file.Load(modPath)) Then
                ' Skips mods with ID 0 or with an ID that is already loaded, so the first file
                ' found with a given ID is the one kept.
                If Not mod_file.ID = 0 And FindMod(mod_file.ID) Is Nothing Then
                    ' Localised using the two-letter code of the UI culture, for example "de" for
                    ' German.
                    mod_file.Translate(doc, My.Application.UICulture.TwoLetterISOLanguageName)
                    ModsRevision = Math.Max(ModsRevision, mod_file.RevisionNumber)
                    Mods.Add(mod_file)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Call after OpenMods: IDs with no loaded mod are dropped, and a repeated ID is kept once.
    ''' </summary>
    Public Sub LoadInstalledModsList()
        Dim ModsFile As String = Application.StartupPath & "\InstalledMods.dat"
        If Not My.Computer.FileSystem.FileExists(ModsFile) Then
            Exit Sub
        End If
        Dim input As New IO.FileStream(ModsFile, IO.FileMode.Open)
        Dim reader As New BinaryReader(input)

        InstalledMods.Clear()
        ' Reads 4-byte IDs until EndOfStreamException; a trailing partial ID of 1 to 3 bytes also
        ' ends the loop and is ignored.
        While True
            Try
                Dim id As UInt32 = reader.ReadUInt32
                If Not InstalledMods.Contains(id) And Not FindMod(id) Is Nothing Then
                    InstalledMods.Add(id)
                End If
            Catch e As EndOfStreamException
                Exit While
            End Try
        End While
        reader.Close()
    End Sub

    Public Sub SaveInstalledModsList()
        Dim ModsFile As String = Application.StartupPath & "\InstalledMods.dat"
        If My.Computer.FileSystem.FileExists(ModsFile) Then
            My.Computer.FileSystem.DeleteFile(ModsFile)
        End If
        Dim output As New IO.FileStream(ModsFile, IO.FileMode.Create)
        Dim writer As New BinaryWriter(output)

        ' Each ID is written as 4 bytes, the same format LoadInstalledModsList reads.
        For Each id As UInt32 In InstalledMods
            writer.Write(id)
        Next
        writer.Close()
    End Sub

    ''' <summary>
    ''' Restores all backed-up game files, then applies installed mods and then the scheme's mods,
    ''' in list order, through the shared GameFiles cache, and saves only at the end. If any Apply
    ''' returns False, this returns False before SaveFiles, so the game files on disk stay in their
    ''' restored state.
    ''' </summary>
    Public Function ApplyMods(ByVal scheme As Scheme) As Boolean
        gameFiles.RestoreAllFiles()
        For Each id As UInt32 In InstalledMods
            Dim mod_file As ModFile = FindMod(id)
            If mod_file Is Nothing Then
                ' An ID with no loaded mod throws instead of being skipped.
                Throw New Exception("Invalid id in the scheme")
            End If
            If Not mod_file.Apply(gameFiles) Then
                Return False
            End If
        Next
        If Not scheme Is Nothing Then
            For Each id As UInt32 In scheme.ModIds
                Dim mod_file As ModFile = FindMod(id)
                If mod_file Is Nothing Then
                    Throw New Exception("Invalid id in the scheme")
                End If
                If Not mod_file.Apply(gameFiles) Then
                    Return False
                End If
            Next
        End If
        gameFiles.SaveFiles()
        SaveInstalledModsList()
        Return True
    End Function

    Public Sub UnloadMods()
        ' Passing Nothing restores the originals and reapplies only the installed mods, which
        ' removes the scheme's mods.
        ApplyMods(Nothing)
    End Sub

    ''' <summary>
    ''' True when Updater reports a newer app version than loader.dat or a higher mod revision than
    ''' any loaded mod; for example, 5 from Updater against a stored 4 returns True.
    ''' </summary>
    Public Function CheckUpdates() As Boolean
        Dim currentVersion As Int64 = Updater.CurrentAppVersion
        If currentVersion > AppVersion Then
            Return True
        End If
        Dim modsrev As Int64 = Updater.ModsRevision
        If modsrev > ModsRevision Then
            Return True
        End If
        Return False
    End Function

    Public Function FindMod(ByVal id As UInt32) As ModFile
        For Each mod_file As ModFile In Mods
            If mod_file.ID = id Then
                Return mod_file
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks each installed mod against each scheme mod with Conflicts. The first conflicting pair
    ''' returns False, and an empty list on either side returns True.
    ''' </summary>
    Public Function CanApplyScheme(ByVal scheme As Scheme) As Boolean
        For Each id1 As UInt32 In InstalledMods
            Dim mod1 As ModFile = FindMod(id1)
            For Each id2 As UInt32 In scheme.ModIds
                Dim mod2 As ModFile = FindMod(id2)
                If mod1.Conflicts(mod2) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function

End Class
