' The procedures' messages go to standard output, so these tests stay in one class, which runs them one at a time.
Public Class StoredProceduresTests
    Inherits TempFolderTest

    ' The messages a procedure sends through SqlContext.Pipe.
    Private Shared Function Messages(procedure As Action) As String()
        Dim output As New StringWriter
        Dim standardOutput = Console.Out
        Console.SetOut(output)
        Try
            procedure()
        Finally
            Console.SetOut(standardOutput)
        End Try
        Return output.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub DeleteFile()
        Dim a = MakeFile("a.txt")
        Assert.Equal({"Deleted: " & a}, Messages(Sub() StoredProcedures.SQLIO_DeleteFile(a)))
        Assert.False(File.Exists(a))
    End Sub

    <Fact>
    Public Sub DeleteFolder()
        Dim child = Directory.CreateDirectory(Path.Combine(Folder, "sub")).FullName
        Assert.Equal({"Deleted: " & child}, Messages(Sub() StoredProcedures.SQLIO_DeleteFolder(child)))
        Assert.False(Directory.Exists(child))
    End Sub

    <Fact>
    Public Sub DeleteFileAndFolderReportWhatIsNotFound()
        Dim missing = Path.Combine(Folder, "missing")
        Assert.Equal({"File not found: " & missing}, Messages(Sub() StoredProcedures.SQLIO_DeleteFile(missing)))
        Assert.Equal({"Path not found:" & missing}, Messages(Sub() StoredProcedures.SQLIO_DeleteFolder(missing)))
    End Sub

    <Fact>
    Public Sub DeleteFiles()
        Dim a = MakeFile("a.txt")
        Dim b = MakeFile("b.log")
        Dim c = MakeFile("sub/c.txt")
        Assert.Equal({"Deleted: " & a}, Messages(Sub() StoredProcedures.SQLIO_DeleteFiles(Folder, "*.txt", False)))
        Assert.Equal({False, True, True}, {File.Exists(a), File.Exists(b), File.Exists(c)})
        Assert.Equal({"Deleted: " & b, "Deleted: " & c}, Messages(Sub() StoredProcedures.SQLIO_DeleteFiles(Folder, "", True)).Order())
    End Sub

    <Fact>
    Public Sub DeleteFilesOlderThanDeletesOnlyFilesLastWrittenBeforeMaxAge()
        Dim old = MakeFile("old.txt")
        File.SetLastWriteTime(old, #1/1/2020#)
        Dim recent = MakeFile("sub/recent")
        Assert.Equal({"Deleted: " & old}, Messages(Sub() StoredProcedures.SQLIO_DeleteFilesOlderThan(Folder, "", True, #1/1/2024#)))
        Assert.Equal({False, True}, {File.Exists(old), File.Exists(recent)})
    End Sub

    <Fact>
    Public Sub CreateFolder()
        StoredProcedures.SQLIO_CreateFolder(Path.Combine(Folder, "a", "b"))
        Assert.True(Directory.Exists(Path.Combine(Folder, "a", "b")))
    End Sub

    <Fact>
    Public Sub CreateFile()
        StoredProcedures.SQLIO_CreateFile(Path.Combine(Folder, "a.bin"), {65, 0, 255})
        Assert.Equal(New Byte() {65, 0, 255}, File.ReadAllBytes(Path.Combine(Folder, "a.bin")))
    End Sub

    <Fact>
    Public Sub CreateTextFile()
        StoredProcedures.SQLIO_CreateTextFile(Path.Combine(Folder, "a.txt"), "héllo")
        Assert.Equal("héllo", File.ReadAllText(Path.Combine(Folder, "a.txt")))
    End Sub

    <Fact>
    Public Sub AppendTextFile()
        Dim a = MakeFile("a.txt", "ab")
        StoredProcedures.SQLIO_AppendTextFile(a, "cd")
        Assert.Equal("abcd", File.ReadAllText(a))
    End Sub

    <Fact>
    Public Sub MoveFile()
        Dim a = MakeFile("a.txt", "ab")
        StoredProcedures.SQLIO_MoveFile(a, Path.Combine(Folder, "b.txt"))
        Assert.False(File.Exists(a))
        Assert.Equal("ab", File.ReadAllText(Path.Combine(Folder, "b.txt")))
    End Sub

    <Fact>
    Public Sub CopyFile()
        Dim a = MakeFile("a.txt", "ab")
        StoredProcedures.SQLIO_CopyFile(a, Path.Combine(Folder, "b.txt"))
        Assert.Equal({"ab", "ab"}, {File.ReadAllText(a), File.ReadAllText(Path.Combine(Folder, "b.txt"))})
    End Sub

    <Fact>
    Public Sub MoveFolder()
        MakeFile("sub/a.txt", "ab")
        StoredProcedures.SQLIO_MoveFolder(Path.Combine(Folder, "sub"), Path.Combine(Folder, "moved"))
        Assert.False(Directory.Exists(Path.Combine(Folder, "sub")))
        Assert.Equal("ab", File.ReadAllText(Path.Combine(Folder, "moved", "a.txt")))
    End Sub

End Class
