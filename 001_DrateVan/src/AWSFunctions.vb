Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Threading
Imports Amazon.S3
Imports Amazon.S3.Model
Imports Amazon.S3.Util
Imports Amazon.S3.Transfer
''' <summary>
''' Wraps Amazon S3 access for a desktop client. The download path lists a bucket page by page,
''' finds a key by stripping a folder prefix, and reads the object into memory before writing it to
''' disk. The upload path refuses a name already in the upload bucket and then puts the file. Three
''' BackgroundWorkers drive these paths: DownloadFileWorker runs a batch of DownloadFile calls,
''' UploadingFileWorker swaps in a separate upload client and calls AddFileToBucket per file, and
''' ProgramUpdateWorker fetches one setup file. Progress goes from the transfer code through
''' ReportProgress to the ProgressChanged handlers, which re-raise it as class events labelled with
''' _LastFileName, _CurrentUploadedFile or a fixed text. Completion handlers raise
''' ReportAllDownloadsComplete with the _DownloadSuccess flag, which the download and update workers
''' share, or ReportAllUploadsComplete.
''' </summary>
Public Class AWSFunctions
    Const AWS_ACCESS_KEY As String = "YOUR_AWS_ACCESS_KEY"
    Const AWS_SECRET_KEY As String = "YOUR_AWS_SECRET_KEY"
    Const AWS_BUCKET As String = "wrestle-plus-tool-storage"
    Const AWS_UPLOAD_BUCKET As String = "wrestle-plus-upload-storage"
    ' The S3 endpoint every client uses.
    Public Shared S3Config As New AmazonS3Config With {.RegionEndpoint = Amazon.RegionEndpoint.USEast1}

    ''' <summary>
    ''' Created in the constructor; UploadFiles disposes it at its start and creates a new one
    ''' before each Exit Sub and at its end.
    ''' </summary>
    Private Property s3Client As IAmazonS3

    Sub New()
        Try
            ' Construction failures are swallowed, which leaves s3Client as Nothing.
            s3Client = New AmazonS3Client(AWS_ACCESS_KEY, AWS_SECRET_KEY, S3Config)
        Catch e As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns "" on success, otherwise an error text. The file is written to target concatenated
    ''' with FileName, so target needs a trailing path separator. A key matches when removing
    ''' folderName plus "/" leaves FileName, e.g. key "maps/a.bin" with folder "maps" matches
    ''' "a.bin". Replace removes every occurrence rather than only a prefix, and a root-level key
    ''' "a.bin" also matches.
    ''' </summary>
    Function GetFileFromFolder(bucketName As String, folderName As String, FileName As String, target As String) As String
        Dim errtext As String = ""
        Try

            If Not (AmazonS3Util.DoesS3BucketExist(s3Client, bucketName)) Then
                errtext = "Bucket does not exist"
            Else
                ' Preset so that a listing which ends without a match reports not found; a hit
                ' clears it.
                errtext = "File not found"
                Dim listRequest As New ListObjectsRequest()
                listRequest.BucketName = bucketName

                ' ListObjects returns results in pages. Copying NextMarker into Marker requests
                ' the next page, and setting listRequest to Nothing ends the loop after the last
                ' page.
                Do
                    Dim listResponse As ListObjectsResponse = s3Client.ListObjects(listRequest)

                    For i = 0 To listResponse.S3Objects.Count - 1
                        Dim obj As S3Object = listResponse.S3Objects(i)
                        If Replace(obj.Key, (folderName + "/"), "") = FileName Then
                            errtext = ""
                            Dim getRequest As New GetObjectRequest()
                            getRequest.BucketName = bucketName
                            getRequest.Key = obj.Key
                            Using getResponse As GetObjectResponse = s3Client.GetObject(getRequest)
                                getResponse.WriteResponseStreamToFile(target + FileName)
                            End Using
                            ' Exit Do leaves both the For and the Do loop, so only the first
                            ' matching key is downloaded.
                            Exit Do
                        End If
                    Next

                    If listResponse.IsTruncated Then
                        listRequest.Marker = listResponse.NextMarker
                    Else
                        listRequest = Nothing
                    End If

                Loop While Not IsNothing(listRequest)
            End If
        Catch amazonS3Exception As AmazonS3Exception
            errtext = amazonS3Exception.Message
        Catch e As Exception
            errtext = e.Message
        End Try

        Return errtext
    End Function

    ''' <summary>
    ''' Returns SaveLocation on success and the error text otherwise. DownloadFiles and
    ''' ProgramUpdateWorker_DoWork detect success by comparing the result with the path they passed
    ''' in. With an empty FolderName, a key must equal FileName exactly.
    ''' </summary>
    Function DownloadFile(FileName As String, SaveLocation As String, Optional FolderName As String = "") As String
        ' Set before the lookup so that DownloadFileWorker_ProgressChanged can label progress with
        ' the current file.
        _LastFileName = FileName
        Dim errtext As String = ""
        Try

            If Not (AmazonS3Util.DoesS3BucketExist(s3Client, AWS_BUCKET)) Then
                errtext = "Bucket does not exist"
            Else
                Dim listRequest As New ListObjectsRequest()
                listRequest.BucketName = AWS_BUCKET

                Do
                    Dim listResponse As ListObjectsResponse = s3Client.ListObjects(listRequest)

                    For i As Integer = 0 To listResponse.S3Objects.Count - 1
                        Dim obj As S3Object = listResponse.S3Objects(i)
                        Dim TempFolderName As String = ""
                        If FolderName <> "" Then
                            TempFolderName = FolderName + "/"
                        End If

                        If Replace(obj.Key, TempFolderName, "") = FileName Then
                            MessageBox.Show(FileName + " Found")
                            Dim getRequest As New GetObjectRequest()
                            getRequest.BucketName = AWS_BUCKET
                            getRequest.Key = obj.Key
                            Dim getResponse As GetObjectResponse = s3Client.GetObject(getRequest)
                            Try
                                Using responseStream As Stream = getResponse.ResponseStream
                                    Dim theLength As Long = getResponse.ContentLength
                                    _LastDownloadSize = theLength
                                    ' The whole object is buffered in memory, sized from
                                    ' ContentLength, and written in one call once reading
                                    ' finishes.
                                    Dim readBytes As Byte() = New Byte(CInt(theLength) - 1) {}
                                    Dim numRemaining As Long = theLength
                                    Dim pos As Long = 0

                                    'The loop is broken into 1000 byte chunks to support
                                    'large objects.
                                    'We are also reporting to the worker Progress
                                    While numRemaining > 0
                                        ' Reads at most 1000 bytes per pass and shortens the last
                                        ' chunk, e.g. a 2500-byte object reads 1000, 1000, then
                                        ' 500. Read may return fewer bytes than asked, so pos and
                                        ' numRemaining advance by the actual count.
                                        Dim numRead As Integer = 1000
                                        If numRead > numRemaining Then
                                            numRead = CInt(numRemaining)
                                        End If

                                        Dim bytesRead As Integer = responseStream.Read(readBytes, CInt(pos), numRead)
                                        pos += bytesRead
                                        numRemaining -= bytesRead
                                        ' The percentage is pos / theLength scaled to 100, e.g.
                                        ' 1000 of 2500 bytes reports 40. It goes to every worker
                                        ' whose WorkerReportsProgress is enabled, because this
                                        ' method runs under both the download and update workers.
                                        If DownloadFileWorker.WorkerReportsProgress = True Then
                                            DownloadFileWorker.ReportProgress(100 * (pos / theLength))
                                        End If
                                        If ProgramUpdateWorker.WorkerReportsProgress = True Then
                                            ProgramUpdateWorker.ReportProgress(100 * (pos / theLength))
                                        End If
                                    End While
                                    ' Any existing file at SaveLocation is deleted first, so the
                                    ' download replaces it.
                                    If File.Exists(SaveLocation) Then
                                        File.Delete(SaveLocation)
                                    End If
                                    File.WriteAllBytes(SaveLocation, readBytes)
                                End Using
                            Catch e As Exception
                                errtext = e.Message
                            End Try

                            ' Exits after the first match whether or not the read succeeded; a
                            ' read failure is carried in errtext from the inner Catch.
                            Exit Do
                        End If
                        ' Not found is set only when the last entry of the final page has been
                        ' checked without a match.
                        If i = listResponse.S3Objects.Count - 1 AndAlso Not listResponse.IsTruncated Then
                            errtext = "File not found"
                        End If

                    Next

                    If listResponse.IsTruncated Then
                        listRequest.Marker = listResponse.NextMarker
                    Else
                        listRequest = Nothing
                    End If

                Loop While Not IsNothing(listRequest)
            End If

        Catch amazonS3Exception As AmazonS3Exception
            errtext = amazonS3Exception.Message
        Catch e As Exception
            errtext = e.Message
        End Try
        ' On failure, the same text is both shown in a message box and returned.
        If errtext = "" Then
            Return SaveLocation
        Else
            MessageBox.Show(errtext)
            Return errtext
        End If

    End Function

    ''' <summary>
    ''' Returns FileName, the full local path, on success, and the error text otherwise. Existence
    ''' is checked against the bare file name, which is also the upload key. It uses s3UploadClient,
    ''' which only UploadFiles creates, so it has to run after that assignment.
    ''' </summary>
    Function AddFileToBucket(FileName As String) As String
        _CurrentUploadedFile = Path.GetFileName(FileName)
        Dim errtext As String = ""
        Try

            If Not (AmazonS3Util.DoesS3BucketExist(s3UploadClient, AWS_UPLOAD_BUCKET)) Then
                errtext = "Bucket does not exist"
            Else
                Dim listRequest As New ListObjectsRequest()
                listRequest.BucketName = AWS_UPLOAD_BUCKET

                Do
                    Dim listResponse As ListObjectsResponse = s3UploadClient.ListObjects(listRequest)
                    MessageBox.Show(listResponse.S3Objects.Count)
                    For i As Integer = 0 To listResponse.S3Objects.Count - 1
                        Dim obj As S3Object = listResponse.S3Objects(i)
                        If obj.Key = _CurrentUploadedFile Then
                            errtext = "File already exists"
                            ' Jumps past both the remaining listing and the upload, keeping the
                            ' "File already exists" text.
                            GoTo quickend
                        End If
                    Next

                    If listResponse.IsTruncated Then
                        listRequest.Marker = listResponse.NextMarker
                    Else
                        listRequest = Nothing
                    End If

                Loop While Not IsNothing(listRequest)
                ' Reached only after every page has been scanned without finding the name.
                MessageBox.Show("File Does Not Exist")
                Dim info As FileInfo = New FileInfo(FileName)
                Dim putRequest As PutObjectRequest = New PutObjectRequest()
                putRequest.BucketName = AWS_UPLOAD_BUCKET
                putRequest.StorageClass = S3StorageClass.OneZoneInfrequentAccess
                putRequest.ServerSideEncryptionMethod = ServerSideEncryptionMethod.None
                putRequest.CannedACL = S3CannedACL.BucketOwnerFullControl
                putRequest.Key = info.Name
                putRequest.InputStream = info.OpenRead()
                ' The SDK calls UploadFileTransferProgress during the put, and that handler
                ' forwards the percentage to UploadingFileWorker.
                putRequest.StreamTransferProgress = New EventHandler(Of Amazon.Runtime.StreamTransferProgressArgs)(AddressOf UploadFileTransferProgress)
                ' The async put is polled every 100 ms on the worker thread. GetResult then
                ' rethrows any failure from the task, so the Catch blocks below receive it.
                Dim myTask As Task(Of PutObjectResponse) = s3UploadClient.PutObjectAsync(putRequest)
                Do
                    Threading.Thread.Sleep(100)
                Loop Until myTask.IsCompleted = True
                myTask.GetAwaiter().GetResult()
            End If
quickend:
        Catch amazonS3Exception As AmazonS3Exception
            errtext = amazonS3Exception.Message
        Catch e As Exception
            errtext = e.Message
        End Try
        If errtext = "" Then
            Return FileName
        Else
            Return errtext
        End If

    End Function

    Public WithEvents DownloadFileWorker As New ComponentModel.BackgroundWorker()
    Public Event ReportAllDownloadsComplete(ByVal Sucessful As Boolean)
    Public Event ReportDownloadProgress(ByVal CurrentFile As Object, ByVal FileProgress As Object)
    ''' <summary>
    ''' _LastFileName labels download progress, and _LastDownloadSize holds only the size of the
    ''' most recent file. _DownloadSuccess is written by both DownloadFiles and
    ''' ProgramUpdateWorker_DoWork.
    ''' </summary>
    Public _LastFileName As String
    Public _LastDownloadSize As Long
    Public _DownloadSuccess As Boolean
    ''' <summary>
    ''' The two lists are paired by index: server name t is saved to install path t.
    ''' </summary>
    Public Class DownloadArgs
        Public _ServerFileLocation As List(Of String)
        Public _InstallFileLocation As List(Of String)
        Public _DownloadID As Integer
        Public _DownloadHash As String
    End Class
    ''' <summary>
    ''' Rejects more than 21 files. Otherwise it downloads each file with no folder, so server names
    ''' must be full keys, and stops at the first result that differs from its install path, leaving
    ''' _DownloadSuccess False.
    ''' </summary>
    Sub DownloadFiles(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles DownloadFileWorker.DoWork
        Dim _DownloadInfo As DownloadArgs = e.Argument
        If _DownloadInfo._ServerFileLocation.Count > 21 Then
            MessageBox.Show("Too Many Files Requested")
            _DownloadSuccess = False
            Exit Sub
        End If
        _DownloadSuccess = True
        For t As Integer = 0 To _DownloadInfo._ServerFileLocation.Count - 1
            MessageBox.Show(_DownloadInfo._ServerFileLocation.Item(t))
            If Not (DownloadFile(_DownloadInfo._ServerFileLocation.Item(t), _DownloadInfo._InstallFileLocation.Item(t))) = _DownloadInfo._InstallFileLocation.Item(t) Then
                _DownloadSuccess = False
                Exit Sub 'complete failure. Something went wrong
            End If
        Next
        ' Reached only when every file succeeded. A non-zero _DownloadID is reported with its
        ' hash. TakeDownloadSlot runs only when the last file exceeded 1,000,000 bytes, after
        ' which the size is reset.
        If _DownloadInfo._DownloadID <> 0 Then
            ReportDownloadSQL(_DownloadInfo._DownloadID, _DownloadInfo._DownloadHash)

            If _LastDownloadSize > 1000000 Then
                TakeDownloadSlot()
                _LastDownloadSize = 0
            End If
        End If

    End Sub
    Sub DownloadFileWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles DownloadFileWorker.ProgressChanged
        ' _LastFileName changes with each DownloadFile call, so the label follows the file
        ' currently in progress.
        RaiseEvent ReportDownloadProgress("Downloading: " + _LastFileName, e.ProgressPercentage)
    End Sub
    Sub DownloadFileWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles DownloadFileWorker.RunWorkerCompleted
        RaiseEvent ReportAllDownloadsComplete(_DownloadSuccess)
    End Sub

    Public WithEvents UploadingFileWorker As New ComponentModel.BackgroundWorker()
    Public Event ReportAllUploadsComplete()
    Public Event ReportUploadProgress(ByVal CurrentFile As Object, ByVal FileProgress As Object)
    Public _CurrentUploadedFile As String
    Private Shared s3UploadClient As IAmazonS3
    ''' <summary>
    ''' _LocalFileLocation lists the files to upload. ModderName and UniqueCodeID go to
    ''' CheckModderHardware, and the whole object goes to AddModToServer.
    ''' </summary>
    Public Class UploadArgs
        Public _LocalFileLocation As List(Of String)
        Public _UploadFileLocation As List(Of String)
        Public _UniqueCodeID As String
        Public _ModderName As String
        Public _WrestlerSlotInfo As ServerSlotInformation
        Public _InRingFileName As String
        Public _EntranceFileName As String
        Public _PofoMoveset As Boolean
        Public _PofoFileName As String
        Public _MoveFileName As String
        Public _PreviewLink As String
        Public _HashTag1 As String
        Public _HashTag2 As String
        Public _HashTag3 As String
        Public _HashTag4 As String
        Public _HashTag5 As String
    End Class
    ''' <summary>
    ''' Replaces the normal client with an upload client for the whole batch, checks the file count
    ''' and CheckModderHardware, uploads each file, then registers the mod.
    ''' </summary>
    Sub UploadFiles(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles UploadingFileWorker.DoWork
        MessageBox.Show("Trying Connection")
        s3Client.Dispose()
        Try
            Dim aKey As String = "YOUR_AWS_UPLOAD_ACCESS_KEY"

            Dim sKey As String = "YOUR_AWS_UPLOAD_SECRET_KEY"

            s3UploadClient = New AmazonS3Client(aKey, sKey, S3Config)
        Catch e1 As Exception
            MessageBox.Show(e1.Message)
        End Try
        MessageBox.Show("New Connection Made")
        Dim _UploadInfo As UploadArgs = e.Argument
        ' Batches of more than five files are rejected before any upload.
        If _UploadInfo._LocalFileLocation.Count > 5 Then
            MessageBox.Show("Too Many Files Requested")
            s3UploadClient.Dispose()
            s3Client = New AmazonS3Client(AWS_ACCESS_KEY, AWS_SECRET_KEY, S3Config)
            Exit Sub
        End If

        ' When the check fails, no file is uploaded and execution falls through to the client swap
        ' at the end.
        If CheckModderHardware(_UploadInfo._ModderName, _UploadInfo._UniqueCodeID) = True Then
            For t As Integer = 0 To _UploadInfo._LocalFileLocation.Count - 1
                ' AddFileToBucket returns the path it was given on success, so any other value is
                ' an error text, and the batch stops at that file.
                If Not (_UploadInfo._LocalFileLocation.Item(t)) = AddFileToBucket(_UploadInfo._LocalFileLocation.Item(t)) Then


                    MessageBox.Show("Error Uploading File: " + _UploadInfo._LocalFileLocation.Item(t))
                    'complete failure. Something went wrong
                    s3UploadClient.Dispose()
                    s3Client = New AmazonS3Client(AWS_ACCESS_KEY, AWS_SECRET_KEY, S3Config)
                    Exit Sub
                End If
            Next
            ' By this point all files are already in the bucket; a failed database submission only
            ' shows a message.
            If Not AddModToServer(_UploadInfo) Then
                MessageBox.Show("Issue submitting mod to database." + vbCrLf + "However files were submitted." + vbCrLf + "Submit menu screenshot for manual addition.", "oh no")
            End If
        End If

        s3UploadClient.Dispose()
        s3Client = New AmazonS3Client(AWS_ACCESS_KEY, AWS_SECRET_KEY, S3Config)
    End Sub

    Sub UploadFileTransferProgress(ByVal sender As Object, ByVal e As Amazon.Runtime.StreamTransferProgressArgs)
        ' The leading carriage return makes each console write overwrite the same line.
        Console.Write(vbCr & "{0} ({1}%)", Path.GetFileName(_CurrentUploadedFile), e.PercentDone)
        UploadingFileWorker.ReportProgress(e.PercentDone)
    End Sub
    Sub UploadingFileWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles UploadingFileWorker.ProgressChanged
        RaiseEvent ReportUploadProgress("Uploading: " + _CurrentUploadedFile, e.ProgressPercentage)
    End Sub

    Sub UploadingFileWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles UploadingFileWorker.RunWorkerCompleted
        RaiseEvent ReportAllUploadsComplete()
    End Sub


    Public WithEvents ProgramUpdateWorker As New ComponentModel.BackgroundWorker()


    ''' <summary>
    ''' Downloads the setup file from the Application/&lt;version&gt; folder into a fixed path under
    ''' the roaming application data folder. Success means DownloadFile returned exactly that path.
    ''' </summary>
    Sub ProgramUpdateWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ProgramUpdateWorker.DoWork
        Dim _UpdateClass As UpdateArgsClass = e.Argument
        _DownloadSuccess = True
        If DownloadFile("WrestlePLUS Setup.exe", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\WrestlePLUS Setup.exe", "Application/" + _UpdateClass._VersionNumber) = (Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\WrestlePLUS Setup.exe") Then

        Else
            _DownloadSuccess = False
        End If
    End Sub
    Sub UpdaterTransferProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ProgramUpdateWorker.ReportProgress(100 * e.ProgressPercentage)
    End Sub
    Sub ProgramUpdateWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles ProgramUpdateWorker.ProgressChanged
        ' Update progress uses a fixed label instead of _LastFileName.
        RaiseEvent ReportDownloadProgress("Downloading Update", e.ProgressPercentage)
    End Sub

    Sub ProgramUpdateWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ProgramUpdateWorker.RunWorkerCompleted
        ' Raises the same completion event as the download worker, carrying the _DownloadSuccess
        ' value set in ProgramUpdateWorker_DoWork.
        RaiseEvent ReportAllDownloadsComplete(_DownloadSuccess)
    End Sub
End Class
