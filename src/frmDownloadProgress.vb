Imports Microsoft.Net.BITS
Imports ElnetoShared.CYSUtil
Public Class frmDownloadProgress
    Private m_broadcast As XDMessaging.IXDBroadcaster
    ''' <summary>
    ''' Declared WithEvents so the Completed and Error handlers below are wired to whichever job is
    ''' assigned through DownloadJob.
    ''' </summary>
    Private WithEvents m_downloadJob As BackgroundCopyJob
    Private m_downloadLocation As String

    ''' <summary>
    ''' The Engine is the Broadcaster
    ''' </summary>
    Public Property Engine() As XDMessaging.IXDBroadcaster
        Get
            Return m_broadcast
        End Get
        Set(ByVal value As XDMessaging.IXDBroadcaster)
            m_broadcast = value
        End Set
    End Property

    ''' <summary>
    ''' The DownloadLocation is the location on the workstation (filesystem) where the new baseline
    ''' package is going to reside.
    ''' </summary>
    Public Property DownloadLocation() As String
        Get
            Return m_downloadLocation
        End Get
        Set(ByVal value As String)
            m_downloadLocation = value
        End Set
    End Property

    ''' <summary>
    ''' The DownloadJob is a Microsoft.Net.BITS BackgroundCopyJob.
    ''' </summary>
    Public Property DownloadJob() As BackgroundCopyJob
        Get
            Return m_downloadJob
        End Get
        Set(ByVal value As BackgroundCopyJob)
            m_downloadJob = value
        End Set
    End Property

    Private Sub frmDownloadProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        YSUtil_SetTheme(Me)

        ' The form does nothing on load unless DownloadJob was assigned before it was shown, and
        ' Engine and DownloadLocation are read later by the click and log code.
        If Not m_downloadJob Is Nothing Then
            ' Initialize the progress bar.
            btnInstall.Enabled = False
            btnCancel.Enabled = True
            Me.lblDownloadProgress.Text = "Downloading " & m_downloadJob.DisplayName
            ProgressBar1.Maximum = 100
            ProgressBar1.Minimum = 0

            ' Begin the download.
            m_downloadJob.Priority = BackgroundCopyJobPriority.Foreground
            m_downloadJob.MinimumRetryDelay = 10 ' 10 second wait before retry
            m_downloadJob.NoProgressTimeout = 60 ' 60 second wait before disconnect

            ' Resume starts or continues the transfer; the timer below then polls its progress.
            m_downloadJob.Resume()

            ' Polls the job once per second rather than relying only on job events to move the
            ' bar.
            Timer1.Interval = 1000
            Timer1.Enabled = True
            Timer1.Start()

            WriteToLog("Load", "Starting download to location: " & m_downloadLocation)
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error GoTo ErrorHandler
        ' Percent done is bytes transferred over total bytes, scaled to the 0–100 bar range, e.g.
        ' 512 of 2048 bytes gives 0.25 * 100 = 25.
        ProgressBar1.Value = CInt((m_downloadJob.Progress.BytesTransferred / m_downloadJob.Progress.BytesTotal) * 100)
        ProgressBar1.Refresh()
        ' Lets the form repaint and handle clicks between polls.
        System.Windows.Forms.Application.DoEvents()

        ' Once every byte has arrived the polling stops, and Complete hands the files over from
        ' the job.
        If m_downloadJob.State = BackgroundCopyJobState.Transferred Then
            Timer1.Stop()
            m_downloadJob.Complete()
        End If

        Exit Sub

ErrorHandler:
        Dim msg As String = String.Concat("Error occurred.  Reason: ", Err.Description)
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SolmeMex.TimerTick")
    End Sub

    ''' <summary>
    ''' Also reached when the job raises Completed, so it may run after the timer has already called
    ''' Complete.
    ''' </summary>
    Private Sub m_downloadJob_Completed(ByVal sender As Object, ByVal args As Microsoft.Net.BITS.BackgroundCopyJobEventArgs) Handles m_downloadJob.Completed
        On Error GoTo ErrorHandler

        Timer1.Stop()
        btnCancel.Enabled = False
        btnInstall.Enabled = True

        ' Take ownership of the downloaded files.
        If m_downloadJob.State = BackgroundCopyJobState.Transferred Then
            m_downloadJob.Complete()
        End If

        Me.lblDownloadProgress.Text = "Download complete.  Click Install to continue..."
        ProgressBar1.Value = ProgressBar1.Maximum
        ProgressBar1.Refresh()
        WriteToLog("Complete", "Completed download to: " & m_downloadLocation)

        Exit Sub

ErrorHandler:
        Dim msg As String = String.Concat("Error occurred.  Reason: ", Err.Description)
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SolmeMex.DownloadJob.Complete")
    End Sub

    Private Sub m_downloadJob_Error(ByVal sender As Object, ByVal e As System.IO.ErrorEventArgs) Handles m_downloadJob.Error
        On Error GoTo ErrorHandler
        ' lineNumber is a progress marker (2, 4, 6, 8) that the error handler reports to show how
        ' far this routine got before failing.
        Dim lineNumber As Long = 2
        Timer1.Stop()

        ' Delete the job.
        m_downloadJob.Cancel()

        WriteToLog("Error", "Error downloading to: " & m_downloadLocation)

        lineNumber = 4
        ' Change the buttons.
        btnCancel.Enabled = False
        btnInstall.Enabled = True
        ' Renaming the button to "E&xit" makes btnInstall_Click skip the installer and just close
        ' the form.
        btnInstall.Text = "E&xit"
        lineNumber = 6

        Dim exinner As System.Exception
        ' The inner exception is often the more specific cause, so both messages are logged and
        ' shown when it exists.
        exinner = e.GetException.InnerException

        If exinner Is Nothing = False Then
            WriteToLog("Error", "Error occurred.  Exception: " & e.GetException.Message)
            WriteToLog("Error", "Error occurred.  InnerException: " & exinner.Message)
            lblDownloadProgress.Text = "Error occurred during download.  Reason: " & e.GetException.Message & " (" & exinner.Message & ")"
        Else
            WriteToLog("Error", "Error occurred.  Exception: " & e.GetException.Message)
            lblDownloadProgress.Text = "Error occurred while downloading: " & e.GetException.Message
        End If
        lineNumber = 8

        Me.Refresh()
        Exit Sub

ErrorHandler:
        Dim msg As String = String.Concat("Error occurred at line", lineNumber, ".  Reason: ", Err.Description)
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SolmeMex.DownloadJob.Error")
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Timer1.Stop()

        ' The job may already have been cancelled by the Error handler, so Cancel is only called
        ' when it is in another state.
        If m_downloadJob.State <> BackgroundCopyJobState.Cancelled Then
            m_downloadJob.Cancel()
        End If

        Me.lblDownloadProgress.Text = "Download cancelled."
        ProgressBar1.Value = 0
        Me.Refresh()
        WriteToLog("Cancel.Click", "Cancel called")
    End Sub

    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        On Error GoTo ErrorHandler

        Timer1.Stop()

        ' The "E&xit" caption set after a download error is the signal that there is nothing to
        ' install.
        If btnInstall.Text <> "E&xit" Then
            If ExecuteInstaller(m_downloadLocation) = True Then
                WriteToLog("btnInstall_Click", "Outlook is restarting...")
                ' Asks the other side of the broadcaster to exit Outlook after the installer
                ' starts; this needs Engine to have been assigned.
                m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookSendMessageToModule & "ExitOutlook")
            Else
                MsgBox("Error: The installer could not start " & m_downloadLocation & ".  It will have to be started manually.",, "Elneto Software Installer")
            End If
        End If

        ' The form closes whether the installer started, failed to start, or was skipped.
        Me.Close()
        Exit Sub

ErrorHandler:
        Dim msg As String = String.Concat("Error occurred.  Reason: ", Err.Description)
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SolmeMex.InstallClick")
    End Sub

    Private Function ExecuteInstaller(ByVal myDownloadLocation As String) As Boolean
        On Error GoTo ErrorHandler

        ' The upgrade installer is expected in the same directory as the running application.
        Dim installerLocation As String = String.Concat(My.Application.Info.DirectoryPath, System.IO.Path.DirectorySeparatorChar, "UpgradeInstaller.exe")
        WriteToLog("ExecuteInstaller", "Starting '" & installerLocation & " " & myDownloadLocation)

        Dim pProcess As Process
        ' The download path is wrapped in quotes so a path containing spaces reaches the installer
        ' as one argument.
        pProcess = System.Diagnostics.Process.Start(installerLocation, """" & myDownloadLocation & """")
        ' Only the local process handle is released; the started installer keeps running on its
        ' own.
        If pProcess IsNot Nothing Then pProcess.Dispose()
        ' The function returns False only through the error handler, when Process.Start raises an
        ' error.
        ExecuteInstaller = True
        Exit Function

ErrorHandler:
        Dim VbErrorDescription As String = Err.Description
        YSUtil_MsgBox("Error occurred starting installer at " & myDownloadLocation & ".  Reason: " & VbErrorDescription, MsgBoxResult.Ok, "SolmeMex.ExecuteInstaller")
        MsgBox("Error occurred starting installer at " & myDownloadLocation & ".  Reason: " & VbErrorDescription,, "SolmeMex.ExecuteInstaller")
        Return False
    End Function

    ''' <summary>
    ''' Each call creates its own log object and tags the entry with this form's fixed source name
    ''' plus the calling routine's name.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim log As New ElnetoShared.CLog
        log.SaveMessage("Registration.frmDownloadProgress", functionName, msg, False)
        log = Nothing
    End Sub
End Class
