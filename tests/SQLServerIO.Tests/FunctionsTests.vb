Public Class FunctionsTests
    Inherits TempFolderTest

    ' Calls a table-valued function as SQL Server does: the function, then its FillRow method on each item.
    ' A row holds the item, then the columns.
    Private Shared Function Rows(name As String, ParamArray args As Object()) As List(Of Object())
        Dim method = GetType(Functions).GetMethod(name)
        Dim fillRow = GetType(Functions).GetMethod(method.GetCustomAttribute(Of SqlFunctionAttribute)().FillRowMethodName)
        Rows = New List(Of Object())
        For Each item In CType(method.Invoke(Nothing, args), IEnumerable)
            Dim row(fillRow.GetParameters().Length - 1) As Object
            row(0) = item
            fillRow.Invoke(Nothing, row)
            Rows.Add(row)
        Next
    End Function

    <Fact>
    Public Sub GetDrivesListsTheRootDrive()
        Dim root As New DriveInfo("/")
        Dim row = Rows("SQLIO_fnGetDrives").Single(Function(r) r(1) = "/")
        Assert.Equal(New Object() {CInt(root.DriveType), root.DriveType.ToString(), root.DriveFormat, root.TotalSize}, {row(3), row(4), row(5), row(6)})
    End Sub

    <Fact>
    Public Sub GetFilesReturnsMatchingFilesAsRows()
        Dim a = MakeFile("a.txt", "abc")
        MakeFile("b.log")
        MakeFile("sub/c.txt")
        Dim row = Assert.Single(Rows("SQLIO_fnGetFiles", Folder, "*.txt", False))
        Assert.Equal(New Object() {a, "a.txt", ".txt", Folder}, row.Skip(1).Take(4))
        Assert.Equal(File.GetLastWriteTime(a), row(7))
        Assert.Equal(New Object() {3L, False}, row.Skip(11))
    End Sub

    <Fact>
    Public Sub GetFoldersReturnsMatchingFoldersAsRows()
        Dim child = Directory.CreateDirectory(Path.Combine(Folder, "sub"))
        Directory.CreateDirectory(Path.Combine(Folder, "other"))
        Dim row = Assert.Single(Rows("SQLIO_fnGetFolders", Folder, "s*", False))
        Assert.Equal(New Object() {child.FullName, child.CreationTime}, row.Skip(1).Take(2))
    End Sub

    <Fact>
    Public Sub EmptySearchPatternAndSubfolders()
        MakeFile("a.txt")
        MakeFile("noext")
        MakeFile("sub/deep/c.txt")
        Dim names = Function(name As String, subfolders As Boolean) Rows(name, Folder, "", subfolders).Select(Function(r) Path.GetRelativePath(Folder, r(1))).Order()
        Assert.Equal({"a.txt", "noext"}, names("SQLIO_fnGetFiles", False))
        Assert.Equal({"a.txt", "noext", Path.Combine("sub", "deep", "c.txt")}, names("SQLIO_fnGetFiles", True))
        Assert.Equal({"sub"}, names("SQLIO_fnGetFolders", False))
        Assert.Equal({"sub", Path.Combine("sub", "deep")}, names("SQLIO_fnGetFolders", True))
    End Sub

    <Fact>
    Public Sub FileExists()
        Assert.True(Functions.SQLIO_fnFileExists(MakeFile("a.txt")))
        Assert.False(Functions.SQLIO_fnFileExists(Folder))
    End Sub

    <Fact>
    Public Sub FolderExists()
        Assert.True(Functions.SQLIO_fnFolderExists(Folder))
        Assert.False(Functions.SQLIO_fnFolderExists(MakeFile("a.txt")))
    End Sub

    <Fact>
    Public Sub ReadFile()
        Dim bytes As Byte() = {0, 1, 255}
        File.WriteAllBytes(Path.Combine(Folder, "a.bin"), bytes)
        Assert.Equal(bytes, Functions.SQLIO_fnReadFile(Path.Combine(Folder, "a.bin")))
    End Sub

    <Fact>
    Public Sub ReadTextFile()
        Assert.Equal("héllo" & vbLf, Functions.SQLIO_fnReadTextFile(MakeFile("a.txt", "héllo" & vbLf)))
    End Sub

End Class
