''' <summary>
''' Loads the embedded HTML help resource into its help control.
''' </summary>
Public Class HelpForm

    Private Sub HelpForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        help.DocumentText = My.Resources.HelpHtml
    End Sub

End Class
