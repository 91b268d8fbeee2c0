<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
    Me.ModPic = New System.Windows.Forms.PictureBox()
    Me.ModList = New System.Windows.Forms.TreeView()
    Me.LoadMods = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.SchemesList = New System.Windows.Forms.ComboBox()
    Me.SaveScheme = New System.Windows.Forms.Button()
    Me.HostScheme = New System.Windows.Forms.Button()
    Me.RemoveScheme = New System.Windows.Forms.Button()
    Me.Author = New System.Windows.Forms.Label()
    Me.Description = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.SchemeCode = New System.Windows.Forms.TextBox()
    Me.CopyCode = New System.Windows.Forms.Button()
    Me.PasteCode = New System.Windows.Forms.Button()
    Me.HelpBtn = New System.Windows.Forms.Button()
    Me.Downloader = New System.ComponentModel.BackgroundWorker()
    Me.Progress = New System.Windows.Forms.ProgressBar()
    Me.CheckUpdates = New System.ComponentModel.BackgroundWorker()
    CType(Me.ModPic, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ModPic
    '
    Me.ModPic.AccessibleDescription = Nothing
    Me.ModPic.AccessibleName = Nothing
    resources.ApplyResources(Me.ModPic, "ModPic")
    Me.ModPic.BackColor = System.Drawing.SystemColors.AppWorkspace
    Me.ModPic.BackgroundImage = Nothing
    Me.ModPic.Font = Nothing
    Me.ModPic.Image = My.Resources.Resources.DefaultImage
    Me.ModPic.ImageLocation = Nothing
    Me.ModPic.InitialImage = Nothing
    Me.ModPic.Name = "ModPic"
    Me.ModPic.TabStop = False
    '
    'ModList
    '
    Me.ModList.AccessibleDescription = Nothing
    Me.ModList.AccessibleName = Nothing
    resources.ApplyResources(Me.ModList, "ModList")
    Me.ModList.BackgroundImage = Nothing
    Me.ModList.CheckBoxes = True
    Me.ModList.Font = Nothing
    Me.ModList.Name = "ModList"
    Me.ModList.Nodes.AddRange(New System.Windows.Forms.TreeNode() {CType(resources.GetObject("ModList.Nodes"),System.Windows.Forms.TreeNode), CType(resources.GetObject("ModList.Nodes1"),System.Windows.Forms.TreeNode)})
    ' Mono drops a TreeNode's Name when it reads it from the resources, and MainForm.vb finds the two
    ' root nodes by these names.
    Me.ModList.Nodes(0).Name = "NormalMods"
    Me.ModList.Nodes(1).Name = "PermanentMods"
    '
    'LoadMods
    '
    Me.LoadMods.AccessibleDescription = Nothing
    Me.LoadMods.AccessibleName = Nothing
    resources.ApplyResources(Me.LoadMods, "LoadMods")
    Me.LoadMods.BackgroundImage = Nothing
    Me.LoadMods.Name = "LoadMods"
    Me.LoadMods.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AccessibleDescription = Nothing
    Me.Label1.AccessibleName = Nothing
    resources.ApplyResources(Me.Label1, "Label1")
    Me.Label1.Font = Nothing
    Me.Label1.Name = "Label1"
    '
    'SchemesList
    '
    Me.SchemesList.AccessibleDescription = Nothing
    Me.SchemesList.AccessibleName = Nothing
    resources.ApplyResources(Me.SchemesList, "SchemesList")
    Me.SchemesList.BackgroundImage = Nothing
    Me.SchemesList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.SchemesList.Font = Nothing
    Me.SchemesList.FormattingEnabled = True
    Me.SchemesList.Name = "SchemesList"
    '
    'SaveScheme
    '
    Me.SaveScheme.AccessibleDescription = Nothing
    Me.SaveScheme.AccessibleName = Nothing
    resources.ApplyResources(Me.SaveScheme, "SaveScheme")
    Me.SaveScheme.BackgroundImage = Nothing
    Me.SaveScheme.Font = Nothing
    Me.SaveScheme.Name = "SaveScheme"
    Me.SaveScheme.UseVisualStyleBackColor = True
    '
    'HostScheme
    '
    Me.HostScheme.AccessibleDescription = Nothing
    Me.HostScheme.AccessibleName = Nothing
    resources.ApplyResources(Me.HostScheme, "HostScheme")
    Me.HostScheme.BackgroundImage = Nothing
    Me.HostScheme.Font = Nothing
    Me.HostScheme.Name = "HostScheme"
    Me.HostScheme.UseVisualStyleBackColor = True
    '
    'RemoveScheme
    '
    Me.RemoveScheme.AccessibleDescription = Nothing
    Me.RemoveScheme.AccessibleName = Nothing
    resources.ApplyResources(Me.RemoveScheme, "RemoveScheme")
    Me.RemoveScheme.BackgroundImage = My.Resources.Resources.Cruz
    Me.RemoveScheme.Font = Nothing
    Me.RemoveScheme.Name = "RemoveScheme"
    Me.RemoveScheme.UseVisualStyleBackColor = True
    '
    'Author
    '
    Me.Author.AccessibleDescription = Nothing
    Me.Author.AccessibleName = Nothing
    resources.ApplyResources(Me.Author, "Author")
    Me.Author.Font = Nothing
    Me.Author.Name = "Author"
    '
    'Description
    '
    Me.Description.AccessibleDescription = Nothing
    Me.Description.AccessibleName = Nothing
    resources.ApplyResources(Me.Description, "Description")
    Me.Description.BackgroundImage = Nothing
    Me.Description.Cursor = System.Windows.Forms.Cursors.Default
    Me.Description.Font = Nothing
    Me.Description.Name = "Description"
    Me.Description.ReadOnly = True
    '
    'Label3
    '
    Me.Label3.AccessibleDescription = Nothing
    Me.Label3.AccessibleName = Nothing
    resources.ApplyResources(Me.Label3, "Label3")
    Me.Label3.Font = Nothing
    Me.Label3.Name = "Label3"
    '
    'Label2
    '
    Me.Label2.AccessibleDescription = Nothing
    Me.Label2.AccessibleName = Nothing
    resources.ApplyResources(Me.Label2, "Label2")
    Me.Label2.Font = Nothing
    Me.Label2.Name = "Label2"
    '
    'SchemeCode
    '
    Me.SchemeCode.AccessibleDescription = Nothing
    Me.SchemeCode.AccessibleName = Nothing
    resources.ApplyResources(Me.SchemeCode, "SchemeCode")
    Me.SchemeCode.BackgroundImage = Nothing
    Me.SchemeCode.Font = Nothing
    Me.SchemeCode.Name = "SchemeCode"
    Me.SchemeCode.ReadOnly = True
    '
    'CopyCode
    '
    Me.CopyCode.AccessibleDescription = Nothing
    Me.CopyCode.AccessibleName = Nothing
    resources.ApplyResources(Me.CopyCode, "CopyCode")
    Me.CopyCode.BackgroundImage = Nothing
    Me.CopyCode.Font = Nothing
    Me.CopyCode.Name = "CopyCode"
    Me.CopyCode.UseVisualStyleBackColor = True
    '
    'PasteCode
    '
    Me.PasteCode.AccessibleDescription = Nothing
    Me.PasteCode.AccessibleName = Nothing
    resources.ApplyResources(Me.PasteCode, "PasteCode")
    Me.PasteCode.BackgroundImage = Nothing
    Me.PasteCode.Font = Nothing
    Me.PasteCode.Name = "PasteCode"
    Me.PasteCode.UseVisualStyleBackColor = True
    '
    'HelpBtn
    '
    Me.HelpBtn.AccessibleDescription = Nothing
    Me.HelpBtn.AccessibleName = Nothing
    resources.ApplyResources(Me.HelpBtn, "HelpBtn")
    Me.HelpBtn.BackgroundImage = Nothing
    Me.HelpBtn.Font = Nothing
    Me.HelpBtn.Name = "HelpBtn"
    Me.HelpBtn.UseVisualStyleBackColor = True
    '
    'Downloader
    '
    Me.Downloader.WorkerReportsProgress = True
    Me.Downloader.WorkerSupportsCancellation = True
    '
    'Progress
    '
    Me.Progress.AccessibleDescription = Nothing
    Me.Progress.AccessibleName = Nothing
    resources.ApplyResources(Me.Progress, "Progress")
    Me.Progress.BackgroundImage = Nothing
    Me.Progress.Font = Nothing
    Me.Progress.Name = "Progress"
    '
    'MainForm
    '
    Me.AccessibleDescription = Nothing
    Me.AccessibleName = Nothing
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackgroundImage = Nothing
    Me.Controls.Add(Me.Progress)
    Me.Controls.Add(Me.HelpBtn)
    Me.Controls.Add(Me.PasteCode)
    Me.Controls.Add(Me.CopyCode)
    Me.Controls.Add(Me.SchemeCode)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Description)
    Me.Controls.Add(Me.Author)
    Me.Controls.Add(Me.RemoveScheme)
    Me.Controls.Add(Me.HostScheme)
    Me.Controls.Add(Me.SaveScheme)
    Me.Controls.Add(Me.SchemesList)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.LoadMods)
    Me.Controls.Add(Me.ModList)
    Me.Controls.Add(Me.ModPic)
    Me.Font = Nothing
    Me.Name = "MainForm"
    CType(Me.ModPic, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout

End Sub
    Friend WithEvents ModPic As System.Windows.Forms.PictureBox
    Friend WithEvents ModList As System.Windows.Forms.TreeView
    Friend WithEvents LoadMods As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SchemesList As System.Windows.Forms.ComboBox
    Friend WithEvents SaveScheme As System.Windows.Forms.Button
    Friend WithEvents HostScheme As System.Windows.Forms.Button
    Friend WithEvents RemoveScheme As System.Windows.Forms.Button
    Friend WithEvents Author As System.Windows.Forms.Label
    Friend WithEvents Description As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SchemeCode As System.Windows.Forms.TextBox
    Friend WithEvents CopyCode As System.Windows.Forms.Button
    Friend WithEvents PasteCode As System.Windows.Forms.Button
    Friend WithEvents HelpBtn As System.Windows.Forms.Button
    Friend WithEvents Downloader As System.ComponentModel.BackgroundWorker
    Friend WithEvents Progress As System.Windows.Forms.ProgressBar
    Friend WithEvents CheckUpdates As System.ComponentModel.BackgroundWorker

End Class
