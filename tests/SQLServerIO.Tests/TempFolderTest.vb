''' <summary>
''' Gives each test instance its own new temporary folder, with helpers that build paths and files
''' inside it. The folder and everything in it are deleted when xUnit disposes the instance.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Directory.CreateTempSubdirectory("sqlio").FullName

    Protected Function InFolder(name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    Protected Function MakeFile(name As String, Optional text As String = "x") As String
        MakeFile = InFolder(name)
        Directory.CreateDirectory(Path.GetDirectoryName(MakeFile))
        File.WriteAllText(MakeFile, text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

End Class
