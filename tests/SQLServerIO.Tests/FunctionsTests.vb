''' <summary>
''' Checks Functions against files made in the temporary folder that TempFolderTest gives each test.
''' Rows calls a table-valued function, then its FillRow method on every item, through reflection.
''' So index 0 of each row holds the item and the columns start at index 1. Scalar functions are
''' called directly.
''' </summary>
Public Class FunctionsTests
    Inherits TempFolderTest

    ' Calls a table-valued function as SQL Server does: the function, then its FillRow method on each item.
    ' A row holds the item, then the columns.
    Private Shared Function Rows(name As String, ParamArray args As Object()) As List(Of Object())
        Dim method = GetType(Functions).GetMethod(name)
        Dim fillRow = GetType(Functions).GetMethod(method.GetCustomAttribute(Of SqlFunctionAttribute)().FillRowMethodName)
        Rows = New List(Of Object())
        For Each item In CType(method.Invoke(Nothing, args), IEnumerable)
            ' The array has one slot per FillRow parameter, and Invoke copies the ByRef column
            ' values back into it after the call.
            Dim row(fillRow.GetParameters().Length - 1) As Object
            row(0) = item
            fillRow.Invoke(Nothing, row)
            Rows.Add(row)
        Next
    End Function

    <Fact>
    Public Sub GetDrives()
        Dim root As New DriveInfo("/")
        ' For the root drive, columns 3 to 6 must hold its type as a number, the type's name, its
        ' format and its total size.
        Dim row = Rows("SQLIO_fnGetDrives").Single(Function(r) r(1) = "/")
        Assert.Equal(New Object() {CInt(root.DriveType), root.DriveType.ToString(), root.DriveFormat, root.TotalSize}, row.Skip(3).Take(4))
    End Sub

    <Fact>
    Public Sub GetFiles()
        Dim a = MakeFile("a.txt", "abc")
        MakeFile("b.log")
        MakeFile("sub/c.txt")
        ' Only a.txt matches, since b.log fails the pattern and sub/c.txt is skipped because
        ' subfolders are not searched.
        Dim row = Assert.Single(Rows("SQLIO_fnGetFiles", Folder, "*.txt", False))
        Assert.Equal(New Object() {a, "a.txt", ".txt", Folder}, row.Skip(1).Take(4))
        Assert.Equal(File.GetLastWriteTime(a), row(7))
        ' Skip(11) leaves the last two columns, the length 3L of "abc" and False, so a row holds
        ' 13 entries.
        Assert.Equal(New Object() {3L, False}, row.Skip(11))
    End Sub

    <Fact>
    Public Sub GetFolders()
        Dim child = Directory.CreateDirectory(InFolder("sub"))
        Directory.CreateDirectory(InFolder("other"))
        Dim row = Assert.Single(Rows("SQLIO_fnGetFolders", Folder, "s*", False))
        Assert.Equal(New Object() {child.FullName, child.CreationTime}, row.Skip(1).Take(2))
    End Sub

    <Fact>
    Public Sub EmptySearchPatternAndSubfolders()
        MakeFile("a.txt")
        MakeFile("noext")
        MakeFile("sub/deep/c.txt")
        ' Paths are made relative and sorted, so enumeration order does not matter. An empty
        ' pattern must match every name, even one with no extension.
        Dim names = Function(name As String, subfolders As Boolean) Rows(name, Folder, "", subfolders).Select(Function(r) Path.GetRelativePath(Folder, r(1))).Order()
        Assert.Equal({"a.txt", "noext"}, names("SQLIO_fnGetFiles", False))
        Assert.Equal({"a.txt", "noext", Path.Combine("sub", "deep", "c.txt")}, names("SQLIO_fnGetFiles", True))
        Assert.Equal({"sub"}, names("SQLIO_fnGetFolders", False))
        Assert.Equal({"sub", Path.Combine("sub", "deep")}, names("SQLIO_fnGetFolders", True))
    End Sub

    <Fact>
    Public Sub FileAndFolderExist()
        Dim a = MakeFile("a.txt")
        Assert.Equal({True, False}, {Functions.SQLIO_fnFileExists(a), Functions.SQLIO_fnFileExists(Folder)})
        Assert.Equal({True, False}, {Functions.SQLIO_fnFolderExists(Folder), Functions.SQLIO_fnFolderExists(a)})
    End Sub

    <Fact>
    Public Sub ReadFile()
        File.WriteAllBytes(InFolder("a.bin"), {0, 1, 255})
        Assert.Equal(New Byte() {0, 1, 255}, Functions.SQLIO_fnReadFile(InFolder("a.bin")))
    End Sub

    <Fact>
    Public Sub ReadTextFile()
        Assert.Equal("héllo", Functions.SQLIO_fnReadTextFile(MakeFile("a.txt", "héllo")))
    End Sub

End Class
