Imports MIRELIA.Common.DAL
Imports System.IO
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Helpers
''' <summary>
''' Wraps one blob container for file upload, download, copy, delete, listing and metadata lookup.
''' Connection details come from a remote server record, given either as an ID or as a row. Every
''' public method connects lazily through Initialise the first time it finds no service client, so a
''' caller can use an instance straight after construction.
''' </summary>
Public Class BlobStorageHelper

#Region "Public Enums & Structures"

    ''' <summary>
    ''' Passed as the fourth argument of JobHelperResult by UploadFile and CopyBlob, so callers can
    ''' tell a refused upload (FileExists) from a completed one.
    ''' </summary>
    Public Enum UploadStatus
        Success = 0
        FileExists = 1
    End Enum

    ''' <summary>
    ''' Name/value pair that UploadFile turns into the blob's metadata dictionary; CopyBlob passes
    ''' the list through unchanged.
    ''' </summary>
    Public Structure MetadataItem
        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name : Me.Value = value
        End Sub

        Public Name As String
        Public Value As String
    End Structure

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Only one of _remoteServerID and _remoteServerRow is set by a constructor. GetStorageAccount
    ''' fills _remoteServerRow from the ID when the ID is present.
    ''' </summary>
    Private ReadOnly _remoteServerID As Integer?
    Private _connectionString As String
    Private _containerName As String
    Private _blobServiceClient As BlobServiceClient
    Private _remoteServerRow As DataRow

    ''' <summary>
    ''' Container used on the live server when no container name was passed in.
    ''' </summary>
    Private Const DEFAULT_CONTAINER_NAME As String = "files"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The record is not read here. GetStorageAccount fetches it by ID on each Initialise call.
    ''' </summary>
    Public Sub New(remoteServerID As Integer?, Optional containerName As String = Nothing)
        _remoteServerID = remoteServerID
        _containerName = containerName
    End Sub

    ''' <summary>
    ''' The row is used as given, so no database lookup happens when the instance is built this way.
    ''' </summary>
    Public Sub New(remoteServerRow As DataRow, Optional containerName As String = Nothing)
        _remoteServerRow = remoteServerRow
        _containerName = containerName
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Runs the two setup steps in order, because CreateCloudBlobClient needs the _connectionString
    ''' built by GetStorageAccount. It returns Nothing when both succeed. The message callback
    ''' receives a progress text and True.
    ''' </summary>
    Public Function Initialise(Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

        'Get the connection Credentials 
        If Not AddInfo Is Nothing Then AddInfo("Building Cloud Storage Credentials ...", True)
        ' Also fixes _containerName if none was supplied, so this must run before any container
        ' client is made.
        Dim result = GetStorageAccount()
        If result.IsCriticalError Then Return result

        'Get a connection to the cloud
        If Not AddInfo Is Nothing Then AddInfo("Connecting to Cloud Storage ...", True)
        result = CreateCloudBlobClient()
        If result.IsCriticalError Then Return result

        ' Nothing signals success, and the instance now holds _blobServiceClient for later calls.
        Return Nothing

    End Function

    ''' <summary>
    ''' Uploads either a local file or a stream to blobName and never overwrites: an existing blob
    ''' gives a result carrying UploadStatus.FileExists. The busy indicator is shown for the whole
    ''' call and hidden again in Finally. Any exception is logged and returned as a user message
    ''' instead of being thrown.
    ''' </summary>
    Public Function UploadFile(blobName As String, Optional sourceFilePath As String = Nothing, Optional stream As Stream = Nothing, Optional metadataItems As List(Of MetadataItem) = Nothing, Optional deleteSourceFile As Boolean = False, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

        Try
            APSV.ShowProcessHourGlass?.Invoke()

            ' Lazy connection: only the first call on an instance pays for reading the server
            ' record.
            If _blobServiceClient Is Nothing Then
                Dim result = Initialise(AddInfo)
                If result.IsCriticalError Then Return result
            End If

            'Construct the blob container (which we then create if it doesn't exist):
            Dim blobContainer As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)
            ' Uploading into a container that does not exist would fail, so the container is
            ' created on demand here.
            blobContainer.CreateIfNotExists()

            'Get a reference to the blob address, then upload the file to the blob:
            Dim cloudBlockBlob As BlobClient = blobContainer.GetBlobClient(blobName)

            ' Checked before uploading so an existing file is reported rather than replaced.
            If cloudBlockBlob.Exists.Value Then
                Return New JobHelperResult("A file already exists at this location", Nothing, False, UploadStatus.FileExists)
            End If

            'Upload the file (or the stream):
            If Not sourceFilePath Is Nothing Then
                ' A file path takes precedence; the stream is used only when no path was given.
                cloudBlockBlob.Upload(sourceFilePath)
            Else
                cloudBlockBlob.Upload(stream)
            End If

            'Set the Metadata
            If Not metadataItems Is Nothing Then
                Dim metaData As New Dictionary(Of String, String)
                For Each item In metadataItems
                    ' Assigning by key means a later item with the same Name replaces an earlier
                    ' one. For example, ("a","1") followed by ("a","2") leaves a=2.
                    metaData(item.Name) = item.Value
                Next
                ' Metadata is written in a second request after the upload, so a failure here
                ' still leaves the uploaded blob in place.
                cloudBlockBlob.SetMetadata(metaData)
            End If

            'Clean up
            If Not sourceFilePath Is Nothing AndAlso deleteSourceFile Then File.Delete(sourceFilePath)

            Return New JobHelperResult(Nothing, Nothing, False, UploadStatus.Success) 'Success

        Catch ex As Exception
            ' Path.GetFileName of Nothing yields Nothing, so the quoted name is empty when a
            ' stream was uploaded.
            Dim userErrorMessage = $"An error occurred while uploading the file '{Path.GetFileName(sourceFilePath)}'"
            GeneralHelpers.LogError("Blob File Upload Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Source File: '{sourceFilePath}'{vbNewLine}{vbNewLine}Blob Name: '{blobName}'", ex)
            Return New JobHelperResult(userErrorMessage)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Saves a blob to fileFolder\fileName+fileExtension, replacing any existing local copy. On
    ''' success the full path is returned as the second JobHelperResult argument. GetBlob enforces
    ''' existence and, on the live server, the malware-scan tags.
    ''' </summary>
    Public Function DownloadFile(blobName As String, fileName As String, fileExtension As String, Optional ByVal fileFolder As String = Nothing, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

        Try
            APSV.ShowProcessHourGlass?.Invoke()

            'Get the blob:
            Dim blobResult = GetBlob(blobName, AddInfo)
            Dim result As JobHelperResult = blobResult.Item1
            Dim cloudBlockBlob As BlobClient = blobResult.Item2
            ' Covers both a missing blob and a failed or missing scan, as reported by GetBlob.
            If result.IsCriticalError Then Return result

            'Determine the file path for the download:
            fileFolder = If(fileFolder, Path.Combine(Path.GetTempPath(), APSV.AppNamespace, _containerName))
            Dim filePath As String = Path.Combine(fileFolder, $"{fileName}{fileExtension}")

            If File.Exists(filePath) Then
                Dim oFileInfo As New FileInfo(filePath)
                ' File.Delete fails on a read-only file, so the attribute is cleared first.
                oFileInfo.IsReadOnly = False
                File.Delete(filePath)
            End If

            'Ensure the destination folder exists
            If Not Directory.Exists(fileFolder) Then Directory.CreateDirectory(fileFolder)

            'Now save the blob as a file
            cloudBlockBlob.DownloadTo(filePath)

            ' CopyBlob reads this path back through the result's Information.
            Return New JobHelperResult(Nothing, filePath)

        Catch ex As IOException
            Dim userErrorMessage = $"An error occurred while downloading the file: Please ensure the file and its viewing application are closed."
            GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}File Folder: '{fileFolder}'", ex)
            Return New JobHelperResult(userErrorMessage)

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while downloading the file"
            GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}File Folder: '{fileFolder}'", ex)
            Return New JobHelperResult(userErrorMessage)

        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Same checks as DownloadFile, but the content is kept in memory and returned beside the
    ''' result. The stream is Nothing whenever the result reports an error.
    ''' </summary>
    Public Function DownloadMemoryStream(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, MemoryStream)

        Try

            APSV.ShowProcessHourGlass?.Invoke()

            'Get the blob:
            Dim blobResult = GetBlob(blobName, AddInfo)
            Dim result As JobHelperResult = blobResult.Item1
            Dim cloudBlockBlob As BlobClient = blobResult.Item2
            If result.IsCriticalError Then Return (result, Nothing)

            'Now save the blob as a memory stream
            Dim stream As New MemoryStream
            ' Writing leaves the MemoryStream positioned after the last byte, so a reader must
            ' seek back to 0 first.
            cloudBlockBlob.DownloadTo(stream)

            Return (Nothing, stream)

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while downloading the file"
            GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Blob Name: '{blobName}'", ex)
            Return (New JobHelperResult(userErrorMessage), Nothing)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Removes the blob if present. A missing blob counts as success, and no scan check applies
    ''' because GetBlob is not used.
    ''' </summary>
    Public Function DeleteFile(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

        Try

            APSV.ShowProcessHourGlass?.Invoke()

            If _blobServiceClient Is Nothing Then
                Dim result = Initialise(AddInfo)
                If result.IsCriticalError Then Return result
            End If

            'Construct the blob container:
            Dim blobContainer As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)

            'Get a reference to the blob
            Dim blob As BlobClient = blobContainer.GetBlobClient(blobName)

            'Now delete the blob:
            blob.DeleteIfExists()

            ' Nothing means success, as with Initialise.
            Return Nothing

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while deleting the file"
            GeneralHelpers.LogError("Blob File Delete Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Blob Name: '{blobName}'", ex)
            Return New JobHelperResult(userErrorMessage)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Returns the value stored under keyName in the blob's metadata, or an empty string when the
    ''' key is absent. The blob first passes the GetBlob checks.
    ''' </summary>
    Public Function GetMetaData(blobName As String, keyName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, String)

        Try

            APSV.ShowProcessHourGlass?.Invoke()

            Dim blobResult = GetBlob(blobName, AddInfo)
            Dim result As JobHelperResult = blobResult.Item1
            Dim blob As BlobClient = blobResult.Item2
            If result.IsCriticalError Then Return (result, Nothing)

            'Now get the key:
            Dim keyValue = ""

            ' Metadata is read from the service's properties request, not from the client object,
            ' so this costs one extra round trip.
            Dim properties = blob.GetProperties
            For Each meta In properties.Value.Metadata
                If meta.Key = keyName Then
                    keyValue = meta.Value
                    ' Stops at the first matching key.
                    Exit For
                End If
            Next

            Return (Nothing, keyValue)

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while getting file info"
            GeneralHelpers.LogError("Blob File Metadata Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}Key Name: '{keyName}'", ex)
            Return (New JobHelperResult(userErrorMessage), Nothing)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Lists every blob name in the container. A container that does not exist yields an empty list
    ''' rather than an error, and it is not created.
    ''' </summary>
    Public Function GetBlobList(Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, List(Of String))

        Try
            APSV.ShowProcessHourGlass?.Invoke()

            'Create the results list
            Dim filePaths As New List(Of String)

            If _blobServiceClient Is Nothing Then
                Dim result = Initialise(AddInfo)
                If result.IsCriticalError Then Return (result, Nothing)
            End If

            'Get the files list
            If Not AddInfo Is Nothing Then AddInfo($"Connecting to Storage Container: {_containerName} ...", True)

            'Get the container
            Dim blobContainer As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)
            Dim containerExists As Boolean = blobContainer.Exists.Value

            ' Returning before enumeration avoids a listing request against a container that is
            ' not there.
            If Not containerExists Then Return (Nothing, filePaths)

            'Get the files list
            For Each blobList In blobContainer.GetBlobs
                filePaths.Add(blobList.Name)
            Next

            'Now return the file paths
            Return (Nothing, filePaths)

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while getting the file list"
            GeneralHelpers.LogError("Blob File List Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, Nothing, ex)
            Return (New JobHelperResult(userErrorMessage), Nothing)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Copies by round-tripping through the local temp folder: download sourceBlobName as temp.tmp,
    ''' then upload it under blobName and delete the local file. The source therefore must pass
    ''' GetBlob's checks, and a destination that already exists is reported through UploadFile's
    ''' FileExists result.
    ''' </summary>
    Public Function CopyBlob(blobName As String, sourceBlobName As String, Optional metadataItems As List(Of MetadataItem) = Nothing, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

        Try

            APSV.ShowProcessHourGlass?.Invoke()

            'Download the source file
            Dim result = DownloadFile(sourceBlobName, "temp", ".tmp", , AddInfo)
            If result.IsCriticalError Then Return result

            'Now upload the file
            result = UploadFile(blobName, result.Information, , metadataItems, True)
            If result.IsCriticalError Then Return result

            Return New JobHelperResult(Nothing, Nothing, False, UploadStatus.Success)

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while copying the file"
            GeneralHelpers.LogError("Blob File Copy Error", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, Nothing, $"Source Blob: '{sourceBlobName}'{vbNewLine}{vbNewLine}Blob Name: '{blobName}'", ex)
            Return New JobHelperResult(userErrorMessage)
        Finally
            APSV.HideProcessHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds the storage connection string from the remote server row and settles the container
    ''' name. It returns Nothing on success or a result with a user message. When an ID was given,
    ''' the row is re-read on every call.
    ''' </summary>
    Private Function GetStorageAccount() As JobHelperResult

        Try

            ' Neither source of server details was supplied, so there is nothing to connect with.
            If Not _remoteServerID.HasValue AndAlso _remoteServerRow Is Nothing Then
                Dim errorMessage = "The Blob Storage Remote Server has not been defined"
                GeneralHelpers.LogError("Blob Storage Remote Server not configured", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage)
                Return New JobHelperResult(errorMessage)
            ElseIf _remoteServerID.HasValue Then
                Dim result = APSV.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
                If Not result.Success Then Return New JobHelperResult(result.UserErrorMessage(Nothing))
                ' Anything other than exactly one returned row is treated as a missing record.
                If Not GeneralHelpers.IsSingleRow(result.Data) Then
                    Dim errorMessage = $"The Blob Storage Remote Server record could not be found"
                    GeneralHelpers.LogError("Blob Storage Remote Server record not found", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, , , , , , , result.ParameterText)
                    Return New JobHelperResult(errorMessage)
                Else
                    _remoteServerRow = result.Data.Rows(0)
                End If
            End If

            'Define the default protocol
            Dim isSecure As Boolean = _remoteServerRow.Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
            ' IsSecure picks the scheme: True gives "https", False gives "http".
            Dim defaultEndpointsProtocol As String = $"http{If(isSecure, "s", "")}"

            'Get the connection Credentials 
            Dim username As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.USERNAME)
            Dim password As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
            Dim serverName As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.SERVERNAME)
            Dim port As Integer? = _remoteServerRow.Field(Of Integer?)(RemoteServer.Fields.PORT)
            ' The port is optional. For example, port 10000 gives ":10000", and no port gives an
            ' empty string.
            Dim portText As String = If(port.HasValue, $":{port}", "")

            'Notes (15/12/2022):
            'EndpointSuffix essentially abstracts out the "blob.core.windows.net" root domain, and effectively you could use it as is (or even omit the field).
            'BlobEndPoint doesn't abstract it out, so you get to decide how to proceed. Since the live code uses the actual blob.core.windows.net address, I have
            'chosen to do the same. However, in the case where we are accessing the Azure Storage Emulator when running Debug, or pointing to a VPS, we avoid 
            'including the end point, and instead we let the EndpointSuffix do the work. This is true especially in the case of the debug mode where the Server
            'field is LOCALHOST, and so we can use that to distinguish to full end point being entered from the other Development scenarios (such as where the Server
            'field contains a Virtual Private Server IP address or the name of a MS Server cluster).
            _connectionString = $"DefaultEndpointsProtocol={defaultEndpointsProtocol};AccountName={username};AccountKey={password};"
            If serverName <> "blob.core.windows.net" Then
                _connectionString &= $"BlobEndpoint={defaultEndpointsProtocol}://{serverName}{portText}/{username};"
            End If

            'Define the connection Container
            If _containerName Is Nothing Then
                ' Off the live server, each database gets its own container named after it,
                ' lowercased with underscores removed. For example, "My_App_Db" becomes "myappdb",
                ' which fits storage's lowercase container naming rule.
                If Not APSV.DataLayer.IsLiveServer Then
                    _containerName = APSV.DataLayer.DBConnection.AppDbCredentials.Database.ToLower.Replace("_", "")
                Else
                    _containerName = DEFAULT_CONTAINER_NAME
                End If
            End If

        Catch ex As Exception
            Dim userErrorMessage = $"An error occurred while connecting to the Blob Storage Server"
            GeneralHelpers.LogError("Blob Storage Server connection failure", DAL.Constants.Enums.ErrorType.FileManagementError, userErrorMessage, , Nothing, ex)
            Return New JobHelperResult(userErrorMessage)
        End Try

        ' Reached only when no check above returned early.
        Return Nothing

    End Function

    ''' <summary>
    ''' Shared gate for every read. It connects if needed, confirms the blob exists, and on the live
    ''' server requires a clean malware scan tag before handing back the client. Every failure is
    ''' logged and returned with a Nothing client.
    ''' </summary>
    Private Function GetBlob(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, BlobClient)

        If _blobServiceClient Is Nothing Then
            Dim result = Initialise(AddInfo)
            If result.IsCriticalError Then Return (result, Nothing)
        End If

        'Construct the blob container:
        Dim blobContainer As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)

        'Get a reference to the blob:
        Dim cloudBlockBlob As BlobClient = blobContainer.GetBlobClient(blobName)

        ' Existence is checked up front so readers get a clear "does not exist" message instead of
        ' a service exception.
        If Not cloudBlockBlob.Exists.Value Then
            Dim errorMessage = $"An error occurred while getting the file: The file does not exist"
            GeneralHelpers.LogError("Blob File could not be found", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, , $"Blob Name: '{blobName}'")
            Return (New JobHelperResult(errorMessage), Nothing)
        End If

        'Check that this is not a Live Server file that has not been Virus Scanned
        If APSV.DataLayer.IsLiveServer Then
            ' Stays False unless the scan-result tag is present, so a blob with no tag is refused
            ' below.
            Dim blobIsScanned = False
            ' Tag outcomes: a value containing "Scan aborted" refuses the blob, "No threats found"
            ' accepts it and keeps looping, and any other value refuses it as malware.
            For Each tag In cloudBlockBlob.GetTags.Value.Tags
                If tag.Key = "Malware Scanning scan result" Then
                    blobIsScanned = True

                    Dim message As String
                    ' An aborted scan is refused because the file could not be checked, not
                    ' because it is infected.
                    If tag.Value.Contains("Scan aborted") Then
                        'Slightly better error text
                        If tag.Value.Contains("the requested blob is protected by password") Then
                            message = "This file is password protected and cannot be automatically scanned for malware. All files must be malware scanned before they can be opened."
                        Else
                            message = tag.Value
                        End If

                        'Notify the user that the file has an error, and log it as such:
                        GeneralHelpers.LogError("Blob File malware scan failed", DAL.Constants.Enums.ErrorType.FileManagementError, message, , $"Blob Name: '{blobName}'")
                        Return (New JobHelperResult(message), Nothing)

                    ElseIf tag.Value <> "No threats found" Then
                        'Malware has been detected!
                        'Notify the user that the file is a nasty bit of malware and log it as such:
                        message = "This file has been identified as malware or spam and cannot be opened"
                        ' Logged under its own error type, separate from ordinary file errors.
                        GeneralHelpers.LogError("Malware Identified", DAL.Constants.Enums.ErrorType.MalwareIdentified, message, , $"Blob Name: '{blobName}'")
                        Return (New JobHelperResult(message), Nothing)
                    End If

                End If
            Next

            'Not been virus scanned:
            If Not blobIsScanned Then
                'Notify the user that the file hasn't been scanned (yet) for malware and log it as such:
                Dim message = "This file has not yet been scanned for malware, please try again later."
                ' Also covers a blob that was uploaded but has not yet received its scan tag, so a
                ' retry can later succeed.
                GeneralHelpers.LogError("Blob File not malware scanned", DAL.Constants.Enums.ErrorType.FileManagementError, message, , $"Blob Name: '{blobName}'")
                Return (New JobHelperResult(message), Nothing)
            End If
        End If

        ' Reached when the blob exists and, on the live server, carries a "No threats found" tag.
        Return (Nothing, cloudBlockBlob)

    End Function

    ''' <summary>
    ''' Creates the service client from _connectionString, which GetStorageAccount must have built
    ''' first. A malformed string surfaces here as an exception, and its text is returned to the
    ''' caller without being logged.
    ''' </summary>
    Private Function CreateCloudBlobClient() As JobHelperResult

        Try
            ' Stored in the field so later calls skip Initialise.
            _blobServiceClient = New BlobServiceClient(_connectionString)
        Catch ex As Exception
            Dim errorMessage = $"An error occurred while creating Cloud Blob Client:{vbNewLine}{vbNewLine}{ex.Message}"
            Return New JobHelperResult(errorMessage)
        End Try

        Return Nothing

    End Function

#End Region

End Class
End Namespace
