' The procedures' messages go to standard output, so these tests stay in one class, which runs them one at a time.
Public Class StoredProceduresTests
    Inherits TempFolderTest

    ' The messages a procedure sends through SqlContext.Pipe.
    Private Shared Function Messages(procedure As Action) As String()
        ' The stub SqlPipe writes messages to Console.Out, so redirecting it to a StringWriter
        ' captures them. The Finally restores the real output even when the procedure throws.
        Dim output As New StringWriter
        Dim standardOutput = Console.Out
        Console.SetOut(output)
        Try
            procedure()
        Finally
            Console.SetOut(standardOutput)
        End Try
        ' Each message ends in a newline, so RemoveEmptyEntries drops the empty string after the
        ' last one, and a procedure that sends nothing gives an empty array.
        Return output.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub DeleteFileThenNotFound()
        Dim a = MakeFile("a.txt")
        Assert.Equal({"Deleted: " & a}, Messages(Sub() StoredProcedures.SQLIO_DeleteFile(a)))
        ' A second delete of the same file must report it, not throw.
        Assert.Equal({"File not found: " & a}, Messages(Sub() StoredProcedures.SQLIO_DeleteFile(a)))
    End Sub

    <Fact>
    Public Sub DeleteFolderThenNotFound()
        Dim child = Directory.CreateDirectory(InFolder("sub")).FullName
        Assert.Equal({"Deleted: " & child}, Messages(Sub() StoredProcedures.SQLIO_DeleteFolder(child)))
        ' This message has no space after the colon, and the expected text matches it exactly as
        ' it is.
        Assert.Equal({"Path not found:" & child}, Messages(Sub() StoredProcedures.SQLIO_DeleteFolder(child)))
    End Sub

    <Fact>
    Public Sub DeleteFiles()
        Dim a = MakeFile("a.txt")
        Dim b = MakeFile("b.log")
        Dim c = MakeFile("sub/c.txt")
        Assert.Equal({"Deleted: " & a}, Messages(Sub() StoredProcedures.SQLIO_DeleteFiles(Folder, "*.txt", False)))
        ' a is already gone, so the empty pattern with subfolders deletes b and c. Sorting removes
        ' any dependence on enumeration order.
        Assert.Equal({"Deleted: " & b, "Deleted: " & c}, Messages(Sub() StoredProcedures.SQLIO_DeleteFiles(Folder, "", True)).Order())
    End Sub

    <Fact>
    Public Sub DeleteFilesOlderThanDeletesOnlyFilesLastWrittenBeforeMaxAge()
        Dim old = MakeFile("sub/old")
        File.SetLastWriteTime(old, #1/1/2020#)
        Dim recent = MakeFile("recent.txt")
        ' old's last write time lies years before the cutoff, while recent keeps its current write
        ' time, so only old is deleted. The subfolder search is what finds it under sub.
        Assert.Equal({"Deleted: " & old}, Messages(Sub() StoredProcedures.SQLIO_DeleteFilesOlderThan(Folder, "", True, #1/1/2024#)))
        Assert.Equal({False, True}, {File.Exists(old), File.Exists(recent)})
    End Sub

    <Fact>
    Public Sub CreateFolder()
        StoredProcedures.SQLIO_CreateFolder(InFolder("a/b"))
        Assert.True(Directory.Exists(InFolder("a/b")))
    End Sub

    <Fact>
    Public Sub CreateFile()
        StoredProcedures.SQLIO_CreateFile(InFolder("a.bin"), {65, 0, 255})
        Assert.Equal(New Byte() {65, 0, 255}, File.ReadAllBytes(InFolder("a.bin")))
    End Sub

    <Fact>
    Public Sub CreateAndAppendTextFile()
        StoredProcedures.SQLIO_CreateTextFile(InFolder("a.txt"), "hé")
        StoredProcedures.SQLIO_AppendTextFile(InFolder("a.txt"), "llo")
        ' The é checks that the create and append calls write text that File.ReadAllText decodes
        ' back unchanged.
        Assert.Equal("héllo", File.ReadAllText(InFolder("a.txt")))
    End Sub

    <Fact>
    Public Sub CopyAndMoveFile()
        StoredProcedures.SQLIO_CopyFile(MakeFile("a.txt", "ab"), InFolder("b.txt"))
        StoredProcedures.SQLIO_MoveFile(InFolder("b.txt"), InFolder("c.txt"))
        Assert.Equal({True, False, True}, {File.Exists(InFolder("a.txt")), File.Exists(InFolder("b.txt")), File.ReadAllText(InFolder("c.txt")) = "ab"})
    End Sub

    <Fact>
    Public Sub MoveFolder()
        MakeFile("sub/a.txt", "ab")
        StoredProcedures.SQLIO_MoveFolder(InFolder("sub"), InFolder("moved"))
        Assert.False(Directory.Exists(InFolder("sub")))
        Assert.Equal("ab", File.ReadAllText(InFolder("moved/a.txt")))
    End Sub

End Class
