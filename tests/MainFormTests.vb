''' <summary>
''' Drives MainForm through its named controls against mods written by Reset. The tests cover how
''' the ModList tree groups and ticks mods, what selecting a mod shows, how ticking handles
''' conflicts and the scheme code, copying and pasting codes, and what closing undoes.
''' </summary>
Public Class MainFormTests
    ''' <summary>
    ''' Searches the whole tree by node key, which is mod_ plus the id; with no match, the (0) index
    ''' throws.
    ''' </summary>
    Private Shared Function Find(form As MainForm, key As String) As TreeNode
        Return CType(form.Controls("ModList"), TreeView).Nodes.Find(key, True)(0)
    End Function

    <Fact>
    Sub ListsEachModUnderItsRootAndCategoryTickingInstalledOnes()
        Dim permanent As ModFile = NewMod(1, True), normal As ModFile = NewMod(2, False)
        ' NewMod's own category 1 groups under Armas and category 2 under Gusanos, below the
        ' PermanentMods or NormalMods root.
        permanent.Category = 2
        Reset(permanent, normal)
        ' Only id 1 is listed as installed, so only mod 1 starts ticked.
        IO.File.WriteAllBytes(Path.Combine(Home, "InstalledMods.dat"), {1, 0, 0, 0})
        Using form As MainForm = Opened()
            Dim mod1 As TreeNode = Find(form, "mod_1"), mod2 As TreeNode = Find(form, "mod_2")
            Assert.Equal({"Mod 1", "Gusanos", "PermanentMods"}, {mod1.Text, mod1.Parent.Text, mod1.Parent.Parent.Name})
            Assert.Equal({"Mod 2", "Armas", "NormalMods"}, {mod2.Text, mod2.Parent.Text, mod2.Parent.Parent.Name})
            Assert.True(mod1.Checked)
            Assert.False(mod2.Checked)
            Dim schemes As ComboBox = form.Controls("SchemesList")
            Assert.Equal(2, schemes.Items.Count)
        End Using
    End Sub

    <Fact>
    Sub SelectingAModShowsItsAuthorDescriptionAndImage()
        Dim pictured As ModFile = NewMod(2, False)
        Dim image As New Bitmap(3, 2)
        ' Mod 2 gets a 3 by 2 PNG; mod 1 has none and shows the loader's DefaultImage instance
        ' itself.
        image.Save(pictured.ImageStream, Imaging.ImageFormat.Png)
        Reset(NewMod(1, False), pictured)
        Using form As MainForm = Opened()
            Dim list As TreeView = form.Controls("ModList"), picture As PictureBox = form.Controls("ModPic")
            list.SelectedNode = Find(form, "mod_1")
            Assert.Equal({"Autor: Tester", "Test mod 1"}, {form.Controls("Author").Text, form.Controls("Description").Text})
            Assert.Same(form.loader.DefaultImage, picture.Image)
            list.SelectedNode = Find(form, "mod_2")
            Assert.Equal(3, picture.Image.Width)
        End Using
    End Sub

    <Fact>
    Sub TickingLocksConflictingModsAndUntickingFreesThem()
        Reset(NewMod(1, False, Lines("Data\a.txt", 1, 0, TextLinesMethods.Replace, "x")),
              NewMod(2, False, Lines("Data\a.txt", 1, 0, TextLinesMethods.Replace, "y")),
              NewMod(3, False, Lines("Data\a.txt", 2, 0, TextLinesMethods.Replace, "z")))
        Using form As MainForm = Opened()
            Dim mod1 As TreeNode = Find(form, "mod_1"), mod2 As TreeNode = Find(form, "mod_2")
            mod1.Checked = True
            Find(form, "mod_3").Checked = True
            ' Ticking mod 2 while mod 1 is ticked is undone and its node greyed. The code lists
            ' ticked mods in the order they were ticked.
            mod2.Checked = True
            Assert.False(mod2.Checked)
            Assert.Equal(SystemColors.GrayText, mod2.ForeColor)
            Assert.Equal("1-3", form.Controls("SchemeCode").Text)
            ' Unticking mod 1 frees mod 2, and ticking mod 2 then appends it after 3.
            mod1.Checked = False
            Assert.NotEqual(SystemColors.GrayText, mod2.ForeColor)
            mod2.Checked = True
            Assert.Equal("3-2", form.Controls("SchemeCode").Text)
        End Using
    End Sub

    <Fact>
    Sub CopyCodeThenPasteCodeTicksTheSchemesMods()
        ' Mod 3 is permanent, so the copied code holds only mod 2.
        Reset(NewMod(1, False), NewMod(2, False), NewMod(3, True))
        Using form As MainForm = Opened()
            Find(form, "mod_2").Checked = True
            Find(form, "mod_3").Checked = True
            CType(form.Controls("CopyCode"), Button).PerformClick()
            Assert.Equal("2", Clipboard.GetText())
            Find(form, "mod_2").Checked = False
            Find(form, "mod_1").Checked = True
            ' Pasting the code 2 unticks mod 1 and ticks mod 2 but leaves permanent mod 3 ticked.
            CType(form.Controls("PasteCode"), Button).PerformClick()
            Assert.Equal({False, True, True}, {Find(form, "mod_1").Checked, Find(form, "mod_2").Checked, Find(form, "mod_3").Checked})
        End Using
    End Sub

    <Fact>
    Sub ClosingLeavesOnlyThePermanentModsApplied()
        Reset(NewMod(1, True, Lines("Data\a.txt", 1, 0, TextLinesMethods.Replace, "ONE")),
              NewMod(2, False, Lines("Data\a.txt", 2, 0, TextLinesMethods.Replace, "TWO")))
        Dim form As MainForm = Opened()
        Find(form, "mod_1").Checked = True
        Find(form, "mod_2").Checked = True
        ' What Load mods does before its message box.
        Assert.True(form.loader.ApplyMods(form.loader.CurrentScheme))
        Assert.Equal({"ONE", "TWO", "three", "four"}, GameLines("Data\a.txt"))
        ' Closing undoes normal mod 2's TWO but keeps permanent mod 1's ONE.
        form.Close()
        Assert.Equal({"ONE", "two", "three", "four"}, GameLines("Data\a.txt"))
    End Sub
End Class
