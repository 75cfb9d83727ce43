-- Registers SQLServerIO's functions and procedures in the current database.
CREATE ASSEMBLY SQLServerIO FROM '$(AssemblyPath)' WITH PERMISSION_SET = EXTERNAL_ACCESS
GO
CREATE FUNCTION SQLIO_fnGetDrives()
RETURNS TABLE (drive nvarchar(max), volume_label nvarchar(max), drive_type int, drive_type_desc nvarchar(max), drive_format nvarchar(max), total_size bigint, free_space bigint)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnGetDrives
GO
CREATE FUNCTION SQLIO_fnGetFiles(@path nvarchar(max), @searchPattern nvarchar(max), @includeSubfolders bit)
RETURNS TABLE (path nvarchar(max), file_name nvarchar(max), extension nvarchar(max), directory_name nvarchar(max), created_time datetime, created_time_utc datetime, modified_time datetime, modified_time_utc datetime, last_accessed_time datetime, last_accessed_time_utc datetime, file_length bigint, is_read_only bit)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnGetFiles
GO
CREATE FUNCTION SQLIO_fnGetFolders(@path nvarchar(max), @searchPattern nvarchar(max), @includeSubFolders bit)
RETURNS TABLE (path nvarchar(max), created_time datetime, created_time_utc datetime, last_accessed_time datetime, last_accessed_time_utc datetime)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnGetFolders
GO
CREATE FUNCTION SQLIO_fnFileExists(@path nvarchar(max)) RETURNS bit
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnFileExists
GO
CREATE FUNCTION SQLIO_fnFolderExists(@path nvarchar(max)) RETURNS bit
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnFolderExists
GO
CREATE FUNCTION SQLIO_fnReadFile(@path nvarchar(max)) RETURNS varbinary(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnReadFile
GO
CREATE FUNCTION SQLIO_fnReadTextFile(@path nvarchar(max)) RETURNS nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.Functions].SQLIO_fnReadTextFile
GO
CREATE PROCEDURE SQLIO_DeleteFile @path nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_DeleteFile
GO
CREATE PROCEDURE SQLIO_DeleteFolder @path nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_DeleteFolder
GO
CREATE PROCEDURE SQLIO_DeleteFiles @path nvarchar(max), @searchPattern nvarchar(max), @includeSubFolders bit
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_DeleteFiles
GO
CREATE PROCEDURE SQLIO_DeleteFilesOlderThan @path nvarchar(max), @searchPattern nvarchar(max), @includeSubFolders bit, @maxAge datetime
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_DeleteFilesOlderThan
GO
CREATE PROCEDURE SQLIO_CreateFolder @path nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_CreateFolder
GO
CREATE PROCEDURE SQLIO_CreateFile @path nvarchar(max), @value varbinary(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_CreateFile
GO
CREATE PROCEDURE SQLIO_CreateTextFile @path nvarchar(max), @value nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_CreateTextFile
GO
CREATE PROCEDURE SQLIO_AppendTextFile @path nvarchar(max), @value nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_AppendTextFile
GO
CREATE PROCEDURE SQLIO_MoveFile @source nvarchar(max), @destination nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_MoveFile
GO
CREATE PROCEDURE SQLIO_CopyFile @source nvarchar(max), @destination nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_CopyFile
GO
CREATE PROCEDURE SQLIO_MoveFolder @source nvarchar(max), @destination nvarchar(max)
AS EXTERNAL NAME SQLServerIO.[SQLServerIO.StoredProcedures].SQLIO_MoveFolder
GO
