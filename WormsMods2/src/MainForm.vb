''' <summary>
''' The form lists every loaded mod in a tree with two root groups, permanent and normal, each split
''' into category nodes. Checking a mod records its id, either in the loader's installed list for
''' permanent mods or in the current scheme's ids for normal mods, and locks and greys every mod it
''' conflicts with. Scheme actions all end in SelectScheme, which unchecks the whole tree and
''' re-checks a scheme's ids, so the check handlers rebuild the loader state. These actions are
''' saving to schemes.dat, removing, pasting a scheme code and picking from the list. Two background
''' workers first check for updates and then, if the user agrees, download them and start
''' Updater.exe.
''' </summary>
Public Class MainForm

    ''' <summary>
    ''' Shared by every handler: it holds the mod list, saved schemes, installed and locked ids, and
    ''' the current scheme that the check handlers edit.
    ''' </summary>
    Public loader As New Loader()

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The update check runs on a worker thread while the form fills; its answer is handled in
        ' CheckUpdates_RunWorkerCompleted.
        CheckUpdates.RunWorkerAsync()

        ' Mods are opened only when the Mods folder exists, but the installed list and schemes.dat
        ' are loaded either way.
        If (My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\Mods")) Then
            loader.OpenMods(Application.StartupPath & "\Mods")
        End If
        loader.LoadInstalledModsList()

        loader.schemes.Load(Application.StartupPath & "\schemes.dat")

        ' These lookups expect root nodes with exactly these names; an empty Find result would
        ' make the (0) index throw.
        Dim NormalMods As TreeNode = ModList.Nodes.Find("NormalMods", False)(0)
        Dim PermanentMods As TreeNode = ModList.Nodes.Find("PermanentMods", False)(0)

        For Each file As ModFile In loader.Mods
            Dim cat, node As TreeNode
            Dim cats() As TreeNode

            If (file.IsPermanent) Then
                cat = PermanentMods
            Else
                cat = NormalMods
            End If
            ' Category nodes are keyed by the category's ToString under each root, so two normal
            ' mods of one category share a node, while a permanent mod of that category gets its
            ' own node under PermanentMods.
            cats = cat.Nodes.Find(file.Category.ToString(), False)
            If (cats.Length = 0) Then
                node = cat.Nodes.Add(file.Category.ToString(), file.GetCategoryName())
            Else
                node = cats(0)
            End If

            Dim mod_node As TreeNode
            mod_node = node.Nodes.Add(file.Name)
            ' The "mod_" & ID name is the key every later Find uses. A non-Nothing Tag is what
            ' marks a node as a mod rather than a root or category.
            mod_node.Name = "mod_" & file.ID
            mod_node.Tag = file.ID
        Next

        ' Setting Checked raises AfterCheck, which edits the loader's lists; iterating a copy
        ' keeps the loop valid if InstalledMods changes meanwhile.
        Dim installed_mods As ArrayList = loader.InstalledMods.Clone()
        For Each mod_id As UInt32 In installed_mods
            ' An installed id with no matching node makes the (0) index throw.
            ModList.Nodes.Find("mod_" & mod_id, True)(0).Checked = True
        Next

        ' This entry is not a Scheme, so selecting it takes the branch that opens the online
        ' schemes dialog.
        SchemesList.Items.Add(My.Resources.OnlineSchemes)

        ' The empty scheme is shown but not added to loader.schemes.schemes, so it is never saved
        ' and cannot be removed. Selecting it just unchecks the normal mods.
        Dim EmptyScheme As New Scheme With {.Name = My.Resources.EmptySchemeName}
        SchemesList.Items.Add(EmptyScheme)
        For Each scheme As Scheme In loader.schemes.schemes
            SchemesList.Items.Add(scheme)
        Next

        ModList.ExpandAll()
        ModList.SelectedNode = NormalMods

        loader.ApplyMods(Nothing)
    End Sub

    Private Sub ModList_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ModList.BeforeCheck
        ' Only a change to checked can be refused: root and category nodes have no Tag, and locked
        ' mods conflict with something already checked. Unchecking is always allowed.
        If Not e.Node.Checked AndAlso (e.Node.Tag Is Nothing Or loader.LockedMods.Contains(e.Node.Tag)) Then e.Cancel = True
    End Sub

    Private Sub ModList_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ModList.AfterCheck
        Dim mod_file As ModFile = loader.FindMod(e.Node.Tag)

        If e.Node.Checked Then
            ' Each mod that conflicts with the newly checked one is added once to LockedMods and
            ' greyed, so BeforeCheck will refuse it from now on.
            For Each conf_mod_id As UInt32 In mod_file.GetConflictiveMods(loader)
                If Not loader.LockedMods.Contains(conf_mod_id) Then
                    loader.LockedMods.Add(conf_mod_id)
                End If

                Dim nodes() As TreeNode = ModList.Nodes.Find("mod_" & conf_mod_id, True)
                If nodes.Length > 0 Then nodes(0).ForeColor = SystemColors.GrayText
            Next

            ' Permanent mods go to InstalledMods without duplicates; normal mods go to the current
            ' scheme's ids.
            If mod_file.IsPermanent Then
                If Not loader.InstalledMods.Contains(mod_file.ID) Then loader.InstalledMods.Add(mod_file.ID)
            Else
                loader.CurrentScheme.ModIds.Add(mod_file.ID)
            End If
        Else
            Dim mods_list As TreeNode

            If mod_file.IsPermanent Then
                loader.InstalledMods.Remove(mod_file.ID)
                mods_list = ModList.Nodes.Find("PermanentMods", False)(0)
            Else
                loader.CurrentScheme.ModIds.Remove(mod_file.ID)
                mods_list = ModList.Nodes.Find("NormalMods", False)(0)
            End If

            ' Unchecking cannot just unlock the removed mod's conflicts, since another checked mod
            ' may share them. So locks are cleared, colours are reset, and locks are rebuilt from
            ' every remaining mod. Example: if A and B both conflict with C, unchecking A clears
            ' C, then B's pass locks and greys C again.
            loader.LockedMods.Clear()
            ' The three loop levels match the root, category and mod depth built in MainForm_Load.
            For Each root_node As TreeNode In ModList.Nodes
                For Each category_node As TreeNode In root_node.Nodes
                    For Each node As TreeNode In category_node.Nodes
                        node.ForeColor = mods_list.ForeColor
                    Next
                Next
            Next

            For Each id As UInt32 In loader.CurrentScheme.ModIds
                For Each conf_mod_id As UInt32 In loader.FindMod(id).GetConflictiveMods(loader)
                    If Not loader.LockedMods.Contains(conf_mod_id) Then
                        loader.LockedMods.Add(conf_mod_id)
                    End If

                    Dim nodes() As TreeNode = ModList.Nodes.Find("mod_" & conf_mod_id, True)
                    If nodes.Length > 0 Then nodes(0).ForeColor = SystemColors.GrayText
                Next
            Next

            For Each id As UInt32 In loader.InstalledMods
                For Each conf_mod_id As UInt32 In loader.FindMod(id).GetConflictiveMods(loader)
                    If Not loader.LockedMods.Contains(conf_mod_id) Then
                        loader.LockedMods.Add(conf_mod_id)
                    End If

                    Dim nodes() As TreeNode = ModList.Nodes.Find("mod_" & conf_mod_id, True)
                    If nodes.Length > 0 Then nodes(0).ForeColor = SystemColors.GrayText
                Next
            Next
        End If

        ' The scheme code box is refreshed after both checking and unchecking.
        SchemeCode.Text = loader.CurrentScheme.GetStringCode()
    End Sub

    Private Sub ModList_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ModList.AfterSelect

        ' Root and category nodes have no Tag, so they get a blank author, empty description and
        ' the resource default image.
        If e.Node.Tag IsNot Nothing Then
            Dim mod_file As ModFile = loader.FindMod(e.Node.Tag)

            Author.Text = My.Resources.Author & ": " & mod_file.Author
            Description.Text = mod_file.Description

            Dim PreviewImage As Image = mod_file.PreviewImage
            If (PreviewImage IsNot Nothing) Then
                ModPic.Image = PreviewImage
            Else
                ' A mod with no preview falls back to the loader's default image, not the resource
                ' one used for non-mod nodes.
                ModPic.Image = loader.DefaultImage
            End If
        Else
            Author.Text = My.Resources.Author & ":"
            Description.Text = String.Empty
            ModPic.Image = My.Resources.DefaultImage
        End If
    End Sub

    Private Sub LoadMods_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadMods.Click

        If loader.ApplyMods(loader.CurrentScheme) Then
            MsgBox(My.Resources.ModsLoadedSuccessfully)
        Else
            MsgBox(My.Resources.ModsLoadedError)
        End If
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs on every close, whatever was applied during the session.
        loader.UnloadMods()
    End Sub

    Private Sub SaveScheme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveScheme.Click

        If loader.CurrentScheme.ModIds.Count = 0 Then
            MsgBox(My.Resources.EmptySchemeNotify)
            Return
        End If

        Dim scheme_name As String = InputBox(My.Resources.SchemeNameRequest)

        ' InputBox returns an empty string on Cancel, so cancelling and entering nothing both
        ' abort.
        If String.IsNullOrEmpty(scheme_name) Then Return

        ' Names are compared case-insensitively, so "Fun" is rejected when "fun" is already saved.
        For Each SchemeI As Scheme In loader.schemes.schemes
            If String.Equals(SchemeI.Name, scheme_name, StringComparison.OrdinalIgnoreCase) Then
                MsgBox(My.Resources.SchemeNameAlreadyExists)
                Return
            End If
        Next

        ' A separate Scheme receives the ids instead of storing CurrentScheme itself, whose ids
        ' keep changing as boxes are checked.
        Dim AppliedScheme As New Scheme
        AppliedScheme.Name = scheme_name
        AppliedScheme.ModIds.AddRange(loader.CurrentScheme.ModIds)

        loader.schemes.schemes.Add(AppliedScheme)
        SchemesList.Items.Add(AppliedScheme)

        loader.schemes.Save(Application.StartupPath & "\schemes.dat")
    End Sub

    Private Sub RemoveScheme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveScheme.Click
        If SchemesList.SelectedItem Is Nothing Then Return

        ' SelectedItem is typed Object, so the .Name and .IsValid calls on it here and below are
        ' late-bound.
        If SchemesList.SelectedItem.GetType().Name = "Scheme" Then
            Dim scheme As Scheme = Nothing

            For Each SchemeI As Scheme In loader.schemes.schemes
                ' The saved scheme is found by name; the empty scheme and the online entry never
                ' match and are left alone.
                If SchemeI.Name = SchemesList.SelectedItem.Name Then
                    scheme = SchemeI
                    Exit For
                End If
            Next

            If scheme IsNot Nothing Then
                loader.schemes.schemes.Remove(scheme)
                loader.schemes.Save(Application.StartupPath & "\schemes.dat")
                SchemesList.Items.Remove(SchemesList.SelectedItem)
                ' The button stays disabled until a saved scheme is selected again in
                ' SelectionChangeCommitted.
                RemoveScheme.Enabled = False
            End If
        End If
    End Sub

    Private Sub CopyCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyCode.Click

        Dim scheme_code As String

        scheme_code = loader.CurrentScheme.GetStringCode()

        ' An empty code clears the clipboard so older text is not left behind.
        If Not String.IsNullOrEmpty(scheme_code) Then
            My.Computer.Clipboard.SetText(scheme_code)
        Else
            My.Computer.Clipboard.Clear()
        End If
    End Sub

    Private Sub PasteCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteCode.Click

        If Not My.Computer.Clipboard.ContainsText Then
            MsgBox(My.Resources.SchemeCodeEmpty)
            Return
        End If

        Dim StrCode As String = My.Computer.Clipboard.GetText()
        Dim scheme As New Scheme
        ' The pasted code is parsed and then validated against the loaded mods. If the loader
        ' cannot apply it, the user can still go on by answering Yes.
        scheme.FromStringCode(StrCode)

        If Not scheme.IsValid(loader) Then
            MsgBox(My.Resources.SchemeNotValidNotify)
            Return
        End If

        If Not loader.CanApplyScheme(scheme) Then
            If MsgBox(My.Resources.CantApplySchemeNotify, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return
        End If

        SelectScheme(scheme)
    End Sub

    ''' <summary>
    ''' Puts a scheme into the tree by toggling check boxes, so all bookkeeping happens in
    ''' AfterCheck. Unchecking removes ids from InstalledMods and CurrentScheme and rebuilds locks.
    ''' </summary>
    Public Sub SelectScheme(ByVal scheme As Scheme)

        Dim NormalMods As TreeNode = ModList.Nodes.Find("NormalMods", False)(0)
        Dim PermanentMods As TreeNode = ModList.Nodes.Find("PermanentMods", False)(0)

        ' Copied before unchecking, because unchecking each permanent mod removes its id from
        ' loader.InstalledMods.
        Dim installedMods As ArrayList = loader.InstalledMods.Clone()

        For Each category_item As TreeNode In NormalMods.Nodes
            For Each mod_node As TreeNode In category_item.Nodes
                mod_node.Checked = False
            Next
        Next

        For Each category_item As TreeNode In PermanentMods.Nodes
            For Each mod_node As TreeNode In category_item.Nodes
                mod_node.Checked = False
            Next
        Next

        For Each mod_id As UInt32 In scheme.ModIds
            ' Only the NormalMods subtree is searched, so each scheme id must name a normal mod or
            ' the (0) index throws. An id locked by a mod checked earlier is refused by
            ' BeforeCheck and stays unchecked.
            NormalMods.Nodes.Find("mod_" & mod_id, True)(0).Checked = True
        Next

        For Each mod_id As UInt32 In installedMods
            ' Permanent mods are restored from the copy after the scheme's normal mods are
            ' checked.
            PermanentMods.Nodes.Find("mod_" & mod_id, True)(0).Checked = True
        Next
    End Sub

    Private Sub SchemesList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles SchemesList.SelectionChangeCommitted

        If SchemesList.SelectedItem Is Nothing Then Return


        If SchemesList.SelectedItem.GetType().Name = "Scheme" Then
            Dim selected As Boolean = False
            For Each SchemeI As Scheme In loader.schemes.schemes
                If SchemeI.Name = SchemesList.SelectedItem.Name Then
                    selected = True
                    Exit For
                End If
            Next
            ' Remove is enabled only when the selection matches a saved scheme by name, so the
            ' empty scheme leaves it disabled.
            RemoveScheme.Enabled = selected

            If Not SchemesList.SelectedItem.IsValid(loader) Then
                MsgBox(My.Resources.SchemeNotValidNotify)
                Return
            End If

            If Not loader.CanApplyScheme(SchemesList.SelectedItem) Then
                If MsgBox(My.Resources.CantApplySchemeNotify, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return
            End If

            SelectScheme(SchemesList.SelectedItem)
        Else
            ' The selection is cleared before the online dialog opens modally, with this form as
            ' its Owner.
            SchemesList.SelectedItem = Nothing

            Dim OnlineSchemesForm As New OnlineSchemeForm
            OnlineSchemesForm.Owner = Me
            OnlineSchemesForm.ShowDialog()
        End If

    End Sub

    Private Sub HelpBtn_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
        ) Handles HelpBtn.Click
        Dim Help As New HelpForm
        Help.ShowDialog()
    End Sub

    Private Sub Downloader_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Downloader.DoWork
        ' The worker passes itself to Updater; its progress reports arrive in
        ' Downloader_ProgressChanged, and Result carries success.
        If Updater.DownloadUpdates(loader, CType(sender, System.ComponentModel.BackgroundWorker)) Then
            e.Result = True
        Else
            e.Result = False
        End If
    End Sub
    Private Sub Downloader_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Downloader.ProgressChanged
        Progress.Value = e.ProgressPercentage
    End Sub

    Private Sub Downloader_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Downloader.RunWorkerCompleted
        ' On failure the progress bar is hidden and LoadMods, disabled when the download began, is
        ' enabled again.
        If e.Result = False Then
            MsgBox(My.Resources.DownloadError)
            Progress.Visible = False
            LoadMods.Enabled = True
            Return
        End If

        loader.ApplyMods(Nothing)

        Dim ProcId As Int32 = Process.GetCurrentProcess().Id
        ' Updater.exe receives this process's id as its only argument; this form does not close
        ' itself here.
        Shell(Application.StartupPath & "\Updater.exe " & ProcId.ToString(), AppWinStyle.NormalFocus)
    End Sub

    Private Sub CheckUpdates_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CheckUpdates.DoWork
        If loader.CheckUpdates() Then
            e.Result = True
        Else
            e.Result = False
        End If
    End Sub

    Private Sub CheckUpdates_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CheckUpdates.RunWorkerCompleted
        ' The download starts only on Yes. The bar is shown and LoadMods disabled until
        ' Downloader_RunWorkerCompleted.
        If e.Result = True Then
            If MsgBox(My.Resources.UpdatesAvailable, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Progress.Visible = True
                LoadMods.Enabled = False
                Downloader.RunWorkerAsync()
            End If
        End If
    End Sub

    Private Sub HostScheme_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HostScheme.Click
        If loader.CurrentScheme.ModIds.Count = 0 Then
            MsgBox(My.Resources.EmptySchemeNotify)
            Return
        End If

        Dim scheme_name As String = InputBox(My.Resources.SchemeNameRequest)

        If String.IsNullOrEmpty(scheme_name) Then Return

        ' Unlike SaveScheme, this renames CurrentScheme itself, and the name stays even if posting
        ' fails.
        loader.CurrentScheme.Name = scheme_name

        If Not Schemes.PostScheme(loader.CurrentScheme) Then
            MsgBox(My.Resources.CantPostScheme)
            Return
        End If
    End Sub
End Class
