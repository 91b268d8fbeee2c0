''' <summary>
''' Edits one text file by line number: Replace overwrites a range, while After and Before add text
''' around a single line. Apply works on the GameFile that GameFiles.GetFile returns for FileName
''' and keeps its line count the same, so other modlets' line numbers stay valid. Conflicts compares
''' line ranges with other line modlets and treats a whole-file modlet with the same name as a
''' conflict.
''' </summary>
Public Class TextLinesModlet
    Inherits Modlet

    Public FileName As String
    Public StartLine As Integer = 0
    Public EndLine As Integer = 0
    Public Method As TextLinesMethods = TextLinesMethods.None
    Public Text As String

    Public Sub New()
        MyBase.New()

        Type = ModletTypes.TextLines
    End Sub

    Public Overrides Function Conflicts(ByVal modlet As Modlet) As Boolean
        ' Check if modlet is of our type or not
        Select Case modlet.Type
            Case ModletTypes.TextLines
                Dim tlModlet As TextLinesModlet = CType(modlet, TextLinesModlet)

                ' Files must be the same
                If Not String.Equals( _
                    FileName, _
                    tlModlet.FileName, _
                    StringComparison.OrdinalIgnoreCase) Then Return False

                ' At least one of them must replace lines
                If Not (Me.Method = TextLinesMethods.Replace) And _
                    Not (tlModlet.Method = TextLinesMethods.Replace) Then Return False

                Dim end1, end2 As Integer
                end1 = Me.EndLine
                end2 = tlModlet.EndLine

                ' An EndLine of 0 means a single-line range, so the range ends at StartLine.
                ' Replace 5 to 8 against After 8 with EndLine 0 gives end2 = 8, and since 5 <= 8
                ' and 8 >= 8 the two conflict.
                If end1 = 0 Then end1 = Me.StartLine
                If end2 = 0 Then end2 = tlModlet.StartLine

                ' Check if the line ranges overlap
                If Me.StartLine <= end2 And _
                    end1 >= tlModlet.StartLine Then Return True

                Return False
            Case ModletTypes.Files
                Dim fModlet As FilesModlet = CType(modlet, FilesModlet)

                ' Files are the same
                If String.Equals( _
                    FileName, _
                    fModlet.FileName, _
                    StringComparison.OrdinalIgnoreCase) Then Return True

                Return False
            Case Else
                Throw New Exception("An unexpected modlet type was given")
        End Select
    End Function

    Public Overrides Function Apply(ByVal gFiles As GameFiles) As Boolean
        Dim gFile As GameFile = gFiles.GetFile(Me.FileName)

        Select Case Method
            Case TextLinesMethods.Replace
                ' StartLine counts from 1 while Lines is indexed from 0.
                gFile.Lines(StartLine - 1) = Text

                ' The rest of the range is blanked, not removed, so the line count stays the same.
                ' StartLine 3 and EndLine 5 set Lines(2) to Text and Lines(3) and Lines(4) to
                ' empty, and EndLine 0 skips the loop.
                For i As Integer = StartLine To EndLine - 1
                    If i >= gFile.Lines.Count Then Exit For

                    gFile.Lines(i) = ""
                Next
            Case TextLinesMethods.After
                Dim tmpLine As String = CType(gFile.Lines(StartLine - 1), String)
                ' The new text is joined into the same element with a newline, so one entry holds
                ' two lines and the indexes of later lines do not shift.
                gFile.Lines(StartLine - 1) = tmpLine & vbNewLine & Text
            Case TextLinesMethods.Before
                Dim tmpLine As String = CType(gFile.Lines(StartLine - 1), String)
                gFile.Lines(StartLine - 1) = Text & vbNewLine & tmpLine
            Case Else : Return False
        End Select

        Return True
    End Function

#Region "Serialize/Deserialize"
    Public Const CurrentVersion As Integer = 1

    ''' <summary>
    ''' Reads the fields in the order GetStream writes them; an unknown version returns False, which
    ''' makes ModFile.Load fail.
    ''' </summary>
    Public Overrides Function FromStream(ByVal stream As System.IO.Stream) As Boolean
        Dim reader As New System.IO.BinaryReader(stream)
        Dim version As Integer = reader.ReadInt32

        Select Case version
            Case 1
                FileName = reader.ReadString
                StartLine = reader.ReadInt32
                EndLine = reader.ReadInt32
                Method = reader.ReadInt32
                Text = reader.ReadString
            Case Else : Return False
                '//////////////////////////////////////////////
                ' Newer versions here:
        End Select

        Return True
    End Function

    Public Overrides Function GetStream() As System.IO.MemoryStream
        Dim stream As New System.IO.MemoryStream
        Dim writer As New System.IO.BinaryWriter(stream)

        ' Save the format version for compatibility
        writer.Write(CurrentVersion)

        writer.Write(FileName)
        writer.Write(StartLine)
        writer.Write(EndLine)
        writer.Write(CInt(Method))
        writer.Write(Text)

        Return stream
    End Function
#End Region
End Class
