''' <summary>
''' Lists schemes fetched from the mods host and lets the user apply one to the owning main form.
''' Loading and the Refresh button both rebuild the list and then recompute the Apply button state,
''' because clearing the items drops any selection. If the fetch returns Nothing, the list stays
''' empty. Applying, by button or double-click, needs Owner to be a MainForm. It first rejects a
''' scheme that fails IsValid against that form's loader. If the loader reports it cannot apply the
''' scheme, the user must confirm with Yes before MainForm.SelectScheme receives it.
''' </summary>
Public Class OnlineSchemeForm

    Private Sub OnlineSchemeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshList()
        UpdateBtnState()
    End Sub

    Private Sub RefreshList()
        SchemeList.Items.Clear()
        Dim onlineSchemes() As Scheme = Schemes.GetOnlineSchemes()
        If onlineSchemes Is Nothing Then
            Return
        End If
        For Each schemeItem As Scheme In onlineSchemes
            SchemeList.Items.Add(schemeItem)
        Next
    End Sub

    Private Sub RefreshBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshBtn.Click
        RefreshList()
        UpdateBtnState()
    End Sub

    Private Sub UpdateBtnState()
        If SchemeList.SelectedItem Is Nothing Then
            ApplySchemeBtn.Enabled = False
        Else
            ApplySchemeBtn.Enabled = True
        End If
    End Sub

    Private Sub ApplySchemeBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplySchemeBtn.Click
        ApplyScheme()
    End Sub

    Private Sub SchemeList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchemeList.SelectedIndexChanged
        UpdateBtnState()
    End Sub

    Private Sub ApplyScheme()
        If SchemeList.SelectedItem Is Nothing Then
            Return
        End If
        Dim mf As MainForm = Me.Owner
        If Not SchemeList.SelectedItem.IsValid(mf.loader) Then
            MsgBox(My.Resources.SchemeNotValidNotify)
            Return
        End If
        If mf.loader.CanApplyScheme(SchemeList.SelectedItem) = False Then
            If MsgBox(My.Resources.CantApplySchemeNotify, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Return
            End If
        End If
        mf.SelectScheme(SchemeList.SelectedItem)
    End Sub

    Private Sub SchemeList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SchemeList.DoubleClick
        ApplyScheme()
    End Sub
End Class
