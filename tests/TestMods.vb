' Helpers that build mods and reset the files the program keeps beside itself (Application.StartupPath
' is this assembly's folder under xunit.console).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestMods
    Public ReadOnly Home As String = Application.StartupPath

    Public ReadOnly Game As String = Path.Combine(Home, "game")

    ' Clears what the program keeps beside itself, points host.dat where no host listens, and lays a
    ' fresh stand-in game, Data\a.txt holding the lines one to four, registered as the install folder.
    Sub Reset(ParamArray mods() As ModFile)
        For Each folder As String In {"Mods", "Backups", "game"}
            If Directory.Exists(Path.Combine(Home, folder)) Then Directory.Delete(Path.Combine(Home, folder), True)
        Next
        For Each file As String In {"InstalledMods.dat", "schemes.dat"}
            IO.File.Delete(Path.Combine(Home, file))
        Next
        HostFixture.HostUp(False)
        Directory.CreateDirectory(Path.Combine(Game, "Data"))
        IO.File.WriteAllLines(Path.Combine(Game, "Data", "a.txt"), {"one", "two", "three", "four"})
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\CODEMASTERS\Worms 4 Mayhem").SetValue("InstallDir", Game)
        Directory.CreateDirectory(Path.Combine(Home, "Mods"))
        For Each m As ModFile In mods
            m.Save(Path.Combine(Home, "Mods", "mod" & m.ID & ".w4m"))
        Next
    End Sub

    ' Opens the main window over the mods that Reset wrote, as the program starts it, and waits until
    ' its update check has been answered, so that no later test meets that answer.
    Function Opened() As MainForm
        Dim form As New MainForm
        form.Show()
        Dim check As ComponentModel.BackgroundWorker = GetType(MainForm).GetField("_CheckUpdates", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
        Do While check.IsBusy
            Application.DoEvents()
        Loop
        Return form
    End Function

    Function GameLines(file As String) As String()
        Return IO.File.ReadAllLines(Path.Combine(Game, file))
    End Function

    Function Lines(file As String, start As Integer, [end] As Integer, method As TextLinesMethods, text As String) As TextLinesModlet
        Return New TextLinesModlet With {.FileName = file, .StartLine = start, .EndLine = [end], .Method = method, .Text = text}
    End Function

    Function FileOf(file As String, method As FilesModletMethod, content As String) As FilesModlet
        Dim modlet As New FilesModlet With {.FileName = file, .Method = method}
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(content)
        modlet.File.Write(bytes, 0, bytes.Length)
        Return modlet
    End Function

    Function NewMod(id As UInteger, permanent As Boolean, ParamArray modlets() As Modlet) As ModFile
        Dim m As New ModFile With {.ID = id, .IsPermanent = permanent, .Name = "Mod " & id, .Author = "Tester", .Description = "Test mod " & id, .Category = 1, .RevisionNumber = id}
        m.Modlets.AddRange(modlets)
        Return m
    End Function

    ' A loader holding the given mods, as OpenMods would leave it.
    Function LoaderWith(ParamArray mods() As ModFile) As Loader
        Dim loader As New Loader
        loader.Mods.AddRange(mods)
        Return loader
    End Function
End Module
