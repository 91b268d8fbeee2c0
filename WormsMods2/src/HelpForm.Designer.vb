<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HelpForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HelpForm))
        Me.help = New System.Windows.Forms.WebBrowser
        Me.SuspendLayout()
        '
        'help
        '
        Me.help.AccessibleDescription = Nothing
        Me.help.AccessibleName = Nothing
        Me.help.AllowNavigation = False
        Me.help.AllowWebBrowserDrop = False
        resources.ApplyResources(Me.help, "help")
        Me.help.IsWebBrowserContextMenuEnabled = False
        Me.help.MinimumSize = New System.Drawing.Size(20, 20)
        Me.help.Name = "help"
        Me.help.ScriptErrorsSuppressed = True
        Me.help.Url = New System.Uri("about:blank", System.UriKind.Absolute)
        Me.help.WebBrowserShortcutsEnabled = False
        '
        'HelpForm
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.help)
        Me.Font = Nothing
        Me.Name = "HelpForm"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents help As System.Windows.Forms.WebBrowser
End Class
