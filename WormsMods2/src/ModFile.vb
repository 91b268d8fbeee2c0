Imports System.Xml

Public Class ModFile
    ''' <summary>
    ''' Holds Modlet objects in file order: Load clears and refills the list, Save writes it in this
    ''' order and Apply runs it in this order.
    ''' </summary>
    Public Modlets As New ArrayList
    Public Name As String
    Public Category As Integer = 0
    Public Author As String
    Public Description As String
    Public IsPermanent As Boolean = False
    ''' <summary>
    ''' Identifies the mod. GetConflictiveMods skips mods with the same ID, and Translate matches
    ''' translation entries against its decimal text.
    ''' </summary>
    Public ID As UInt32 = 0UI

    ''' <summary>
    ''' Raw image bytes that Load reads and Save writes with an Int32 length prefix; an empty stream
    ''' means there is no preview.
    ''' </summary>
    Public ImageStream As New System.IO.MemoryStream

    Public RevisionNumber As Long = 0

    Public ReadOnly Property PreviewImage() As Object
        Get
            If ImageStream.Length = 0 Then Return Nothing
            ' Load and Write leave the position at the end, so it is rewound first or the image
            ' decode would start past the data.
            ImageStream.Position = 0
            Return System.Drawing.Image.FromStream(ImageStream)
        End Get
    End Property

    Public Shared Categories As System.Xml.XmlDocument

    Public Shared Function GetCategoryName(ByVal category As Integer) As String
        ' The document is loaded on the first lookup from categories.xml next to the executable;
        ' if the file is absent Categories stays Nothing and every later call checks for the file
        ' again.
        If Categories Is Nothing And My.Computer.FileSystem.FileExists( _
            Application.StartupPath & "\categories.xml") Then

            Categories = New System.Xml.XmlDocument
            Categories.Load(Application.StartupPath & "\categories.xml")
        End If

        If Categories Is Nothing Then Return ""
        If Categories.DocumentElement Is Nothing Then Return ""

        Dim CurLang As String
        Dim categoriesElement As XmlElement = Categories.DocumentElement.Item("Categories")

        If categoriesElement Is Nothing Then Return ""

        Dim defName As String = ""

        ' A child that matches the current UI language wins at once, while a matching child with
        ' an empty lang is kept as the fallback, a later one overwriting an earlier one. With
        ' entries id 3 lang empty and id 3 lang de, a German UI gets the de text, any other UI
        ' gets the empty-lang text, and an unknown id gets an empty string.
        For Each element As System.Xml.XmlNode In categoriesElement.ChildNodes
            Dim id As Integer = CType(element.Attributes("id").Value, Integer)
            CurLang = element.Attributes("lang").Value

            If id <> category Then Continue For

            If String.IsNullOrEmpty(CurLang) Then
                defName = element.InnerText
            ElseIf CurLang = My.Application.UICulture.TwoLetterISOLanguageName Then
                Return element.InnerText
            End If
        Next

        Return defName
    End Function

    Public Function GetCategoryName() As String
        Return GetCategoryName(Me.Category)
    End Function

#Region "Serialize/Deserialize"
    Public Const CurrentVersion As Integer = 2

    ''' <summary>
    ''' Reads a version Int32, then the header fields, the image and the modlets in the order Save
    ''' writes them. It returns False for an unknown version, an unknown modlet type or a modlet
    ''' that fails to deserialize, and fields read before that point stay overwritten.
    ''' </summary>
    Public Function Load(ByVal FileName As String) As Boolean
        Dim FileStream As New IO.FileStream(FileName, IO.FileMode.Open)
        Dim FileReader As New IO.BinaryReader(FileStream)

        Dim version As Integer
        ' An empty file leaves version at 0, which falls to Case Else and returns False.
        Try
            version = FileReader.ReadInt32
        Catch ex As IO.EndOfStreamException
        End Try

        Select Case version
            ' Version 1 keeps everything after the version uncompressed in the file itself.
            Case 1
                ' Get a reader that doesn't compress the file
                With FileReader
                    Modlets.Clear()
                    RevisionNumber = .ReadInt64
                    ID = .ReadUInt32
                    IsPermanent = .ReadBoolean
                    Name = .ReadString
                    Author = .ReadString
                    Description = .ReadString
                    Category = .ReadInt32

                    ImageStream.SetLength(0)
                    Dim imgSize As Integer = .ReadInt32
                    ImageStream.Write(.ReadBytes(imgSize), 0, imgSize)

                    ' Each modlet is stored as a type Int32, a byte count Int32 and the modlet's
                    ' own data. FromStream reads from the current position, so it must consume
                    ' exactly the bytes its GetStream wrote or the next header is misread.
                    Dim modletsCount As Integer = .ReadInt32
                    For i As Integer = 0 To modletsCount - 1
                        Dim type As ModletTypes = .ReadInt32
                        Dim bytecount As Integer = .ReadInt32

                        Dim modlet As Modlet = Modlet.NewModlet(type)

                        ' If for some reason the modlet type doesn't exist
                        ' Anymore return false
                        If modlet Is Nothing Then
                            FileReader.Close()
                            Return False
                        End If

                        ' Call for the modlet to deserialize its data
                        If Not modlet.FromStream(.BaseStream) Then
                            FileReader.Close()
                            Return False
                        End If

                        ' I could adjust the iterator to allow for possible
                        ' corruption in this section but I won't ^_^'
                        Modlets.Add(modlet)
                    Next
                End With
            ' Version 2, the one Save writes, keeps the version Int32 uncompressed and gzips
            ' everything after it. The remainder is copied to memory, decompressed in full into
            ' outStream and then parsed with the same layout as version 1.
            Case 2
                ' Here we use a gzip decompress
                Dim bytesLeft As Long = FileStream.Length - FileStream.Position
                Dim tmpBuffer(bytesLeft) As Byte
                FileStream.Read(tmpBuffer, 0, bytesLeft)

                Dim outStream As New System.IO.MemoryStream
                Dim tmpStream As New System.IO.MemoryStream
                tmpStream.Write(tmpBuffer, 0, bytesLeft)
                tmpStream.Position = 0

                ' Decompress and store data into outStream
                Dim gzip As New IO.Compression.GZipStream(tmpStream, IO.Compression.CompressionMode.Decompress)

                Dim decompBuffer(100) As Byte
                ' Read returns 0 only at the end of the decompressed data, so the loop copies
                ' chunks of up to 100 bytes until then.
                Dim count As Integer = gzip.Read(decompBuffer, 0, 100)

                Do While count <> 0
                    outStream.Write(decompBuffer, 0, count)
                    count = gzip.Read(decompBuffer, 0, 100)
                Loop

                ' Get a reader from the uncompressed file
                Dim reader As New System.IO.BinaryReader(outStream)
                ' Writing left outStream positioned at its end, so it must be rewound before the
                ' reader parses it.
                outStream.Position = 0

                With reader
                    Modlets.Clear()
                    RevisionNumber = .ReadInt64
                    ID = .ReadUInt32
                    IsPermanent = .ReadBoolean
                    Name = .ReadString
                    Author = .ReadString
                    Description = .ReadString
                    Category = .ReadInt32

                    ImageStream.SetLength(0)
                    Dim imgSize As Integer = .ReadInt32
                    ImageStream.Write(.ReadBytes(imgSize), 0, imgSize)

                    Dim modletsCount As Integer = .ReadInt32
                    For i As Integer = 0 To modletsCount - 1
                        Dim type As ModletTypes = .ReadInt32
                        Dim bytecount As Integer = .ReadInt32

                        Dim modlet As Modlet = Modlet.NewModlet(type)

                        ' If for some reason the modlet type doesn't exist
                        ' Anymore return false
                        If modlet Is Nothing Then
                            reader.Close()
                            FileReader.Close()
                            Return False
                        End If

                        ' Call for the modlet to deserialize its data
                        If Not modlet.FromStream(.BaseStream) Then
                            reader.Close()
                            FileReader.Close()
                            Return False
                        End If

                        ' I could adjust the iterator to allow for possible
                        ' corruption in this section but I won't ^_^'
                        Modlets.Add(modlet)
                    Next
                End With
            Case Else
                FileReader.Close()
                Return False
                '/////////////////////////////////////////////////////////////
                'newer file versions here:
        End Select

        FileReader.Close()

        Return True
    End Function

    ''' <summary>
    ''' Writes CurrentVersion as a plain Int32, serializes all fields and modlets into RawStream,
    ''' then gzips that block into the file, which matches the version 2 branch of Load. Returns
    ''' False if any modlet gives no stream.
    ''' </summary>
    Public Function Save(ByVal FileName As String) As Boolean
        ' Create the output stream (duh~)
        Dim FileStream As New IO.FileStream(FileName, IO.FileMode.Create)
        Dim FileWriter As New IO.BinaryWriter(FileStream)

        ' Write the version
        FileWriter.Write(CurrentVersion)

        ' Create the uncompressed stream for everything after the version
        Dim RawStream As New System.IO.MemoryStream
        Dim Writer As New System.IO.BinaryWriter(RawStream)

        With Writer
            .Write(RevisionNumber)
            .Write(ID)
            .Write(IsPermanent)
            .Write(Name)
            .Write(Author)
            .Write(Description)
            .Write(Category)

            .Write(CInt(ImageStream.Length))
            ' Only Length bytes of the buffer are real data, and the Int32 written just before
            ' lets Load read back exactly that many.
            .Write(ImageStream.GetBuffer, 0, CInt(ImageStream.Length))

            .Write(Modlets.Count)

            ' Save data for every modlet to the data array
            For Each Modlet As Modlet In Modlets
                Dim ModletStream As IO.MemoryStream = Modlet.GetStream

                If ModletStream Is Nothing Then
                    Writer.Close()
                    FileWriter.Close()
                    Return False
                End If

                ' Save the headers
                .Write(CInt(Modlet.Type))
                .Write(CInt(ModletStream.Length))
                ' The type tag lets Load pick the subclass through Modlet.NewModlet before the
                ' modlet reads its own data.
                .Write(ModletStream.GetBuffer, 0, CInt(ModletStream.Length))
            Next
        End With

        ' Compress the data
        Dim CompressedStream As New IO.MemoryStream
        ' The third argument True keeps CompressedStream open after the gzip stream is closed, so
        ' its buffer can still be read.
        Dim WriterStream As New IO.Compression.GZipStream(CompressedStream, IO.Compression.CompressionMode.Compress, True)
        WriterStream.Write(RawStream.GetBuffer, 0, CInt(RawStream.Length))

        ' Closing flushes the final compressed block, so CompressedStream holds incomplete data
        ' until this line runs.
        WriterStream.Close()

        FileStream.Write(CompressedStream.GetBuffer, 0, CInt(CompressedStream.Length))
        FileStream.Close()

        Return True
    End Function
#End Region

#Region "Other routines"
    ''' <summary>
    ''' Two mods conflict if any modlet of this mod conflicts with any modlet of the other, checked
    ''' pair by pair; an empty modlet list on either side gives False.
    ''' </summary>
    Public Function Conflicts(ByVal m As ModFile) As Boolean
        ' Due to limitations in the modlets this could receive some
        ' improvements
        For Each modlet As Modlet In Me.Modlets
            For Each modlet2 As Modlet In m.Modlets
                If modlet.Conflicts(modlet2) Then Return True
            Next
        Next

        Return False
    End Function

    Public Function GetConflictiveMods(ByVal loader As Loader) As ArrayList
        Dim ConflictiveMods As New ArrayList

        For Each m As ModFile In loader.Mods
            ' Skips entries with this mod's own ID, so a mod never lists itself, and collects IDs
            ' rather than ModFile objects.
            If m.ID <> Me.ID AndAlso Conflicts(m) Then ConflictiveMods.Add(m.ID)
        Next
        Return ConflictiveMods
    End Function

    ''' <summary>
    ''' Runs the modlets in list order and stops at the first one that returns False, and changes
    ''' that earlier modlets already made to gFiles stay in place.
    ''' </summary>
    Public Function Apply(ByVal gFiles As GameFiles) As Boolean
        For Each modlet As Modlet In Me.Modlets
            If Not modlet.Apply(gFiles) Then Return False
        Next
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Replaces Name, Author and Description with the entry for this mod's ID under the first
    ''' TranslationTable child whose lang equals language. All three stay unchanged when the
    ''' document, table, language or entry is missing.
    ''' </summary>
    Public Sub Translate(ByVal trans As XmlDocument, ByVal language As String)
        If trans Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(language) Then Exit Sub
        If trans.DocumentElement Is Nothing Then Exit Sub

        Dim translationEl As XmlElement = trans.DocumentElement.Item("TranslationTable")
        If translationEl Is Nothing Then Exit Sub
        Dim nodetoUse As XmlElement = Nothing

        For Each element As XmlNode In translationEl.ChildNodes
            Dim lang As String = element.Attributes("lang").Value

            If lang = language Then
                nodetoUse = element
                Exit For
            End If
        Next

        If nodetoUse Is Nothing Then Exit Sub

        For Each element As XmlNode In nodetoUse.ChildNodes
            If element.Attributes("id").Value = ID.ToString Then
                Name = element("Name").InnerText
                Author = element("Author").InnerText
                Description = element("Description").InnerText
                Exit For
            End If
        Next
    End Sub
End Class
