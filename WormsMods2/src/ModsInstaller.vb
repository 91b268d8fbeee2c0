''' <summary>
''' Three enumerations, each keeping zero as None, followed by sequentially numbered options.
''' </summary>
Public Enum TextLinesMethods
    None = 0
    Replace
    Before
    After
End Enum
Public Enum FilesModletMethod
    None = 0
    AddFile
    ReplaceFile
End Enum
Public Enum ModletTypes
    None = 0
    TextLines
    Files
End Enum
