''' <summary>
''' Checks Loader and the modlet classes against a game folder and a home folder that Reset fills
''' for each test. The tests cover opening the Mods folder with its translation table, reading
''' InstalledMods.dat, applying and unloading schemes, how TextLines and Files modlets edit and
''' conflict, and how GameFiles backs up and restores originals. The assertions show that the
''' original Data\a.txt holds the lines one to four.
''' </summary>
Public Class LoaderTests
    Private Shared Function Opened() As Loader
        Dim loader As New Loader
        loader.OpenMods(Path.Combine(Home, "Mods"))
        loader.LoadInstalledModsList()
        Return loader
    End Function

    <Fact>
    Sub LoadModsPatchesFromTheOriginalsAndKeepsThemInBackups()
        Reset(NewMod(1, True, Lines("Data\a.txt", 1, 0, TextLinesMethods.Replace, "ONE")),
              NewMod(2, False, Lines("Data\a.txt", 4, 0, TextLinesMethods.After, "five")),
              NewMod(3, False, FileOf("Data\new.txt", FilesModletMethod.AddFile, "added")))
        Dim loader As Loader = Opened()
        loader.InstalledMods.Add(1UI)
        loader.CurrentScheme.FromStringCode("2-3")
        For i As Integer = 1 To 2
            Assert.True(loader.ApplyMods(loader.CurrentScheme))
            Assert.Equal({"ONE", "two", "three", "four", "five"}, GameLines("Data\a.txt"))
        Next
        Assert.Equal("added", IO.File.ReadAllText(Path.Combine(Game, "Data", "new.txt")))
        ' The backup keeps the unmodified original, not mod 1's ONE.
        Assert.Equal({"one", "two", "three", "four"}, IO.File.ReadAllLines(Path.Combine(Home, "Backups", "Data", "a.txt")))
        ' InstalledMods.dat holds each installed id as a 4-byte little-endian UInteger; only mod 1
        ' was added.
        Assert.Equal({1, 0, 0, 0}, IO.File.ReadAllBytes(Path.Combine(Home, "InstalledMods.dat")))

        ' Unloading undoes the scheme's mods but keeps permanent mod 1's replacement.
        loader.UnloadMods()
        Assert.Equal({"ONE", "two", "three", "four"}, GameLines("Data\a.txt"))
    End Sub

    <Fact>
    Sub OpenModsTranslatesAndSkipsIdZeroAndRepeatedIds()
        ' Three files carry ids 1, 0 and 1. The count of 1 shows that id 0 and the repeated id are
        ' skipped, and IsPermanent False shows the non-permanent mod 1 is kept, not zcopy.w4m's
        ' permanent copy.
        Reset(NewMod(1, False), NewMod(0, False))
        NewMod(1, True).Save(Path.Combine(Home, "Mods", "zcopy.w4m"))
        Dim lang As String = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
        ' The entry for the current UI language and id 1 replaces name, author and description.
        IO.File.WriteAllText(Path.Combine(Home, "Mods", "translation.xml"),
            "<T><TranslationTable><L lang=""" & lang & """><M id=""1""><Name>Uno</Name><Author>Ana</Author><Description>Desc</Description></M></L></TranslationTable></T>")
        Dim loader As Loader = Opened()
        Assert.Equal(1, loader.Mods.Count)
        Dim m As ModFile = loader.FindMod(1)
        Assert.Equal({"Uno", "Ana", "Desc", "False"}, New String() {m.Name, m.Author, m.Description, m.IsPermanent})
    End Sub

    <Fact>
    Sub InstalledListDropsDuplicatesAndUnknownIds()
        Reset(NewMod(1, True), NewMod(2, True))
        ' Little-endian ids 2, 9, 2 and 1, then a lone byte 7. The unknown 9 and the repeated 2
        ' are dropped and the incomplete last entry adds nothing, leaving 2 then 1 in file order.
        IO.File.WriteAllBytes(Path.Combine(Home, "InstalledMods.dat"), {2, 0, 0, 0, 9, 0, 0, 0, 2, 0, 0, 0, 1, 0, 0, 0, 7})
        Assert.Equal({2UI, 1UI}, Opened().InstalledMods.ToArray)
    End Sub

    <Fact>
    Sub ApplyModsRefusesAnIdOfNoLoadedMod()
        Reset(NewMod(1, False))
        Dim loader As Loader = Opened()
        loader.CurrentScheme.FromStringCode("1-5")
        ' No mod 5 is loaded. xUnit's Assert.Throws matches the exact type, so ApplyMods must
        ' throw a plain Exception.
        Assert.Throws(Of Exception)(Function() loader.ApplyMods(loader.CurrentScheme))
    End Sub

    <Fact>
    Sub TextLinesReplaceBeforeAndAfter()
        Reset()
        Dim files As New GameFiles
        ' The upper-case A.TXT edits the same file as a.txt, so all three edits land in one file.
        For Each modlet As Modlet In {Lines("Data\a.txt", 2, 3, TextLinesMethods.Replace, "TWO"), Lines("Data\A.TXT", 1, 0, TextLinesMethods.Before, "zero"), Lines("Data\a.txt", 4, 0, TextLinesMethods.After, "five")}
            Assert.True(modlet.Apply(files))
        Next
        ' A modlet whose method is None is refused with False.
        Assert.False(Lines("Data\a.txt", 1, 0, TextLinesMethods.None, "x").Apply(files))
        ' SaveFiles writes the edited lines to the game folder, where GameLines reads them.
        files.SaveFiles()
        Assert.Equal({"zero", "one", "TWO", "four", "five"}, GameLines("Data\a.txt"))
    End Sub

    <Fact>
    Sub ConflictRulesBetweenModlets()
        Dim replace13 As TextLinesModlet = Lines("Data\a.txt", 1, 3, TextLinesMethods.Replace, "x")
        Assert.True(replace13.Conflicts(Lines("DATA\A.txt", 3, 0, TextLinesMethods.Replace, "y")))
        Assert.True(replace13.Conflicts(Lines("Data\a.txt", 2, 0, TextLinesMethods.After, "y")))
        Assert.False(replace13.Conflicts(Lines("Data\a.txt", 4, 5, TextLinesMethods.Replace, "y")))
        Assert.False(replace13.Conflicts(Lines("Data\b.txt", 1, 3, TextLinesMethods.Replace, "y")))
        Assert.False(Lines("Data\a.txt", 1, 0, TextLinesMethods.Before, "x").Conflicts(Lines("Data\a.txt", 1, 0, TextLinesMethods.After, "y")))
        Dim file As FilesModlet = FileOf("Data\a.txt", FilesModletMethod.ReplaceFile, "x")
        ' A whole-file modlet conflicts with any modlet on the same file, line edits included, in
        ' either direction.
        Assert.True(replace13.Conflicts(file))
        Assert.True(file.Conflicts(Lines("data\a.txt", 9, 0, TextLinesMethods.After, "y")))
        Assert.True(file.Conflicts(FileOf("DATA\A.TXT", FilesModletMethod.AddFile, "y")))
        Assert.False(file.Conflicts(FileOf("Data\b.txt", FilesModletMethod.ReplaceFile, "y")))
    End Sub

    <Fact>
    Sub ReplaceFileBacksUpTheOriginalAndRestoreAllFilesPutsItBack()
        Reset()
        Dim files As New GameFiles
        FileOf("Data\a.txt", FilesModletMethod.ReplaceFile, "new").Apply(files)
        ' The backup still holds the original four lines after two replacements, so it is taken
        ' only once, before the first replacement.
        FileOf("Data\a.txt", FilesModletMethod.ReplaceFile, "newer").Apply(files)
        Assert.Equal({"newer"}, GameLines("Data\a.txt"))
        Assert.Equal({"one", "two", "three", "four"}, IO.File.ReadAllLines(Path.Combine(Home, "Backups", "Data", "a.txt")))
        ' RestoreAllFiles puts the backup back and deletes it.
        files.RestoreAllFiles()
        Assert.Equal({"one", "two", "three", "four"}, GameLines("Data\a.txt"))
        Assert.False(IO.File.Exists(Path.Combine(Home, "Backups", "Data", "a.txt")))
    End Sub
End Class
