Imports System.Collections
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.SqlServer.Server
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Holds shared SQL CLR functions. The table-valued ones return an IEnumerable, and SQL Server
''' passes each item in turn to the named fill-row method. That method splits the item into the
''' TableDefinition columns, in the same order as its Out parameters.
''' </summary>
Public Class Functions

    ''' <summary>
    ''' Each DriveInfo from GetDrives becomes one row through GetDrivesFillRow, whose seven Out
    ''' parameters match the seven declared columns.
    ''' </summary>
    <SqlFunction(FillRowMethodName:="GetDrivesFillRow", TableDefinition:="drive nvarchar(max),volume_label nvarchar(max),drive_type int,drive_type_desc nvarchar(max),drive_format nvarchar(max),total_size bigint,free_space bigint")> _
Public Shared Function SQLIO_fnGetDrives() As IEnumerable
        Return DriveInfo.GetDrives
    End Function

    Public Shared Sub GetDrivesFillRow( _
        ByVal drive As Object, _
        <Out()> ByRef driveName As String, _
        <Out()> ByRef volume_label As String, _
        <Out()> ByRef DriveType As Integer, _
        <Out()> ByRef DriveTypeDesc As String, _
        <Out()> ByRef DriveFormat As String, _
        <Out()> ByRef totalSize As Long, _
        <Out()> ByRef freeSpace As Long)

        ' The object is one element of the array returned by SQLIO_fnGetDrives, which is why the
        ' cast to DriveInfo holds.
        Dim d = CType(drive, DriveInfo)
        driveName = d.Name
        DriveType = d.DriveType
        ' Converts the numeric enum value to its member name, so DriveType.Fixed yields drive_type
        ' 3 and drive_type_desc "Fixed".
        DriveTypeDesc = System.Enum.GetName(GetType(System.IO.DriveType), d.DriveType)

        ' Label, format and sizes are read only from a ready drive, because DriveInfo throws
        ' IOException for these properties when the drive is not ready, such as an empty optical
        ' drive. In that case these four Out parameters are not assigned here.
        If d.IsReady = True Then
            volume_label = d.VolumeLabel
            DriveFormat = d.DriveFormat
            totalSize = d.TotalSize
            freeSpace = d.TotalFreeSpace
        End If

    End Sub

    <SqlFunction(FillRowMethodName:="GetFilesFillRow", TableDefinition:="path nvarchar(max),file_name nvarchar(max),extension nvarchar(max),directory_name nvarchar(max),created_time datetime,created_time_utc datetime,modified_time datetime,modified_time_utc datetime,last_accessed_time datetime,last_accessed_time_utc datetime,file_length bigint,is_read_only bit")> _
    Public Shared Function SQLIO_fnGetFiles(ByVal path As String, ByVal searchPattern As String, ByVal includeSubfolders As Boolean) As IEnumerable
        ' When includeSubfolders is set, the search covers the whole tree under path instead of
        ' only its top level.
        Dim mySearchOption As SearchOption = SearchOption.TopDirectoryOnly
        If includeSubfolders = True Then
            mySearchOption = SearchOption.AllDirectories
        End If

        ' An empty pattern falls back to "*.*", so every file is matched.
        If searchPattern = "" Then
            searchPattern = "*.*"
        End If
        ' GetFiles returns one full path per file, and each path is handed to GetFilesFillRow as a
        ' single row.
        Return System.IO.Directory.GetFiles(path, searchPattern, mySearchOption)
    End Function

    ''' <summary>
    ''' The Out parameters follow the twelve TableDefinition columns in order, starting with the
    ''' full path.
    ''' </summary>
    Public Shared Sub GetFilesFillRow(ByVal path As Object, <Out()> ByRef filePath As String, _
             <Out()> ByRef fileName As String, _
             <Out()> ByRef extension As String, _
             <Out()> ByRef directoryName As String, _
             <Out()> ByRef CreatedTime As Date, _
             <Out()> ByRef CreatedTimeUTC As Date, _
             <Out()> ByRef ModifiedTime As Date, _
             <Out()> ByRef ModifiedTimeUTC As Date, _
             <Out()> ByRef LastAccessedTime As Date, _
             <Out()> ByRef LastAccessedTimeUTC As Date, _
             <Out()> ByRef fileLength As Long, _
             <Out()> ByRef isReadOnly As Boolean)

        ' FileInfo reads its attributes from the path string, and each time is taken in both local
        ' and UTC form to fill the paired columns.
        Dim myFile As New System.IO.FileInfo(path.ToString)

        filePath = path.ToString
        CreatedTime = myFile.CreationTime
        CreatedTimeUTC = myFile.CreationTimeUtc
        ModifiedTime = myFile.LastWriteTime
        ModifiedTimeUTC = myFile.LastWriteTimeUtc
        LastAccessedTime = myFile.LastAccessTime
        LastAccessedTimeUTC = myFile.LastAccessTimeUtc
        directoryName = myFile.DirectoryName
        fileName = myFile.Name
        fileLength = myFile.Length
        isReadOnly = myFile.IsReadOnly
        extension = myFile.Extension

    End Sub

    ''' <summary>
    ''' Works like SQLIO_fnGetFiles but for folders: each path returned by GetDirectories fills one
    ''' five-column row through GetFoldersFillRow.
    ''' </summary>
    <SqlFunction(FillRowMethodName:="GetFoldersFillRow", TableDefinition:="path nvarchar(max),created_time datetime,created_time_utc datetime,last_accessed_time datetime,last_accessed_time_utc datetime")> _
    Public Shared Function SQLIO_fnGetFolders(ByVal path As String, ByVal searchPattern As String, ByVal includeSubFolders As Boolean) As IEnumerable
        Dim mySearchOption As SearchOption = SearchOption.TopDirectoryOnly
        If includeSubFolders = True Then
            mySearchOption = SearchOption.AllDirectories
        End If

        ' Folders default to "*" rather than "*.*", so folder names without a dot still match.
        If searchPattern = "" Then
            searchPattern = "*"
        End If
        Return System.IO.Directory.GetDirectories(path, searchPattern, mySearchOption)
    End Function

    Public Shared Sub GetFoldersFillRow(ByVal path As Object, _
              <Out()> ByRef folder As String, _
              <Out()> ByRef CreatedTime As Date, _
              <Out()> ByRef CreatedTimeUTC As Date, _
              <Out()> ByRef LastAccessTime As Date, _
              <Out()> ByRef LastAccessTimeUTC As Date)

        folder = path.ToString

        Dim myFolder As New System.IO.DirectoryInfo(folder)

        CreatedTime = myFolder.CreationTime
        CreatedTimeUTC = myFolder.CreationTimeUtc
        LastAccessTime = myFolder.LastAccessTime
        LastAccessTimeUTC = myFolder.LastAccessTimeUtc
    End Sub

    <SqlFunction()> _
    Public Shared Function SQLIO_fnFileExists(ByVal path As String) As Boolean
        Return File.Exists(path)
    End Function

    <SqlFunction()> _
    Public Shared Function SQLIO_fnFolderExists(ByVal path As String) As Boolean
        Return Directory.Exists(path)
    End Function

    ''' <summary>
    ''' MaxSize -1 maps the result to varbinary(max), so the whole file comes back as a single
    ''' value.
    ''' </summary>
    <SqlFunction()> _
    Public Shared Function SQLIO_fnReadFile(path As String) As <SqlFacet(MaxSize:=-1)> Byte()
        Return File.ReadAllBytes(path)
    End Function

    ''' <summary>
    ''' The result maps to nvarchar(max). ReadAllText detects the encoding from a byte order mark
    ''' and otherwise reads the file as UTF-8.
    ''' </summary>
    <SqlFunction()> _
    Public Shared Function SQLIO_fnReadTextFile(path As String) As <SqlFacet(MaxSize:=-1)> String
        Return File.ReadAllText(path)
    End Function

End Class
