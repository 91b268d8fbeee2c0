Imports System.IO

''' <summary>
''' Talks to the mods host's scripts/modloader2.php through Host.GetWebXml, with the query parameter
''' choosing the service. The two version properties each read a single number from the reply.
''' DownloadUpdates fetches the mod list and app update list newer than the loader's own revision
''' and version, saves both and downloads every file they name into the Updates folder; ApplyUpdates
''' in the updater module checks and applies that folder after this program exits. UploadMod and
''' SendTranslation post a mod's or a translation's text as query parameters, and both treat any
''' reply with a root element as success.
''' </summary>
Public Class Updater
    ''' <summary>
    ''' Yields 0 when the reply has no root element, has no AppVersion element, or holds text that
    ''' Long.TryParse rejects, since TryParse leaves AppVersion at 0 when it fails.
    ''' </summary>
    Public Shared ReadOnly Property CurrentAppVersion() As Long
        Get
            Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=appversion")
            If xmlDoc.DocumentElement Is Nothing Then
                Return 0
            End If
            Dim AppVersionNode As Xml.XmlNodeList = xmlDoc.DocumentElement.GetElementsByTagName("AppVersion")
            Dim AppVersion As Long = 0
            If AppVersionNode.Count > 0 Then
                Long.TryParse(AppVersionNode(0).InnerText, AppVersion)
            End If
            Return AppVersion
        End Get
    End Property
    ''' <summary>
    ''' Unlike CurrentAppVersion, a ModsRevision element whose text isn't a whole number makes
    ''' Long.Parse throw instead of giving 0.
    ''' </summary>
    Public Shared ReadOnly Property ModsRevision() As Long
        Get
            Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=modsrevision")
            If xmlDoc.DocumentElement Is Nothing Then
                Return 0
            End If
            Dim ModsRevisionNode As Xml.XmlNodeList = xmlDoc.DocumentElement.GetElementsByTagName("ModsRevision")
            If ModsRevisionNode.Count > 0 Then
                Return Long.Parse(ModsRevisionNode(0).InnerText)
            End If
            Return 0
        End Get
    End Property
    Public Shared Function DownloadUpdates(ByVal loader As Loader, ByVal backWorker As System.ComponentModel.BackgroundWorker) As Boolean
        Dim UpdatesFolder As String = Application.StartupPath & "\Updates\"
        ' Clears every file under Updates, subfolders included, so any file ApplyUpdates finds
        ' there comes from this run.
        For Each oldFile As String In My.Computer.FileSystem.GetFiles(UpdatesFolder, FileIO.SearchOption.SearchAllSubDirectories)
            My.Computer.FileSystem.DeleteFile(oldFile)
        Next
        Dim modsXml As Xml.XmlDocument = GetModsList(loader.ModsRevision), updatesXml As Xml.XmlDocument = GetAppUpdateList(loader.AppVersion)
        If modsXml.DocumentElement Is Nothing Or updatesXml.DocumentElement Is Nothing Then
            Return False
        End If
        ' The lists are saved before any download. If a download then fails, the folder holds
        ' lists naming files that are missing, and ApplyUpdates' existence checks return False
        ' without touching the install.
        modsXml.Save(UpdatesFolder & "modlist.xml")
        updatesXml.Save(UpdatesFolder & "updatelist.xml")
        Dim FilesCount As Integer = 0, FilesDownloaded As Integer = 0
        ' FilesCount counts exactly the entries the download loops below fetch: mods with a
        ' non-zero id (id 0 marks a removal) and files with a non-empty Source (an empty one marks
        ' a deletion). Progress therefore ends at 100.
        For Each ModInf As Xml.XmlNode In modsXml.DocumentElement.Item("ModList").ChildNodes
            If CUInt(ModInf.Attributes("id").Value) = 0 Then Continue For
            FilesCount += 1
        Next
        For Each UpdateInf As Xml.XmlNode In updatesXml.DocumentElement.Item("Files").ChildNodes
            If String.IsNullOrEmpty(UpdateInf.Item("Source").InnerText) Then Continue For
            FilesCount += 1
        Next
        ' These are paths on the host; each file name is appended to them, with Host.ModsHost in
        ' front.
        Dim ModsRoot As String = modsXml.DocumentElement.Item("ModsRoot").InnerText, UpdatesRoot As String = updatesXml.DocumentElement.Item("UpdatesRoot").InnerText
        Dim fn As String
        Try
            For Each ModInf As Xml.XmlNode In modsXml.DocumentElement.Item("ModList").ChildNodes
                fn = ModInf.Item("Filename").InnerText
                If CUInt(ModInf.Attributes("id").Value) = 0 Then Continue For
                Try
                    ' A WebException or TimeoutException from any download ends the whole run with
                    ' False, and files downloaded so far stay in place.
                    My.Computer.Network.DownloadFile(Host.ModsHost & ModsRoot & fn, UpdatesFolder & "Mods\" & fn)
                Catch ex As Net.WebException
                    Return False
                Catch ex As TimeoutException
                    Return False
                End Try
                FilesDownloaded += 1
                ' The / is floating division. With 3 files the reports are 33.33, 66.67 and 100,
                ' which become the Integers 33, 67 and 100. When FilesCount is 0, no loop body
                ' gets this far.
                backWorker.ReportProgress(FilesDownloaded / FilesCount * 100)
            Next
            For Each UpdateInf As Xml.XmlNode In updatesXml.DocumentElement.Item("Files").ChildNodes
                fn = UpdateInf.Item("Source").InnerText
                If Not String.IsNullOrEmpty(fn) Then
                    Try
                        My.Computer.Network.DownloadFile(Host.ModsHost & UpdatesRoot & fn, UpdatesFolder & "Files\" & fn)
                    Catch ex As Net.WebException
                        Return False
                    Catch ex As TimeoutException
                        Return False
                    End Try
                    FilesDownloaded += 1
                    backWorker.ReportProgress(FilesDownloaded / FilesCount * 100)
                End If
            Next
        Catch ex As Net.WebException
            Return False
        End Try
        Return True
    End Function
    Private Shared Function GetAppUpdateList(ByVal appVersion As Long) As Xml.XmlDocument
        Return Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=updatelist&lastversion=" & appVersion.ToString)
    End Function
    Private Shared Function GetModsList(ByVal lastRevision As Long) As Xml.XmlDocument
        Return Host.GetWebXml(Host.ModsHost & "scripts/modloader2.php?query=modlist&lastrevision=" & lastRevision.ToString)
    End Function
    ''' <summary>
    ''' Returns False if the mod file won't load or the host reply has no root element. The .dat
    ''' name serves only as the file name the host records and the copies receive; the .w4m file
    ''' itself is what gets copied and uploaded.
    ''' </summary>
    Public Shared Function UploadMod(ByVal FileName As String, ByVal LocalCopyDir As String, ByVal ftpHost As String, ByVal ftpUser As String, ByVal ftpPwd As String) As Boolean
        Dim mf As New ModFile
        If mf.Load(FileName) = False Then
            Return False
        End If
        Dim DataFile As String = Path.ChangeExtension(FileName, "dat")
        Dim getStr As String = Host.ModsHost & "scripts/modloader2.php?query=postmod"
        ' The mod's current id is sent; the reply's ModId and ModRevision then replace the mod's
        ' id and revision.
        getStr = getStr & "&id=" & mf.ID.ToString
        getStr = getStr & "&name=" & Uri.EscapeDataString(mf.Name)
        getStr = getStr & "&desc=" & Uri.EscapeDataString(mf.Description)
        getStr = getStr & "&author=" & Uri.EscapeDataString(mf.Author)
        getStr = getStr & "&cat=" & CStr(mf.Category)
        getStr = getStr & "&filename=" & Uri.EscapeDataString(Path.GetFileName(DataFile))
        Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(getStr)
        If xmlDoc.DocumentElement Is Nothing Then
            Return False
        End If
        ' A reply without ModId or ModRevision makes these lines throw instead of returning False.
        mf.ID = CUInt(xmlDoc.DocumentElement("ModId").InnerText)
        mf.RevisionNumber = CLng(xmlDoc.DocumentElement("ModRevision").InnerText)
        ' The mod is saved before copying and uploading, so the local copy and the FTP file carry
        ' the id and revision the host assigned.
        mf.Save(FileName)
        If LocalCopyDir IsNot Nothing Then _
            My.Computer.FileSystem.CopyFile(FileName, IO.Path.Combine(LocalCopyDir, Path.GetFileName(DataFile)), True)
        ' The FTP upload happens only when host, user and password are all given; the target is
        ' the .dat name inside ftpHost.
        If Not ftpHost Is Nothing And Not ftpUser Is Nothing And Not ftpPwd Is Nothing Then
            My.Computer.Network.UploadFile(FileName, ftpHost & "/" & Path.GetFileName(DataFile), ftpUser, ftpPwd)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True for any reply with a root element, without checking its content. Only lang is
    ''' appended without escaping, unlike the three text fields.
    ''' </summary>
    Public Shared Function SendTranslation(ByVal modID As UInteger, ByVal lang As String, ByVal modName As String, ByVal modDesc As String, ByVal modAuthor As String) As Boolean
        Dim getStr As String = Host.ModsHost & "scripts/modloader2.php?query=posttranslation"
        getStr = getStr & "&id=" & modID.ToString
        getStr = getStr & "&name=" & Uri.EscapeDataString(modName)
        getStr = getStr & "&desc=" & Uri.EscapeDataString(modDesc)
        getStr = getStr & "&author=" & Uri.EscapeDataString(modAuthor)
        getStr = getStr & "&lang=" & lang
        Dim xmlDoc As Xml.XmlDocument = Host.GetWebXml(getStr)
        If xmlDoc.DocumentElement Is Nothing Then _
            Return False
        Return True
    End Function
End Class
