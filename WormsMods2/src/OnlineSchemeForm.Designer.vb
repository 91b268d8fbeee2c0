<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OnlineSchemeForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OnlineSchemeForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.SchemeList = New System.Windows.Forms.ListBox
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.ApplySchemeBtn = New System.Windows.Forms.Button
        Me.RefreshBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'SchemeList
        '
        Me.SchemeList.FormattingEnabled = True
        resources.ApplyResources(Me.SchemeList, "SchemeList")
        Me.SchemeList.Name = "SchemeList"
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.CancelBtn, "CancelBtn")
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'ApplySchemeBtn
        '
        resources.ApplyResources(Me.ApplySchemeBtn, "ApplySchemeBtn")
        Me.ApplySchemeBtn.Name = "ApplySchemeBtn"
        Me.ApplySchemeBtn.UseVisualStyleBackColor = True
        '
        'RefreshBtn
        '
        resources.ApplyResources(Me.RefreshBtn, "RefreshBtn")
        Me.RefreshBtn.Name = "RefreshBtn"
        Me.RefreshBtn.UseVisualStyleBackColor = True
        '
        'OnlineSchemeForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.Controls.Add(Me.RefreshBtn)
        Me.Controls.Add(Me.ApplySchemeBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.SchemeList)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "OnlineSchemeForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SchemeList As System.Windows.Forms.ListBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents ApplySchemeBtn As System.Windows.Forms.Button
    Friend WithEvents RefreshBtn As System.Windows.Forms.Button
End Class
