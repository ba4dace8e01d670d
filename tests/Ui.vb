Imports System.Reflection

' Test helpers: the add-in's engine that records what it is sent, and a driver for the dialogs
' and the blocking message boxes that the code shows.
Friend Class RecordingEngine
    Implements XDMessaging.IXDBroadcaster

    Public ReadOnly Sent As New List(Of String)

    Public Sub SendToChannel(channelName As String, message As String) Implements XDMessaging.IXDBroadcaster.SendToChannel
        Sent.Add(channelName & ": " & message)
    End Sub
End Class

Friend Module Ui
    ''' <summary>
    ''' Runs action while a WinForms timer (it ticks inside modal loops) answers every message box
    ''' with OK, recording its text; drive runs once form has been shown. After 30 s it closes every
    ''' form. Returns the texts of the boxes answered.
    ''' </summary>
    Public Function Run(action As Action, Optional form As Form = Nothing, Optional drive As Action = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim seen As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        Dim deadline = Now.AddSeconds(30)
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                    ' A job that never ends its dialog fails the test instead of hanging it.
                    If Now > deadline Then f.Close()
                    If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso seen.Add(f) Then
                        messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.DialogResult = DialogResult.OK
                    End If
                Next
            End Sub
        If form IsNot Nothing Then AddHandler form.Shown, Sub() form.BeginInvoke(drive)
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
            ' Mono leaves message boxes to the finalizer, which can run after their owner's fonts
            ' are gone and end the process.
            For Each box In seen
                box.Dispose()
            Next
        End Try
        Return messages
    End Function

    Public Sub ForgetSetting(section As String, key As String)
        Try
            DeleteSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), section, key)
        Catch
        End Try
    End Sub
End Module
