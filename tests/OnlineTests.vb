' Starts the stand-in mods host on its own port with a data folder of the tests' own.
Public Class HostFixture
    Implements IDisposable
    ''' <summary>
    ''' Root is two folders above the test assembly's folder. The fixture starts ModsHost from
    ''' Root\stubs, and UpdaterExeTests copies Updater.exe from Root\bin.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Home, "..", ".."))
    ''' <summary>
    ''' Data is passed to the host process as its data folder. ResetHost and the tests write into it
    ''' and delete from it directly; for example, deleting mods\two.dat makes a later download fail.
    ''' </summary>
    Public Shared ReadOnly Data As String = Path.Combine(Home, "hostdata")
    ''' <summary>
    ''' Kept so that Dispose can kill the host after the last test in OnlineTests.
    ''' </summary>
    Private ReadOnly server As Process

    Public Sub New()
        ' Runs the host under mono with port 8043 and Data as arguments. Each path is quoted so
        ' folders with spaces stay one argument.
        server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Root, "stubs", "ModsHost", "bin", "ModsHost.exe") & """ 8043 """ & Data & """") With {.UseShellExecute = False})
        ' Points host.dat at port 8043 before the readiness poll below.
        HostUp(True)
        ' Polls at most 100 times with a 100 ms sleep, about ten seconds, until the appversion
        ' query answers. If the host never answers, the loop simply ends and the tests then fail
        ' on their own requests.
        For i As Integer = 1 To 100
            If Host.GetWebText(Host.ModsHost & "scripts/modloader2.php?query=appversion") IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    ' Points host.dat at the running stand-in, or at a port where nothing listens.
    Public Shared Sub HostUp(up As Boolean)
        ' Nothing listens on 8044, so every request fails there; the tests use this for their
        ' failure cases. Reset calls this with False so that tests which are meant to stay offline
        ' never reach the host.
        IO.File.WriteAllText(Path.Combine(Home, "host.dat"), "http://127.0.0.1:" & If(up, "8043", "8044") & "/" & vbLf)
    End Sub

    ' Empties the host and writes its app updates list and files: version, source, destination.
    Public Shared Sub ResetHost(ParamArray updates()() As String)
        ' Recreates mods and updates empty so that no uploads or files from an earlier test
        ' remain.
        For Each folder As String In {"mods", "updates"}
            If Directory.Exists(Path.Combine(Data, folder)) Then Directory.Delete(Path.Combine(Data, folder), True)
            Directory.CreateDirectory(Path.Combine(Data, folder))
        Next
        ' File.Delete raises no error when state.xml is absent, so a reset on an empty folder
        ' still works.
        IO.File.Delete(Path.Combine(Data, "state.xml"))
        ' Each update row becomes one tab-separated line, so {"2","a.txt","a.txt"} gives "2", tab,
        ' "a.txt", tab, "a.txt". With no arguments the list is written empty.
        IO.File.WriteAllLines(Path.Combine(Data, "updates.txt"), updates.Select(Function(u) String.Join(vbTab, u)))
        For Each update As String() In updates
            ' A row with an empty source, such as {"2","","gone.txt"}, gets no served file; any
            ' other row is served with the content "file " plus its name.
            If update(1) <> "" Then IO.File.WriteAllText(Path.Combine(Data, "updates", update(1)), "file " & update(1))
        Next
        ' Points host.dat back at the live port, since an earlier test may have left it at 8044.
        HostUp(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After the process is killed, host.dat is pointed at the port with no listener.
        server.Kill()
        HostUp(False)
    End Sub
End Class

''' <summary>
''' IClassFixture makes xunit build one HostFixture for all tests here and dispose it after the last
''' of them, so the host starts once per class.
''' </summary>
Public Class OnlineTests
    Implements IClassFixture(Of HostFixture)

    ' Posts a mod through Updater.UploadMod, as a mod author would, and returns it as saved.
    Private Shared Function Upload(m As ModFile, name As String) As ModFile
        ' UploadMod is given this same path, and the file is loaded back from it afterwards, so
        ' the returned ModFile shows whatever the upload left in that file.
        Dim file As String = Path.Combine(Home, name & ".w4m")
        m.Save(file)
        Assert.True(Updater.UploadMod(file, Home, "http://127.0.0.1:8043/mods", "author", "secret"))
        Dim uploaded As New ModFile
        uploaded.Load(file)
        Return uploaded
    End Function

    <Fact>
    Sub UploadModPostsWritesTheIdAndServesTheFile()
        Reset()
        HostFixture.ResetHost()
        Upload(NewMod(5, False), "five")
        Dim uploaded As ModFile = Upload(NewMod(0, False), "Fresh Title")
        ' With mod 5 already on the emptied host, the mod posted with ID 0 comes back with ID 6
        ' and revision 2, the second upload. Both values are boxed as Object so that a UInteger
        ' and a Long compare in one array.
        Assert.Equal({6UI, 2L}, New Object() {uploaded.ID, uploaded.RevisionNumber})
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(Home, "Fresh Title.w4m")), IO.File.ReadAllBytes(Path.Combine(Home, "Fresh Title.dat")))
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(Home, "Fresh Title.w4m")), New Net.WebClient().DownloadData(Host.ModsHost & "mods/Fresh Title.dat"))
        ' Two uploads since the host reset leave the updater's ModsRevision at 2.
        Assert.Equal(2L, Updater.ModsRevision)
    End Sub

    <Fact>
    Sub SendTranslationReportsTheHostsAnswer()
        HostFixture.ResetHost()
        ' The same call returns True while the host answers and False once host.dat points at the
        ' dead port.
        Assert.True(Updater.SendTranslation(1, "en", "Name", "Desc", "Author"))
        HostFixture.HostUp(False)
        Assert.False(Updater.SendTranslation(1, "en", "Name", "Desc", "Author"))
    End Sub

    <Fact>
    Sub CheckUpdatesComparesTheHostsFiguresWithTheLocalOnes()
        Reset()
        ' The host lists one app update at version 2, and the upload below makes its mods revision
        ' 1.
        HostFixture.ResetHost({"2", "a.txt", "a.txt"})
        Upload(NewMod(1, False), "one")
        Dim loader As New Loader With {.AppVersion = 2, .ModsRevision = 1}
        ' The local figures equal the host's, so there is no update. Lowering either the mods
        ' revision or the app version gives True, and an unreachable host gives False.
        Assert.False(loader.CheckUpdates())
        loader.ModsRevision = 0
        Assert.True(loader.CheckUpdates())
        loader.ModsRevision = 1
        loader.AppVersion = 1
        Assert.True(loader.CheckUpdates())
        HostFixture.HostUp(False)
        Assert.False(loader.CheckUpdates())
    End Sub

    <Fact>
    Sub DownloadUpdatesFetchesNewerModsAndAppFiles()
        Reset()
        ' Rows: old.txt at version 1, which is not newer than the local version 1; new.txt at
        ' version 2; and gone.txt at version 2 with no source, so nothing is downloaded for it.
        HostFixture.ResetHost({"1", "old.txt", "old.txt"}, {"2", "new.txt", "new.txt"}, {"2", "", "gone.txt"})
        Upload(NewMod(1, False), "one")
        Upload(NewMod(2, False), "two")
        ' DownloadUpdates writes into Updates\Mods and Updates\Files, so both folders are made
        ' here first.
        For Each folder As String In {"Mods", "Files"}
            Directory.CreateDirectory(Path.Combine(Home, "Updates", folder))
        Next
        Dim loader As New Loader With {.AppVersion = 1, .ModsRevision = 1}
        ' With local revision 1 and app version 1, only two.dat (revision 2) and new.txt (version
        ' 2) land in the Updates folders.
        Assert.True(Updater.DownloadUpdates(loader, New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}))
        Assert.Equal({"two.dat"}, Directory.GetFiles(Path.Combine(Home, "Updates", "Mods")).Select(AddressOf Path.GetFileName))
        Assert.Equal({"new.txt"}, Directory.GetFiles(Path.Combine(Home, "Updates", "Files")).Select(AddressOf Path.GetFileName))
        Assert.True(IO.File.Exists(Path.Combine(Home, "Updates", "updatelist.xml")))

        ' The host still lists mod two, but its file is gone, so its download fails and the call
        ' returns False.
        IO.File.Delete(Path.Combine(HostFixture.Data, "mods", "two.dat"))
        Assert.False(Updater.DownloadUpdates(loader, New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}))

        ' The window asks before it downloads, then tells of the failure; each box is answered Yes.
        Dim answered As New List(Of Form)
        ' The timer ticks on the UI thread every 100 ms. It sets DialogResult Yes on each open
        ' form other than MainForm exactly once, which closes the modal box; two boxes are
        ' expected.
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f IsNot MainForm AndAlso Not answered.Contains(f)).ToArray
                                            answered.Add(box)
                                            box.DialogResult = DialogResult.Yes
                                        Next
                                    End Sub
            answer.Start()
            Using form As MainForm = Opened()
                ' Pumps messages for up to 20 seconds so the timer can fire and the window's work
                ' can finish. The count assertion then reports any box that never appeared.
                Dim deadline As Date = Now.AddSeconds(20)
                Do While answered.Count < 2 AndAlso Now < deadline
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                Assert.Equal(2, answered.Count)
                ' After the failed download the window is idle again: LoadMods is enabled and the
                ' progress bar is hidden.
                Assert.True(form.Controls("LoadMods").Enabled)
                Assert.False(form.Controls("Progress").Visible)
            End Using
        End Using
    End Sub

    <Fact>
    Sub HostSchemePostsItAndTheDialogAppliesIt()
        Reset(NewMod(1, False), NewMod(2, False))
        HostFixture.ResetHost()
        Dim posted As New Scheme With {.Name = "Shared"}
        ' In the hex code format "2" means a single mod, ID 2, which Reset wrote above.
        posted.FromStringCode("2")
        Assert.True(Schemes.PostScheme(posted))
        ' The dialog is owned by the main window, so Apply writes the chosen code into that
        ' window's SchemeCode box.
        Using form As MainForm = Opened(), dialog As New OnlineSchemeForm
            dialog.Owner = form
            dialog.Show()
            Dim list As ListBox = dialog.Controls("SchemeList")
            Assert.Equal({"Shared"}, list.Items.Cast(Of Scheme).Select(Function(s) s.Name))
            list.SelectedIndex = 0
            CType(dialog.Controls("ApplySchemeBtn"), Button).PerformClick()
            Assert.Equal("2", form.Controls("SchemeCode").Text)
        End Using
        HostFixture.HostUp(False)
        ' With host.dat at the dead port, PostScheme returns False.
        Assert.False(Schemes.PostScheme(posted))
    End Sub
End Class
