' Helpers that build mods and reset the files the program keeps beside itself (Application.StartupPath
' is this assembly's folder under xunit.console).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestMods
    Public ReadOnly Home As String = Application.StartupPath

    Function Lines(file As String, start As Integer, [end] As Integer, method As TextLinesMethods, text As String) As TextLinesModlet
        Return New TextLinesModlet With {.FileName = file, .StartLine = start, .EndLine = [end], .Method = method, .Text = text}
    End Function

    Function FileOf(file As String, method As FilesModletMethod, content As String) As FilesModlet
        Dim modlet As New FilesModlet With {.FileName = file, .Method = method}
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(content)
        modlet.File.Write(bytes, 0, bytes.Length)
        Return modlet
    End Function

    Function NewMod(id As UInteger, permanent As Boolean, ParamArray modlets() As Modlet) As ModFile
        Dim m As New ModFile With {.ID = id, .IsPermanent = permanent, .Name = "Mod " & id, .Author = "Tester", .Description = "Test mod " & id, .Category = 1, .RevisionNumber = id}
        m.Modlets.AddRange(modlets)
        Return m
    End Function

    ' A loader holding the given mods, as OpenMods would leave it.
    Function LoaderWith(ParamArray mods() As ModFile) As Loader
        Dim loader As New Loader
        loader.Mods.AddRange(mods)
        Return loader
    End Function
End Module
