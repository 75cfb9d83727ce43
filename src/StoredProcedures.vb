Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.SqlServer.Server
Imports System.IO

''' <summary>
''' Shared SQL CLR stored procedures that change files and folders. The delete procedures report
''' each outcome to the caller as a message through SqlContext.Pipe.
''' </summary>
Public Class StoredProcedures


#Region "Delete functions"

    <SqlProcedure()> _
    Public Shared Sub SQLIO_DeleteFile(path As String)

        ' File.Delete does not raise for a missing file, so this check is what lets the caller
        ' receive a "File not found" message.
        If File.Exists(path) Then
            File.Delete(path)
            SqlContext.Pipe.Send("Deleted: " & path)
        Else
            SqlContext.Pipe.Send("File not found: " & path)
        End If

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_DeleteFolder(path As String)
        If Directory.Exists(path) Then
            ' Without a recursive flag, Directory.Delete removes only an empty folder and raises
            ' IOException for one that still has contents.
            Directory.Delete(path)
            SqlContext.Pipe.Send("Deleted: " & path)
        Else
            SqlContext.Pipe.Send("Path not found:" & path)
        End If
    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_DeleteFiles(path As String, searchPattern As String, includeSubFolders As Boolean)
        Dim mySearchOption As SearchOption = SearchOption.TopDirectoryOnly
        If includeSubFolders = True Then
            mySearchOption = SearchOption.AllDirectories
        End If

        ' As in SQLIO_fnGetFiles, an empty pattern matches all files.
        If searchPattern = "" Then
            searchPattern = "*.*"
        End If

        ' Each matched file is deleted and reported in turn, so a failure partway leaves the
        ' earlier files already removed.
        For Each f As String In Directory.GetFiles(path, searchPattern, mySearchOption)
            File.Delete(f)
            SqlContext.Pipe.Send("Deleted: " & f)
        Next

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_DeleteFilesOlderThan(path As String, searchPattern As String, includeSubFolders As Boolean, maxAge As Date)
        Dim mySearchOption As SearchOption = SearchOption.TopDirectoryOnly
        If includeSubFolders = True Then
            mySearchOption = SearchOption.AllDirectories
        End If

        If searchPattern = "" Then
            searchPattern = "*.*"
        End If

        For Each f As String In Directory.GetFiles(path, searchPattern, mySearchOption)
            ' Compares local LastWriteTime with a strict less-than, so a file written exactly at
            ' maxAge is kept.
            If New FileInfo(f).LastWriteTime < maxAge Then
                File.Delete(f)
                SqlContext.Pipe.Send("Deleted: " & f)
            End If
        Next

    End Sub

#End Region

#Region "Create functions"

    <SqlProcedure()> _
   Public Shared Sub SQLIO_CreateFolder(path As String)

        ' CreateDirectory also builds any missing parent folders, and does nothing if the folder
        ' already exists.
        Directory.CreateDirectory(path)

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_CreateFile(path As String, <SqlFacet(MaxSize:=-1)> value As Byte())

        ' WriteAllBytes creates the file or replaces the contents of an existing one.
        File.WriteAllBytes(path, value)

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_CreateTextFile(path As String, <SqlFacet(MaxSize:=-1)> value As String)

        File.WriteAllText(path, value)

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_AppendTextFile(path As String, <SqlFacet(MaxSize:=-1)> value As String)

        ' AppendAllText creates the file if it is absent; otherwise it adds value at the end.
        File.AppendAllText(path, value)

    End Sub

#End Region

#Region "Move/Copy"

    <SqlProcedure()> _
   Public Shared Sub SQLIO_MoveFile(source As String, destination As String)

        ' File.Move raises IOException if destination already exists.
        File.Move(source, destination)

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_CopyFile(source As String, destination As String)

        ' Without the overwrite flag, File.Copy raises IOException when destination already
        ' exists.
        File.Copy(source, destination)

    End Sub

    <SqlProcedure()> _
    Public Shared Sub SQLIO_MoveFolder(source As String, destination As String)
        System.IO.Directory.Move(source, destination)
    End Sub


#End Region

End Class
