''' <summary>
''' Checks that ModFile.Save and Load round-trip every field and both modlet kinds. It also checks
''' that Load still reads the uncompressed version 1 layout, and that it returns False, without
''' throwing, for an unknown modlet type, an unknown version or an empty file.
''' </summary>
Public Class ModFileTests
    ' Each test has a file of its own.
    Private Shared Function Target(name As String) As String
        Return Path.Combine(Home, name & ".w4m")
    End Function

    <Fact>
    Sub SaveThenLoadKeepsFieldsAndBothModletKinds()
        Dim file As String = Target("saved")
        Dim saved As ModFile = NewMod(7, True, Lines("a.txt", 2, 3, TextLinesMethods.Replace, "new"), FileOf("b.txt", FilesModletMethod.AddFile, "body"))
        saved.ImageStream.Write({1, 2, 3}, 0, 3)
        Assert.True(saved.Save(file))

        Dim loaded As New ModFile
        Assert.True(loaded.Load(file))
        Assert.Equal({7UI, 7L, True, "Mod 7", "Tester", "Test mod 7", 1, 3L}, New Object() {loaded.ID, loaded.RevisionNumber, loaded.IsPermanent, loaded.Name, loaded.Author, loaded.Description, loaded.Category, loaded.ImageStream.Length})
        ' Modlets come back in the order given, the text-lines one first.
        Dim tl As TextLinesModlet = loaded.Modlets(0)
        Assert.Equal({"a.txt", "2", "3", "Replace", "new"}, New String() {tl.FileName, tl.StartLine, tl.EndLine, tl.Method.ToString, tl.Text})
        Dim fm As FilesModlet = loaded.Modlets(1)
        Assert.Equal({"b.txt", "AddFile", "body"}, New String() {fm.FileName, fm.Method.ToString, Text.Encoding.ASCII.GetString(fm.File.ToArray)})
    End Sub

    ' Writes the uncompressed layout that Load reads for version 1, with one modlet of the given type.
    Private Sub WriteVersion1(file As String, modletType As Integer)
        Using w As New BinaryWriter(IO.File.Create(file))
            ' Writes the Int32 version 1, then the Long 5 and the UInteger 9, which the next test
            ' reads back as RevisionNumber 5 and ID 9, then the permanent flag.
            w.Write(1) : w.Write(5L) : w.Write(9UI) : w.Write(False)
            ' Strings carry BinaryWriter's length prefix; the Int32 2 is the category.
            w.Write("Old") : w.Write("Someone") : w.Write("An old mod") : w.Write(2)
            w.Write(0) ' no image
            w.Write(1)
            Dim body As MemoryStream = Lines("c.txt", 1, 0, TextLinesMethods.After, "x").GetStream
            ' Each modlet is an Int32 type, an Int32 byte length, then that many bytes of the
            ' modlet's own stream.
            w.Write(modletType) : w.Write(CInt(body.Length)) : w.Write(body.ToArray)
        End Using
    End Sub

    <Fact>
    Sub LoadsAnUncompressedVersion1File()
        Dim file As String = Target("version1")
        WriteVersion1(file, ModletTypes.TextLines)
        Dim loaded As New ModFile
        Assert.True(loaded.Load(file))
        Assert.Equal({"9", "5", "Old", "Someone", "An old mod", "2"}, New String() {loaded.ID, loaded.RevisionNumber, loaded.Name, loaded.Author, loaded.Description, loaded.Category})
        Assert.Equal("c.txt", CType(loaded.Modlets(0), TextLinesModlet).FileName)
    End Sub

    <Fact>
    Sub RefusesAnUnknownModletTypeOrFileVersionOrAnEmptyFile()
        ' The only difference from a good version 1 file is modlet type 9.
        WriteVersion1(Target("badmodlet"), 9)
        Assert.False(New ModFile().Load(Target("badmodlet")))
        ' Starts with a little-endian Int32 3 as the version.
        IO.File.WriteAllBytes(Target("version3"), {3, 0, 0, 0, 0, 0})
        Assert.False(New ModFile().Load(Target("version3")))
        IO.File.WriteAllBytes(Target("empty"), {})
        Assert.False(New ModFile().Load(Target("empty")))
    End Sub
End Class
