' Runs maintenance jobs for a source and a target database: BACPAC and BAK backups written to a
' folder and gzip-compressed, pruning of old backup files, changing the Azure service objective,
' and creating or dropping Azure copies through the server's master database. Either constructor
' fills the shared fields, from credentials or from a schedule-job row, and the public operations
' read those fields instead of taking database parameters. Each operation returns Nothing on
' success, or a JobHelperResult carrying the message of the first step that fails, and reports
' progress through the AddInfo callback it is given. BACPACBackup exports from a database named
' {target}_SNAPSHOT, which is the name CopyAzureDatabase produces in snapshot mode.
Imports MIRELIA.Common.DAL
Imports System.IO
Imports System.IO.Compression

Namespace Global.MIRELIA.Common.Helpers
Public Class JobHelper
	''' <summary>
	''' The credential fields supply servers and logins for copies, drops and DAC exports, while
	''' _toDatabaseName, not the credentials, names the backup files and the exported snapshot.
	''' </summary>
	Protected _fromDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials
	Protected _toDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials
	''' <summary>
	''' Runs commands against the target, and its server and login are reused to open the master
	''' connection.
	''' </summary>
	Protected _toAppDbService As MIRELIA.Common.DAL.AppDBService
	Protected _backupFileFolder As String
	Protected _toDatabaseName As String
	Protected _fromDatabaseName As String
	Protected _fromServerShortName As String

	''' <summary>
	''' backupFileFolder may be omitted, and both backup methods then return an error before
	''' touching anything. A Nothing credential leaves its matching name fields Nothing.
	''' </summary>
	Public Sub New(ByVal fromDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials, ByVal toDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials, ByVal toAppDbService As MIRELIA.Common.DAL.AppDBService, Optional ByVal backupFileFolder As String = Nothing)
		_fromDatabase = fromDatabase
		_toDatabase = toDatabase
		_toAppDbService = toAppDbService
		_backupFileFolder = backupFileFolder
		If toDatabase IsNot Nothing Then _toDatabaseName = toDatabase.Database
		If fromDatabase IsNot Nothing Then
			_fromDatabaseName = fromDatabase.Database
			_fromServerShortName = fromDatabase.ServerShortName
		End If
	End Sub
	''' <summary>
	''' Field(Of String) turns DBNull into Nothing, so an empty folder column gives the same "not
	''' been set" error as omitting the folder in the other constructor.
	''' </summary>
	Public Sub New(ByVal dbScheduleJobRow As DataRow, ByVal fromDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials, ByVal toDatabase As MIRELIA.Common.DAL.Framework.AppDBCredentials, ByVal toAppDbService As MIRELIA.Common.DAL.AppDBService)
		_fromDatabase = fromDatabase
		_toDatabase = toDatabase
		_toAppDbService = toAppDbService
		_backupFileFolder = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.BACKUPFILEFOLDER)
		_toDatabaseName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.TODATABASENAME)
		_fromDatabaseName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMDATABASENAME)
		_fromServerShortName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMSERVERSHORTNAME)
	End Sub

#Region "Database Backup Functions"

	''' <summary>
	''' Exports {name}_SNAPSHOT to an undated {name}.bacpac, copies that to a dated name, gzips the
	''' dated copy and deletes it. The folder therefore ends up with the undated .bacpac plus
	''' {name}_{date}.bacpac.gz. The date comes from the LocalDateTime row rather than Date.Now.
	''' </summary>
	Public Function BACPACBackup(ByVal AddInfo As Action(Of String)) As MIRELIA.Common.Structures.JobHelperResult
		If _backupFileFolder Is Nothing Then Return New Structures.JobHelperResult("Backup File Folder has not been set")
		Dim nowResult = APSV.DataLayer.LocalDateTime.Get
		If Not nowResult.Success Then Return New Structures.JobHelperResult(nowResult.ExtendedErrorMessage)
		If Not nowResult.IsSingleRow Then Return New Structures.JobHelperResult(nowResult.SingleRowDataErrorMessage)
		' yyyy_MM_dd_HHmm gives minute precision, so a time of 14:07 ends the name in _1407.
		Dim dateString = nowResult.Data.Rows(0).Field(Of Date)(MIRELIA.Common.DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).ToString("yyyy_MM_dd_HHmm")
		Dim bacpacFileName = IO.Path.Combine(_backupFileFolder, String.Format("{0}.bacpac", _toDatabaseName))
		Dim azureDbSnapshotName = $"{_toDatabaseName}_SNAPSHOT"
		Dim bacpacFileNameWithDate = IO.Path.Combine(_backupFileFolder, $"{_toDatabaseName}_{dateString}.bacpac")
		Dim result = CreateDirectory(_backupFileFolder)
		If result.IsCriticalError Then Return New Structures.JobHelperResult(result.CriticalErrorMessage)
		AddInfo($"Initialising DAC Services... @{APSV.LocalDateTime}")
		Try
			' Only DacServicesException is caught. Any other exception from building the services
			' or running the export propagates to the caller.
			Dim dacServices = GetDacServices()
			AddInfo($"Backing up {azureDbSnapshotName} to file: {bacpacFileName} ... @{APSV.LocalDateTime}")
			dacServices.ExportBacpac(bacpacFileName, $"{azureDbSnapshotName}")
		Catch ex As Microsoft.SqlServer.Dac.DacServicesException
			Return New Structures.JobHelperResult($"{"An error occurred while"} performing the BACPAC Export: @{APSV.LocalDateTime}{vbCrLf}{vbCrLf}{ex.Message & If(ex.InnerException Is Nothing, "", vbCrLf & vbCrLf & ex.InnerException.Message)}")
		End Try
		' File.Copy does not overwrite. The dated copy is normally deleted after compression, so
		' this step fails only if an earlier run left that file behind.
		result = CopyFile(bacpacFileName, bacpacFileNameWithDate)
		If result.IsCriticalError Then Return New Structures.JobHelperResult(result.CriticalErrorMessage)
		AddInfo($"Creating compressed file: {bacpacFileNameWithDate} ... @{APSV.LocalDateTime}")
		' Reaching the Else means the copy reported success but no dated file is present. The
		' message then names the undated file.
		If File.Exists(bacpacFileNameWithDate) Then
			Dim compressionResult = CompressFile(New FileInfo(bacpacFileNameWithDate))
			If compressionResult.IsCriticalError Then Return New Structures.JobHelperResult(compressionResult.CriticalErrorMessage)
			Dim deleteResult = DeleteFile(bacpacFileNameWithDate)
			If deleteResult.IsCriticalError Then Return New Structures.JobHelperResult(deleteResult.CriticalErrorMessage)
		Else
			Return New Structures.JobHelperResult($"{"An error occurred while"} performing the BACPAC Export: File '{bacpacFileName}' does not exist")
		End If
		Return Nothing
	End Function

	''' <summary>
	''' A server-side procedure writes the .bak to the dated path. Outside deployment, the folder is
	''' created first and the .bak is then gzipped and deleted, leaving {name}_{date}.bak.gz. With
	''' isDeployment, the folder is not created and the .bak stays uncompressed.
	''' </summary>
	Public Function BAKBackup(ByVal AddInfo As Action(Of String, Boolean), Optional ByVal isDeployment As Boolean = False) As MIRELIA.Common.Structures.JobHelperResult
		If _backupFileFolder Is Nothing Then Return New Structures.JobHelperResult($"{"An error occurred while"} performing backup: Backup File Folder has not been set")
		Dim resultFromProc As MIRELIA.Common.DAL.Framework.ProcResult
		Dim cacheItem = APSV.DataLayer.LocalDateTime.Get
		If Not cacheItem.Success Then Return New Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)
		If Not cacheItem.IsSingleRow Then Return New Structures.JobHelperResult(cacheItem.SingleRowDataErrorMessage)
		Dim backupFileFolder = _backupFileFolder
		Dim dateString = cacheItem.Data.Rows(0).Field(Of Date)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).ToString("yyyy_MM_dd_HHmm")
		Dim fileName = IO.Path.Combine(backupFileFolder, $"{_toDatabaseName}_{dateString}.bak")
		AddInfo($"Setting Backup location: {fileName} @{APSV.LocalDateTime}", False)
		If Not isDeployment Then
			Dim result = CreateDirectory(backupFileFolder)
			If result.IsCriticalError Then Return result
		End If
		AddInfo($"Executing usp_Admin_ProcessDatabaseBackup ... @{APSV.LocalDateTime}", False)
		' Single quotes are doubled so the path stays a single T-SQL literal, e.g. O'Brien becomes
		' O''Brien.
		resultFromProc = _toAppDbService.ExecuteSqlCommand($"dbo.usp_Admin_ProcessDatabaseBackup @DatabaseBackupFileName='{fileName.Replace("'", "''")}'", 60 * 60)
		If Not resultFromProc.Success Then Return New Structures.JobHelperResult(resultFromProc.ExtendedErrorMessage)
		If Not isDeployment Then
			AddInfo($"Creating compressed file ... @{APSV.LocalDateTime}", False)
			Dim compressionResult = CompressFile(New FileInfo(fileName))
			' A compression failure keeps the .bak and is returned. A delete failure is only
			' reported through AddInfo and the method still returns Nothing.
			If compressionResult.IsCriticalError Then Return compressionResult
			Dim deleteResult = DeleteFile(fileName)
			If deleteResult.IsCriticalError Then AddInfo(deleteResult.CriticalErrorMessage, False)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Deletes .bacpac, .bak, .zip and .gz files, matched in any letter case, from the folder
	''' itself but not its subfolders. A file goes only when its creation and last-write times are
	''' both at least backupRetentionDays whole days before Date.Now. A missing folder counts as
	''' success. Any exception stops the scan, and files deleted before it stay deleted.
	''' </summary>
	Public Shared Function ManageBackups(ByVal AddInfo As Action(Of String, Boolean), ByVal backupFileFolder As String, ByVal backupRetentionDays As Integer) As MIRELIA.Common.Structures.JobHelperResult
		Try
			If Not IO.Directory.Exists(backupFileFolder) Then Return Nothing
			For Each FileWithPath In Directory.GetFiles(backupFileFolder)
				If Path.GetExtension(FileWithPath).ToUpper = ".BACPAC" _
								Or Path.GetExtension(FileWithPath).ToUpper = ".BAK" _
								Or Path.GetExtension(FileWithPath).ToUpper = ".ZIP" _
								Or Path.GetExtension(FileWithPath).ToUpper = ".GZ" Then
					Dim backupFile As New FileInfo(FileWithPath)
					' TimeSpan.Days truncates. With 7 retention days, a file 6 days 23 hours old
					' gives 6 and is kept, and a retention of 0 deletes every matching file.
					If (Date.Now - backupFile.CreationTime).Days >= backupRetentionDays AndAlso
							 (Date.Now - backupFile.LastWriteTime).Days >= backupRetentionDays Then
						' Resetting the attributes to Normal clears ReadOnly, which would
						' otherwise make File.Delete throw.
						File.SetAttributes(FileWithPath, FileAttributes.Normal)
						AddInfo("Deleting Backup File " & Path.GetFileName(FileWithPath) & " ...", False)
						File.Delete(FileWithPath)
					End If
				End If
			Next
		Catch ex As Exception
			Return New Structures.JobHelperResult($"{"An error occurred while"} managing backups:{vbCrLf}{vbCrLf}{ex.Message}")
		End Try
		Return Nothing
	End Function

#End Region

	''' <summary>
	''' Moves the connected database to the elevated or default service objective named in the
	''' config row, then polls until sys.database_service_objectives reports that level. If the
	''' current level already matches, it returns at once without issuing ALTER.
	''' </summary>
	Public Function SetAzureLevel(ByVal isElevate As Boolean, ByVal AddInfo As Action(Of String, Boolean)) As MIRELIA.Common.Structures.JobHelperResult
		Dim isComplete As Boolean
		' The name comes from the open connection, not from _toDatabase, so the database altered
		' is the one this service is connected to.
		Dim fromDb = _toAppDbService.DBConnection.AppDbCredentials.Database
		Dim configCacheItem = _toAppDbService.Config.Get
		If Not configCacheItem.Success Then Return New Structures.JobHelperResult(configCacheItem.ExtendedErrorMessage)
		If Not configCacheItem.IsSingleRow Then Return New Structures.JobHelperResult(configCacheItem.SingleRowDataErrorMessage)
		Dim defaultLevel = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.DEFAULTAZURELEVELNAME)
		If defaultLevel Is Nothing Then Return New Structures.JobHelperResult("Default Azure Level has not been specified")
		Dim elevatedLevel = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ELEVATEDAZURELEVELNAME)
		If elevatedLevel Is Nothing Then Return New Structures.JobHelperResult("Elevated Azure Level has not been specified")
		Dim currentLevelResult = GetCurrentAzureLevel()
		If currentLevelResult.IsCriticalError Then Return currentLevelResult
		Dim currentLevel = currentLevelResult.Information
		Dim requiredLevel = If(isElevate, elevatedLevel, defaultLevel)
		If currentLevel = requiredLevel Then
			AddInfo($"{fromDb} is already set to Azure Level {requiredLevel}", True)
			Return Nothing 'already set to this level
		End If
		AddInfo($"Setting Azure Level for {fromDb} to {requiredLevel} ...", False)
		' A ] is doubled inside the bracketed identifier and a ' inside the literal, so names
		' containing them stay intact.
		Dim result = _toAppDbService.ExecuteSqlCommand($"ALTER DATABASE [{fromDb.Replace("]", "]]")}] MODIFY(SERVICE_OBJECTIVE='{requiredLevel.Replace("'", "''")}')")
		If Not result.Success Then Return New Structures.JobHelperResult($"{"An error occurred while"} setting Azure Level: {result.ExtendedErrorMessage}")
		' Checks run at 0, 30, ..., 270 seconds. After the tenth sleep, totalWaitTime reaches 300
		' and the method returns the "within 5 minutes" message (300 / 60#). The queued ALTER is
		' not withdrawn at that point.
		Dim waitTime = 30 'seconds
		Dim maxTime = 5 * 60 'seconds
		Dim totalWaitTime = 0 'seconds
		Do While Not isComplete
			If totalWaitTime >= maxTime Then Return New Structures.JobHelperResult($"The Azure Level change has been queued, but could not be verified within {maxTime / 60#} minutes")
			currentLevelResult = GetCurrentAzureLevel()
			If currentLevelResult.IsCriticalError Then Return currentLevelResult
			If requiredLevel = currentLevelResult.Information Then
				AddInfo($"Azure Level is now set at {requiredLevel}", False)
				isComplete = True
			Else
				AddInfo($"Waiting {waitTime} seconds for Azure Level {requiredLevel} to apply ...", False)
				Threading.Thread.Sleep(waitTime * 1000)
				totalWaitTime += waitTime
			End If
		Loop
		Return Nothing
	End Function

	''' <summary>
	''' Recreates a database as an Azure copy via master. By default it copies _fromDatabase into
	''' _toDatabase's name, isDeployment copies the target into {target}_RESTORE, and isSnapshot
	''' copies it into {target}_SNAPSHOT. isDeployment takes precedence when both flags are set.
	''' Names are upper-cased, and any existing database with the destination name is dropped first.
	''' </summary>
	Friend Function CopyAzureDatabase(ByVal AddInfo As Action(Of String, Boolean), Optional ByVal isDeployment As Boolean = False, Optional ByVal isSnapshot As Boolean = False) As MIRELIA.Common.Structures.JobHelperResult
		Dim isComplete As Boolean
		Dim fromDB = _fromDatabase
		Dim toDb = _toDatabase
		' _toDatabase must not be Nothing, since every mode reads its server and database.
		Dim toServer = toDb.ServerShortName.ToUpper
		Dim toDatabase = toDb.Database.ToUpper
		Dim fromServer, fromDatabase As String
		If isDeployment Then
			'COPY LIVE DATABASE FOR DEPLOYMENT AND RESTORE INTO RESTORE DATABASE
			fromDB = toDb
			fromServer = fromDB.ServerShortName.ToUpper
			fromDatabase = fromDB.Database.ToUpper
			toDatabase = $"{fromDatabase}_RESTORE"
		ElseIf isSnapshot Then
			'SNAPSHOTS ARE ALWAYS COPIED FROM TO
			fromDB = toDb
			fromServer = fromDB.ServerShortName.ToUpper
			fromDatabase = fromDB.Database.ToUpper
			toDatabase = $"{fromDatabase}_SNAPSHOT"
		Else
			fromServer = fromDB.ServerShortName.ToUpper
			fromDatabase = fromDB.Database.ToUpper
		End If
		' The Azure check comes before any connection is opened, so a non-Azure target leaves
		' every database unchanged.
		If Not _toAppDbService.IsAzure Then Return New Structures.JobHelperResult("The database is not a SQL Azure database")
		AddInfo($"Connecting to master database on {_toAppDbService.DBConnection.AppDbCredentials.Server} ...", False)
		AddInfo("", False)
		Dim masterAppDbService As New MIRELIA.Common.DAL.AppDBService
		Try
			' master is opened with the target service's server and login because Azure SQL runs
			' CREATE DATABASE ... AS COPY OF from master.
			If Not masterAppDbService.OpenConn(_toAppDbService.DBConnection.AppDbCredentials.Server, "master", _toAppDbService.DBConnection.AppDbCredentials.UserName, _toAppDbService.DBConnection.AppDbCredentials.Password) Then
				Return New Structures.JobHelperResult($"{"An error occurred while"} while connecting to the master database")
			End If
			If Not masterAppDbService.IsAzure Then Return New Structures.JobHelperResult($"{"An error occurred while"} creating {toServer}/{toDatabase}: Master Database is not a SQL Azure database")
			AddInfo($"Dropping database: {toServer}/{toDatabase} ...", False)
			Dim result As MIRELIA.Common.DAL.Framework.ProcResult = masterAppDbService.ExecuteSqlCommand($"IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = '{toDatabase.Replace("'", "''")}') DROP DATABASE [{toDatabase.Replace("]", "]]")}]")
			If Not result.Success Then Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
			AddInfo($"Creating Database Copy Of : fromServer = {fromServer}, fromDatabase = {fromDatabase}, toServer = {toServer}, toDatabase = {toDatabase} ...", False)
			AddInfo("", False)
			' The source is addressed as [server].[database], so the copy can come from another
			' logical server.
			result = masterAppDbService.ExecuteSqlCommand($"CREATE DATABASE [{toDatabase.Replace("]", "]]")}] AS COPY OF [{fromServer.Replace("]", "]]")}].[{fromDatabase.Replace("]", "]]")}]", 60 * 60)
			If Not result.Success Then Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
			Dim waitTime = 30 'seconds
			Dim maxTime = 30 * 60 'seconds
			Dim totalWaitTime = 0 'seconds
			' sys.dm_database_copies is queried without a filter, so any copy still in progress on
			' the server keeps the loop waiting. With 30-second steps, the 1800-second cap allows
			' 60 waits before the timeout message.
			Do While Not isComplete
				If totalWaitTime >= maxTime Then Return New Structures.JobHelperResult($"The maximum wait time of {maxTime} seconds has been reached")
				Dim cacheItem = masterAppDbService.ExecuteSqlSelect("SELECT * FROM sys.dm_database_copies")
				If Not cacheItem.Success Then Return New Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)
				If GeneralHelpers.IsEmpty(cacheItem.Data) Then
					isComplete = True
				Else
					AddInfo($"Waiting {waitTime} seconds for Snapshot to complete ...", False)
					Threading.Thread.Sleep(waitTime * 1000)
					totalWaitTime += waitTime
				End If
			Loop
		Finally
			' Runs on every return path inside Try, including the early error returns, so the
			' master connection is always closed.
			masterAppDbService.CloseConn()
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Drops the target, or its _SNAPSHOT companion, through master. A live target is refused
	''' unless the call is for the snapshot or the upper-cased name contains _RESTORE; for example,
	''' sales_restore becomes SALES_RESTORE and qualifies.
	''' </summary>
	Friend Function DropAzureDatabase(ByVal AddInfo As Action(Of String, Boolean), Optional ByVal isSnapshot As Boolean = False) As MIRELIA.Common.Structures.JobHelperResult
		Dim isRestoreDb As Boolean
		Dim toServer, toDatabase As String
		toServer = _toDatabase.ServerShortName.ToUpper
		toDatabase = _toDatabase.Database.ToUpper
		If isSnapshot Then
			toDatabase = $"{toDatabase}_SNAPSHOT"
		Else
			' Contains matches anywhere in the name, so MY_RESTORE_DB also counts as a restore
			' database.
			isRestoreDb = toDatabase.Contains("_RESTORE")
		End If
		If Not _toAppDbService.IsAzure Then Return New Structures.JobHelperResult("This database is not a SQL Azure database")
		If _toAppDbService.IsLiveDatabase AndAlso Not (isSnapshot OrElse isRestoreDb) Then Return New Structures.JobHelperResult("This is a Live database")
		AddInfo($"Connecting to master database on {toServer} ...", False)
		Dim masterAppDbService As New MIRELIA.Common.DAL.AppDBService
		Try
			If Not masterAppDbService.OpenConn(_toAppDbService.DBConnection.AppDbCredentials.Server, "master", _toAppDbService.DBConnection.AppDbCredentials.UserName, _toAppDbService.DBConnection.AppDbCredentials.Password) Then
				Return New Structures.JobHelperResult($"{"An error occurred while"} while connecting to the master database")
			End If
			AddInfo($"Dropping database: {toServer}/{toDatabase} ...", False)
			' IF EXISTS makes dropping an absent database succeed.
			Dim result As MIRELIA.Common.DAL.Framework.ProcResult = masterAppDbService.ExecuteSqlCommand($"IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = '{toDatabase.Replace("'", "''")}') DROP DATABASE [{toDatabase.Replace("]", "]]")}]", 3 * 60)
			If Not result.Success Then Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
		Finally
			masterAppDbService.CloseConn()
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' The Azure string names the database and forces encryption. The other branch has no Database
	''' key, so the login's default database applies to that connection.
	''' </summary>
	Private Function GetDacServices() As Microsoft.SqlServer.Dac.DacServices
		Dim connectionString As String
		If _toDatabase.IsAzure Then
			connectionString = $"Server=tcp:{_toDatabase.Server};Database={_toDatabase.Database};User ID={_toDatabase.UserName};Password={_toDatabase.Password};Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"
		Else
			connectionString = $"Server={_toDatabase.Server};User ID={_toDatabase.UserName};Password={_toDatabase.Password};Integrated Security=false;"
		End If
		Dim dacServices = New Microsoft.SqlServer.Dac.DacServices(connectionString)
		Return dacServices
	End Function

	''' <summary>
	''' Writes the source name, with spaces turned into underscores, plus ".gz" next to the source,
	''' overwriting any existing file; for example, "My DB.bak" gives My_DB.bak.gz. Hidden files and
	''' names ending exactly in lowercase ".gz" are skipped but still return success. The source
	''' file is never deleted here.
	''' </summary>
	Friend Shared Function CompressFile(ByVal fi As FileInfo) As MIRELIA.Common.Structures.JobHelperResult
		Try
			Dim newPath = IO.Path.Combine(fi.DirectoryName, fi.Name.Replace(" ", "_"))
			' The source is opened before the skip check, so a locked or missing file fails even
			' when it would have been skipped.
			Using sourceFile As FileStream = fi.OpenRead()
				If Not ((File.GetAttributes(fi.FullName) And FileAttributes.Hidden) = FileAttributes.Hidden) And fi.Extension <> ".gz" Then
					Using targetFile As FileStream = File.Create(newPath + ".gz")
						Using compressionStream As GZipStream = New GZipStream(targetFile, CompressionMode.Compress)
							sourceFile.CopyTo(compressionStream)
						End Using
					End Using
				End If
			End Using
		Catch ex As Exception
			Return New Structures.JobHelperResult($"{"An error occurred while"} compressing file '{fi.FullName}':{vbCrLf}{vbCrLf}{ex.Message}")
		End Try
		Return Nothing
	End Function

	Friend Shared Function CreateDirectory(ByVal directory As String) As MIRELIA.Common.Structures.JobHelperResult
		Try
			' Skipping existing folders means an existing folder returns success. Any exception
			' thrown by CreateDirectory becomes the returned message.
			If Not IO.Directory.Exists(directory) Then IO.Directory.CreateDirectory(directory)
		Catch ex As Exception
			Return New Structures.JobHelperResult($"{"An error occurred while"} creating directory '{directory}':{vbCrLf}{vbCrLf}{ex.Message}")
		End Try
		Return Nothing
	End Function

	Friend Shared Function DeleteFile(ByVal filePath As String) As MIRELIA.Common.Structures.JobHelperResult
		Try
			' File.Delete does not throw when the file is absent, so a missing file counts as
			' success.
			File.Delete(filePath)
		Catch ex As Exception
			Return New Structures.JobHelperResult($"{"An error occurred while"} deleting file '{filePath}':{vbCrLf}{vbCrLf}{ex.Message}")
		End Try
		Return Nothing
	End Function

	Private Function CopyFile(ByVal source As String, ByVal destination As String) As MIRELIA.Common.Structures.JobHelperResult
		Try
			' Without an overwrite flag, File.Copy throws if the destination already exists.
			File.Copy(source, destination)
		Catch ex As Exception
			Return New Structures.JobHelperResult($"{"An error occurred while"} copying file '{source}' to '{destination}':{vbCrLf}{vbCrLf}{ex.Message}")
		End Try
		Return Nothing
	End Function

#Region "Private Methods"
	''' <summary>
	''' Expects exactly one row. The level name is carried in Information of a non-error result,
	''' which SetAzureLevel compares against the configured level names.
	''' </summary>
	Private Function GetCurrentAzureLevel() As MIRELIA.Common.Structures.JobHelperResult
		Dim errorHeader = $"{"An error occurred while"} getting the current Azure Level:"
		Dim cacheItem = _toAppDbService.ExecuteSqlSelect("SELECT service_objective AS LevelName FROM sys.database_service_objectives;")
		If Not cacheItem.Success Then Return New Structures.JobHelperResult($"{errorHeader}{vbCrLf}{vbCrLf}{cacheItem.ExtendedErrorMessage}")
		If Not cacheItem.IsSingleRow Then Return New Structures.JobHelperResult($"{errorHeader}{vbCrLf}{vbCrLf}{cacheItem.SingleRowDataErrorMessage}")
		Dim result = cacheItem.Data.Rows(0).Field(Of String)("LevelName")
		Return New Structures.JobHelperResult(Nothing, result, False, Nothing)
	End Function

#End Region

End Class

End Namespace
