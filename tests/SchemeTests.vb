''' <summary>
''' Checks Scheme's string code and validity test, and how Schemes saves and loads, using loaders
''' built in memory from the TestMods helpers. The save test writes schemes.dat next to the test
''' assembly twice, so the second save has to replace the first.
''' </summary>
Public Class SchemeTests
    <Fact>
    Sub StringCodeRoundTrips()
        Dim scheme As New Scheme
        scheme.ModIds.AddRange({1UI, 255UI, 4096UI})
        ' The IDs are joined in hexadecimal with dashes, so 255 gives FF and 4096 gives 1000.
        Assert.Equal("1-FF-1000", scheme.GetStringCode())
        Dim back As New Scheme
        Assert.True(back.FromStringCode(scheme.GetStringCode()))
        Assert.Equal(scheme.ModIds.ToArray, back.ModIds.ToArray)
    End Sub

    <Fact>
    Sub IsValidRefusesDuplicatesUnknownIdsAndConflicts()
        Dim loader As Loader = LoaderWith(NewMod(1, False, Lines("a.txt", 1, 2, TextLinesMethods.Replace, "x")),
                                          NewMod(2, False, Lines("a.txt", 2, 0, TextLinesMethods.Replace, "y")),
                                          NewMod(3, False, Lines("b.txt", 1, 0, TextLinesMethods.Replace, "z")))
        Dim valid As New Scheme
        valid.FromStringCode("1-3")
        Assert.True(valid.IsValid(loader))
        ' "1-1" repeats an ID, "1-4" names a mod the loader lacks, and "1-2" pairs the two
        ' overlapping mods.
        For Each code As String In {"1-1", "1-4", "1-2"}
            Dim scheme As New Scheme
            scheme.FromStringCode(code)
            Assert.False(scheme.IsValid(loader), code)
        Next
    End Sub

    <Fact>
    Sub SavedSchemesLoadBackAndRemovedOnesStayGone()
        Dim file As String = Path.Combine(Home, "schemes.dat")
        Dim saved As New Schemes
        For Each name As String In {"A", "B"}
            Dim scheme As New Scheme With {.Name = name}
            scheme.FromStringCode(If(name = "A", "1-2", "3"))
            saved.schemes.Add(scheme)
        Next
        saved.Save(file)
        saved.schemes.RemoveAt(0)
        ' Saving again after removing A means only B should load back, which shows that Save
        ' replaces the file's earlier contents.
        saved.Save(file)
        Dim loaded As New Schemes
        loaded.Load(file)
        Assert.Equal("B:3", String.Join(",", loaded.schemes.ToArray.Select(Function(s As Scheme) s.Name & ":" & s.GetStringCode())))
    End Sub
End Class
