Imports System.ComponentModel
Imports System.Threading
Imports Amazon.S3
Imports Amazon.S3.Model

''' <summary>
''' Points AWSFunctions at the moto S3 server that test.sh starts, with both buckets empty, and runs
''' its workers as a form would.
''' </summary>
Public Class Storage
    Public Const ToolBucket As String = "wrestle-plus-tool-storage"
    Public Const UploadBucket As String = "wrestle-plus-upload-storage"
    Public Shared Client As AmazonS3Client

    Public Shared Sub Reset()
        AWSFunctions.S3Config = New AmazonS3Config With {.ServiceURL = "http://127.0.0.1:4566", .ForcePathStyle = True}
        Client = New AmazonS3Client("test", "test", AWSFunctions.S3Config)
        ' moto forgets every bucket and object.
        Using Web As New Net.WebClient()
            Web.UploadString(AWSFunctions.S3Config.ServiceURL & "/moto-api/reset", "")
        End Using
        For Each Bucket In {ToolBucket, UploadBucket}
            Client.PutBucket(Bucket)
        Next
    End Sub

    Public Shared Sub Put(Bucket As String, Key As String, Data As Byte())
        Client.PutObject(New PutObjectRequest With {.BucketName = Bucket, .Key = Key, .InputStream = New MemoryStream(Data)})
    End Sub

    Public Shared Function Keys(Bucket As String) As String()
        Return Client.ListObjects(Bucket).S3Objects.Select(Function(Item) Item.Key).ToArray()
    End Function

    ''' <summary>Starts the worker, reporting progress, and pumps messages until Finished says so.</summary>
    Public Shared Sub Run(Worker As BackgroundWorker, Argument As Object, Finished As Func(Of Boolean))
        Worker.WorkerReportsProgress = True
        Worker.RunWorkerAsync(Argument)
        Dim Deadline As Date = Date.Now.AddMinutes(1)
        Do Until Finished()
            If Date.Now > Deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub
End Class
