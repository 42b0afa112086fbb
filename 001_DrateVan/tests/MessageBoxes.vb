Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Message boxes are real WinForms dialogs that block until closed. A background thread closes
''' each one that opens and keeps its text, so a test can check what the user was told.
''' </summary>
Public Class MessageBoxes
    Private Shared ReadOnly Shown As New List(Of String)
    Private Shared Closer As Thread
    ''' <summary>Called with each box's text while the box is still open.</summary>
    Public Shared WhenShown As Action(Of String)

    ''' <summary>Starts the closer if needed and forgets the texts seen so far.</summary>
    Public Shared Sub Clear()
        SyncLock Shown
            Shown.Clear()
            WhenShown = Nothing
            If Closer Is Nothing Then
                Closer = New Thread(AddressOf CloseEach) With {.IsBackground = True}
                Closer.Start()
            End If
        End SyncLock
    End Sub

    ''' <summary>The texts of the boxes closed since the last Clear, in order.</summary>
    Public Shared Function Texts() As List(Of String)
        SyncLock Shown
            Return New List(Of String)(Shown)
        End SyncLock
    End Function

    Private Shared Sub CloseEach()
        Dim Handled As New HashSet(Of Form)
        Do
            Thread.Sleep(50)
            Dim Forms As Form()
            Try
                Forms = Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As Exception
                Continue Do
            End Try
            For Each Box In Forms
                If Box.GetType().Name <> "MessageBoxForm" OrElse Not Box.IsHandleCreated OrElse Not Handled.Add(Box) Then Continue For
                Dim TextField As FieldInfo = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim Text As String = CStr(TextField.GetValue(Box))
                SyncLock Shown
                    Shown.Add(Text)
                End SyncLock
                WhenShown?.Invoke(Text)
                Box.BeginInvoke(New MethodInvoker(AddressOf Box.Close))
            Next
        Loop
    End Sub
End Class
