' Each test works in a temporary folder of its own, deleted when the test ends.
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Directory.CreateTempSubdirectory("sqlio").FullName

    Protected Function MakeFile(name As String, Optional text As String = "x") As String
        MakeFile = Path.Combine(Folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(MakeFile))
        File.WriteAllText(MakeFile, text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

End Class
