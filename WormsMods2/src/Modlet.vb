''' <summary>
''' Base of all modlets: each subclass sets the Type tag in its constructor, and NewModlet turns a
''' stored tag back into a new subclass instance, giving Nothing for unknown tags, which
''' ModFile.Load treats as failure.
''' </summary>
Public MustInherit Class Modlet
    Public Type As ModletTypes = ModletTypes.None

    Public Shared Function NewModlet(ByVal type As ModletTypes) As Modlet
        Select Case type
            Case ModletTypes.TextLines : Return New TextLinesModlet
            Case ModletTypes.Files : Return New FilesModlet
            Case Else : Return Nothing
        End Select
    End Function

    Public MustOverride Function Conflicts(ByVal modlet As Modlet) As Boolean
    Public MustOverride Function Apply(ByVal gFiles As GameFiles) As Boolean

#Region "Serialize/Deserialize"
    Public MustOverride Function FromStream(ByVal stream As System.IO.Stream) As Boolean
    Public MustOverride Function GetStream() As System.IO.MemoryStream

#End Region
End Class
