' Stand-in for Microsoft.Net.BITS, the wrapper of the Windows download service (BITS): a job really
' downloads its files (http and file URLs) on a background thread and keeps the byte counts.
Imports System.Net
Imports System.Threading

Namespace Microsoft.Net.BITS

    Public Enum BackgroundCopyJobState
        Queued
        Connecting
        Transferring
        Suspended
        [Error]
        TransientError
        Transferred
        Acknowledged
        Cancelled
    End Enum

    Public Enum BackgroundCopyJobPriority
        Foreground
        High
        Normal
        Low
    End Enum

    Public Class BackgroundCopyJobEventArgs
        Inherits EventArgs

        Public ReadOnly Property Job As BackgroundCopyJob

        Public Sub New(job As BackgroundCopyJob)
            Me.Job = job
        End Sub
    End Class

    Public Class BackgroundCopyManager
        Public Shared Function CreateJob(displayName As String) As BackgroundCopyJob
            Return New BackgroundCopyJob(displayName)
        End Function
    End Class

    Public Class BackgroundCopyProgress
        Public Property BytesTransferred As Long
        Public Property BytesTotal As Long
    End Class

    Public Class BackgroundCopyFileCollection
        Friend ReadOnly Files As New List(Of KeyValuePair(Of String, String))

        Public Sub Add(remoteUrl As String, localPath As String)
            Files.Add(New KeyValuePair(Of String, String)(remoteUrl, localPath))
        End Sub
    End Class

    Public Class BackgroundCopyJob
        Public Property DisplayName As String
        Public Property Description As String
        Public Property Priority As BackgroundCopyJobPriority = BackgroundCopyJobPriority.Normal
        ''' <summary>
        ''' MinimumRetryDelay and NoProgressTimeout are stored but never read in this stub, which
        ''' makes one attempt per file, whereas BITS retries a transient error after the minimum
        ''' retry delay until the no-progress timeout runs out.
        ''' </summary>
        Public Property MinimumRetryDelay As Integer
        Public Property NoProgressTimeout As Integer
        Public ReadOnly Property Files As New BackgroundCopyFileCollection
        Public ReadOnly Property Progress As New BackgroundCopyProgress
        Public Property State As BackgroundCopyJobState = BackgroundCopyJobState.Suspended

        Public Event Completed(sender As Object, e As BackgroundCopyJobEventArgs)
        Public Event [Error](sender As Object, e As ErrorEventArgs)

        Private ReadOnly m_finished As New HashSet(Of String)

        ' The events are raised on the thread that called Resume when it has a message loop.
        Private m_context As SynchronizationContext

        Friend Sub New(displayName As String)
            Me.DisplayName = displayName
        End Sub

        Public Sub [Resume]()
            If State <> BackgroundCopyJobState.Suspended Then Exit Sub
            State = BackgroundCopyJobState.Queued
            m_context = If(SynchronizationContext.Current, New SynchronizationContext)
            Dim t As New Thread(AddressOf Transfer) With {.IsBackground = True}
            t.Start()
        End Sub

        ' Every file is tried in turn; a file that fails leaves the others, and the job ends in
        ' Error with the first failure, keeping the files that did arrive.
        Private Sub Transfer()
            Dim failure As Exception = Nothing
            State = BackgroundCopyJobState.Connecting
            For Each f In Files.Files
                Try
                    Using response = WebRequest.Create(f.Key).GetResponse(), input = response.GetResponseStream()
                        If response.ContentLength > 0 Then Progress.BytesTotal += response.ContentLength
                        State = BackgroundCopyJobState.Transferring
                        Using output = File.Create(f.Value)
                            Dim buffer(8191) As Byte
                            Dim n = input.Read(buffer, 0, buffer.Length)
                            Do While n > 0 And State = BackgroundCopyJobState.Transferring
                                output.Write(buffer, 0, n)
                                Progress.BytesTransferred += n
                                n = input.Read(buffer, 0, buffer.Length)
                            Loop
                        End Using
                        If State = BackgroundCopyJobState.Transferring Then m_finished.Add(f.Value)
                    End Using
                Catch ex As Exception
                    If failure Is Nothing Then failure = ex
                End Try
                If State = BackgroundCopyJobState.Cancelled Then Exit Sub
            Next
            If failure IsNot Nothing Then
                State = BackgroundCopyJobState.Error
                m_context.Send(Sub() RaiseEvent [Error](Me, New ErrorEventArgs(failure)), Nothing)
            Else
                State = BackgroundCopyJobState.Transferred
                m_context.Send(Sub() RaiseEvent Completed(Me, New BackgroundCopyJobEventArgs(Me)), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Only sets the state in this stub: files are written straight to their local paths while
        ''' transferring, whereas BITS keeps them in temporary files and moves them into place when
        ''' the job is completed.
        ''' </summary>
        Public Sub Complete()
            State = BackgroundCopyJobState.Acknowledged
        End Sub

        Public Sub Cancel()
            State = BackgroundCopyJobState.Cancelled
            For Each f In Files.Files
                If Not m_finished.Contains(f.Value) AndAlso File.Exists(f.Value) Then File.Delete(f.Value)
            Next
        End Sub
    End Class
End Namespace
