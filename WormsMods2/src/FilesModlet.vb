''' <summary>
''' Carries a whole file's bytes, a target file name and an add or replace method, and Apply hands
''' these to GameFiles. It reports a conflict with any modlet aimed at the same file name, ignoring
''' case. FromStream and GetStream read and write a version Int32 followed by the method, the name
''' and the bytes with a length prefix.
''' </summary>
Public Class FilesModlet
    Inherits Modlet

    Public FileName As String
    Public Method As FilesModletMethod
    Public File As New IO.MemoryStream

    Public Sub New()
        MyBase.New()

        Type = ModletTypes.Files
    End Sub

    ''' <summary>
    ''' Any TextLines or Files modlet on the same file conflicts, whatever its lines or method, and
    ''' any other modlet type throws.
    ''' </summary>
    Public Overrides Function Conflicts(ByVal modlet As Modlet) As Boolean
        ' Check if modlet is of our type
        Select Case modlet.Type
            Case ModletTypes.TextLines
                ' Get both modlets transformed
                Dim tlModlet As TextLinesModlet = CType(modlet, TextLinesModlet)

                ' Exactly the same files
                If String.Equals( _
                    FileName, _
                    tlModlet.FileName, _
                    StringComparison.OrdinalIgnoreCase) Then Return True
                Return False
            Case ModletTypes.Files
                ' Get both modlets transformed
                Dim fModlet As FilesModlet = CType(modlet, FilesModlet)

                ' Exactly the same files
                If String.Equals( _
                    FileName, _
                    fModlet.FileName, _
                    StringComparison.OrdinalIgnoreCase) Then Return True
                Return False
            Case Else
                Throw New Exception("An unexpected modlet type was given")
        End Select
    End Function

    ''' <summary>
    ''' Returns True once the GameFiles call returns, and an unknown method throws instead of
    ''' returning False.
    ''' </summary>
    Public Overrides Function Apply(ByVal gFiles As GameFiles) As Boolean
        ' Apply the file
        Select Case Method
            Case FilesModletMethod.AddFile
                gFiles.AddFile(Me.File, FileName)
            Case FilesModletMethod.ReplaceFile
                gFiles.ReplaceFile(Me.File, FileName)
            Case Else
                Throw New Exception("Unexpected method for a file modlet")
        End Select

        Return True
    End Function

#Region "Serialize/Deserialize"
    Public Const CurrentVersion As Integer = 1

    Public Overrides Function FromStream(ByVal stream As System.IO.Stream) As Boolean
        Dim reader As New System.IO.BinaryReader(stream)
        ' Clears any earlier bytes so a second load does not append to old content.
        File.SetLength(0)

        Dim version As Integer = reader.ReadInt32

        Select Case version
            Case 1
                Method = reader.ReadInt32
                FileName = reader.ReadString
                ' This byte count pairs with the CInt(File.Length) that GetStream writes just
                ' before the bytes.
                Dim size As Integer = reader.ReadInt32
                Dim bytes() As Byte = reader.ReadBytes(size)
                File.Write(bytes, 0, size)
            Case Else : Return False
                '///////////////////////////////////////////////////
                ' Newer versions here:
        End Select

        Return True
    End Function

    Public Overrides Function GetStream() As System.IO.MemoryStream
        Dim stream As New IO.MemoryStream
        Dim writer As New IO.BinaryWriter(stream)

        writer.Write(CurrentVersion)
        writer.Write(CInt(Method))
        writer.Write(FileName)
        writer.Write(CInt(File.Length))
        ' GetBuffer can be longer than the data, so only Length bytes are written.
        writer.Write(File.GetBuffer, 0, CInt(File.Length))

        Return stream
    End Function
#End Region
End Class
