' Runs Updater.exe as a process in a folder of its own, laid out as the main program leaves it after a
' download. It ends by starting the main program, which that folder lacks.
Public Class UpdaterExeTests
    ''' <summary>
    ''' Each test rebuilds this folder under Home, so Updater.exe runs apart from the test
    ''' assembly's files.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Home, "updater")

    ''' <summary>
    ''' modFile is the filename listed for mod 7, and source and destination form the first file
    ''' entry. Mod 0's old.w4m and the sourceless gone.txt are both written with "old" so that a
    ''' test can see whether they get removed.
    ''' </summary>
    Private Sub Lay(modFile As String, source As String, destination As String)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        For Each sub_folder As String In {"Mods", "Updates\Mods", "Updates\Files"}
            Directory.CreateDirectory(Path.Combine(folder, sub_folder))
        Next
        ' Copies the built Updater.exe from Root\bin into the folder it is meant to update.
        IO.File.Copy(Path.Combine(HostFixture.Root, "bin", "Updater.exe"), Path.Combine(folder, "Updater.exe"))
        IO.File.WriteAllText(Path.Combine(folder, "Updates", "modlist.xml"),
            "<r><ModsRoot>mods/</ModsRoot><ModList><Mod id=""7""><Filename>" & modFile & "</Filename></Mod><Mod id=""0""><Filename>old.w4m</Filename></Mod></ModList></r>")
        IO.File.WriteAllText(Path.Combine(folder, "Updates", "updatelist.xml"),
            "<r><AppVersion>3</AppVersion><Files><File><Source>" & source & "</Source><Destination>" & destination & "</Destination></File><File><Source /><Destination>gone.txt</Destination></File></Files></r>")
        IO.File.WriteAllText(Path.Combine(folder, "Updates", "Mods", "new.dat"), "new mod")
        IO.File.WriteAllText(Path.Combine(folder, "Updates", "Files", "help.txt"), "new help")
        For Each file As String In {"Mods\old.w4m", "gone.txt"}
            IO.File.WriteAllText(Path.Combine(folder, file), "old")
        Next
    End Sub

    Private Sub Run()
        ' Waits for the process to exit so the assertions see finished files; standard error is
        ' redirected and does not reach the test output.
        Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(folder, "Updater.exe") & """") With {.UseShellExecute = False, .RedirectStandardError = True}).WaitForExit()
    End Sub

    <Fact>
    Sub AppliesTheDownloadedModsAndFilesAndWritesTheVersion()
        ' Traced: Updates\Mods\new.dat becomes Mods\new.w4m, and help.txt goes to Docs\help.txt.
        ' Mod 0's old.w4m and gone.txt are deleted, and loader.dat holds AppVersion 3 as an 8-byte
        ' Int64.
        Lay("new.dat", "help.txt", "Docs\help.txt")
        Run()
        Assert.Equal("new mod", IO.File.ReadAllText(Path.Combine(folder, "Mods", "new.w4m")))
        Assert.Equal("new help", IO.File.ReadAllText(Path.Combine(folder, "Docs", "help.txt")))
        Assert.False(IO.File.Exists(Path.Combine(folder, "Mods", "old.w4m")))
        Assert.False(IO.File.Exists(Path.Combine(folder, "gone.txt")))
        Assert.Equal(3L, BitConverter.ToInt64(IO.File.ReadAllBytes(Path.Combine(folder, "loader.dat")), 0))
    End Sub

    ''' <summary>
    ''' The cases are a listed mod file missing from Updates\Mods, a mod filename that leads out of
    ''' Updates\Mods, and a destination above the folder. In each case nothing changes: the old
    ''' files stay, no loader.dat is written and no new mod appears.
    ''' </summary>
    <Theory>
    <InlineData("missing.dat", "help.txt", "help.txt")>
    <InlineData("..\Files\help.txt", "help.txt", "help.txt")>
    <InlineData("new.dat", "help.txt", "..\help.txt")>
    Sub RefusesAMissingFileOrAnEscapingPathBeforeTouchingAnything(modFile As String, source As String, destination As String)
        Lay(modFile, source, destination)
        Run()
        Assert.True(IO.File.Exists(Path.Combine(folder, "Mods", "old.w4m")))
        Assert.True(IO.File.Exists(Path.Combine(folder, "gone.txt")))
        Assert.False(IO.File.Exists(Path.Combine(folder, "loader.dat")))
        Assert.Empty(Directory.GetFiles(Path.Combine(folder, "Mods"), "new*"))
    End Sub
End Class
