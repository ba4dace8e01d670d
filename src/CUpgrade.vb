Imports XDMessaging
Imports System.Management
Imports Microsoft.Win32
Imports SolmeMex.SelleVik.Service
Imports System.IO
Imports Microsoft.Net.BITS
Imports ElnetoShared

Public Class CUpgrade
    Private m_addInName As String
    Private m_addInNewVersion As String

    Public Function IsUpgradeAvailable(addInName As String, addInVersion As String, Optional showProgress As Boolean = False) As String
        On Error GoTo EH
        IsUpgradeAvailable = "No"
        Dim c = New Service
        Dim p As System.Net.IWebProxy
        If IsWebServiceAvailable() Then
            ' With the system proxy off, the proxy is built from the service's own Url; either way
            ' it takes the logged-on user's default credentials.
            If UseSystemProxy() Then
                SetDebugInfo( ,, 602)
                p = System.Net.WebRequest.GetSystemWebProxy
            Else
                SetDebugInfo( ,, 603)
                p = New System.Net.WebProxy(c.Url)
            End If
            SetDebugInfo( ,, 604)
            p.Credentials = System.Net.CredentialCache.DefaultCredentials
            c.Proxy = p
            Dim newAddinVersion As String = c.IsUpgradeAvailable(addInName, addInVersion)
            WriteToLog("IsUpgradeAvailable", "AddIn: " & addInName)
            WriteToLog("IsUpgradeAvailable", "Original version: " & addInVersion)
            WriteToLog("IsUpgradeAvailable", "Show Progress: " & showProgress)
            WriteToLog("IsUpgradeAvailable", "New version available: " & newAddinVersion)
            ' Only the first two characters are tested, so any reply beginning with "No" counts as
            ' no upgrade.
            If Left(newAddinVersion, 2) <> "No" Then
                ' These fields are set only when an upgrade is reported, and they form the key
                ' looked up in CUpgradeFailures.
                m_addInName = addInName
                m_addInNewVersion = newAddinVersion
                If showProgress = False Then
                    Dim uf As New CUpgradeFailures
                    ' The key has the form name:version, the same form CUpgradeFailures stores, so
                    ' a version that failed before is skipped, while a newer version is still
                    ' offered.
                    If uf.UpgradeFailed(m_addInName & ":" & m_addInNewVersion) Then
                        WriteToLog("IsUpgradeAvailable", "Upgrade has failed in the past and will not be tried")
                        IsUpgradeAvailable = "No"
                    Else
                        WriteToLog("IsUpgradeAvailable", "Upgrade has never failed in the past and will be tried")
                        IsUpgradeAvailable = "Yes"
                    End If
                Else
                    IsUpgradeAvailable = newAddinVersion
                End If
            End If
        End If
        WriteToLog("IsUpgradeAvailable", "Upgrade available: " & IsUpgradeAvailable)
        c = Nothing
        Exit Function
EH:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,, "SolmeMex.IsUpgradeAvailable")
    End Function

    ''' <summary>
    ''' Returns the service's reply to the "IsNewUpgradeAvailableEx" message unchanged, so the
    ''' caller must parse it; with no service, or if the call fails, the result is
    ''' "UpgradeAvailable=No".
    ''' </summary>
    Public Function IsNewUpgradeAvailableEx(addInName As String, addInVersion As String) As String
        On Error GoTo EH
        IsNewUpgradeAvailableEx = "UpgradeAvailable=No"
        Dim c = New Service
        Dim p As System.Net.IWebProxy
        If IsWebServiceAvailable() Then
            If UseSystemProxy() Then
                SetDebugInfo( ,, 602)
                p = System.Net.WebRequest.GetSystemWebProxy
            Else
                SetDebugInfo( ,, 603)
                p = New System.Net.WebProxy(c.Url)
            End If
            SetDebugInfo( ,, 604)
            p.Credentials = System.Net.CredentialCache.DefaultCredentials
            c.Proxy = p
            Dim r = c.SendMessage("IsNewUpgradeAvailableEx", addInName, addInVersion)
            WriteToLog("IsNewUpgradeAvailableEx", "AddIn: " & addInName)
            WriteToLog("IsNewUpgradeAvailableEx", "Original version: " & addInVersion)
            WriteToLog("IsNewUpgradeAvailableEx", "New version available: " & r)
            IsNewUpgradeAvailableEx = r
        End If
        WriteToLog("IsNewUpgradeAvailableEx", "Upgrade available: " & IsNewUpgradeAvailableEx)
        c = Nothing
        Exit Function
EH:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,, "SolmeMex.IsNewUpgradeAvailableEx")
    End Function

    ''' <summary>
    ''' Builds the lookup key from the add-in name, the process bitness, the UI culture tag and the
    ''' engine version; for example, "Foo" in a 64-bit process under en-US with "4.2" becomes
    ''' "Foo-64bit-en-US-4.2".
    ''' </summary>
    Public Function UpgradeLocation(addInName As String, engineMajorMinorVersion As String) As String
        On Error GoTo EH
        Dim addinSearch As String = addInName
        ' IntPtr.Size is 8 only in a 64-bit process, so the key follows the bitness of the running
        ' process, not of the OS.
        If IntPtr.Size = 8 Then
            addinSearch = addInName & "-64bit"
        Else
            addinSearch = addInName & "-32bit"
        End If
        addinSearch = addinSearch & "-" & Globalization.CultureInfo.CurrentCulture.IetfLanguageTag
        addinSearch = addinSearch & "-" & engineMajorMinorVersion
        ' An empty string is returned if the service call fails.
        UpgradeLocation = ""
        Dim c = New Service
        WriteToLog("UpgradeLocation", "Looking up upgrade location for: " & addinSearch)
        UpgradeLocation = c.UpgradeLocation(addinSearch)
        WriteToLog("UpgradeLocation", "Upgrade Location: " & UpgradeLocation)
        c = Nothing
        Exit Function
EH:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,, "SolmeMex.UpgradeLocation")
    End Function

    ''' <summary>
    ''' Downloads the installer and the add-in with BITS, waits for the job to finish, asks the user
    ''' to close Outlook, then runs the installer on the downloaded add-in. The download folder from
    ''' YSUtil_GetAppDataFolder is joined directly to file names, so it must end with a path
    ''' separator.
    ''' </summary>
    Public Sub InstallUpdate(theEngine As IXDBroadcaster, addInURL As String, Optional showProgress As Boolean = False)
        On Error GoTo EH
        Dim addinFileName As String = Path.GetFileName(addInURL)
        Dim myDownloadFolder As String = YSUtil_GetAppDataFolder
        WriteToLog("InstallUpgrade", "Download location: " & myDownloadFolder)

        'Start DLL download
        Dim job As BackgroundCopyJob = BackgroundCopyManager.CreateJob("Elneto Software - " & addinFileName)
        'Must download add-in before Installer or Installer could terminate in the middle of downloading/running.
        'Download Installer
        job.Files.Add(My.MySettings.Default.UpgradeInstallerUrl, myDownloadFolder & "UpgradeInstaller.exe")
        'Download the new Add-in
        job.Files.Add(addInURL, myDownloadFolder & addinFileName)
        job.Description = "Updating:" & addinFileName
        ' A new BITS job starts suspended, so Resume is needed before any transfer happens.
        job.Resume()
        Dim JobComplete As Boolean = False
        ' There is no timeout: the loop only ends when the job reaches Acknowledged or Cancelled,
        ' so a job that stays in a transient state keeps this thread polling every 200 ms.
        Do While Not JobComplete
            Select Case job.State
                Case BackgroundCopyJobState.Error
                    ' Cancelling an errored job moves it to Cancelled, which ends the loop on the
                    ' next pass and triggers the exception below.
                    job.Cancel()
                Case BackgroundCopyJobState.Transferred
                    ' BITS keeps downloaded files under temporary names until Complete is called,
                    ' and Complete then moves the job to Acknowledged.
                    job.Complete()
                Case BackgroundCopyJobState.Acknowledged, BackgroundCopyJobState.Cancelled
                    JobComplete = True
                Case Else
                    System.Threading.Thread.Sleep(200)
            End Select
        Loop
        ' The exception is caught by EH, which reports it with the add-in URL.
        If job.State = BackgroundCopyJobState.Cancelled Then Throw New IOException("The download did not complete.")
        'While the installer is running any activity to Outlook will cause a crash
        'Send a message to Outlook to cause it to exit and notify the user to close Outlook

        Dim msgResult = MsgBox("A new version of the add-in has been downloaded from " & addInURL & " to " & myDownloadFolder & " and is now ready to be installed." & vbLf & vbLf &
                               " Please close Outlook now, then click Ok to install it or Cancel to stay at your current version.", MsgBoxStyle.OkCancel + MsgBoxStyle.MsgBoxSetForeground, "Elneto Software Installer")
        ' On Cancel nothing is installed, but the downloaded files stay in the download folder.
        If msgResult = MsgBoxResult.Ok Then
            'Let Outlook close before starting the installer
            theEngine.SendToChannel("OutlookCommand", "8engine; ExitOutlook")
            ' The installer is given the downloaded add-in path, and because ExecuteInstaller
            ' waits for it, this call blocks until the installer exits.
            If ExecuteInstaller(myDownloadFolder & addinFileName) Then
                'Installer started
                Exit Sub
            End If
            MsgBox("Error: The installer could not start " & myDownloadFolder & addinFileName & ".  It will have to be started manually.", MsgBoxStyle.OkOnly, "Elneto Software Installer")
        End If
        Exit Sub
EH:
        YSUtil_MsgBox("Error occurred processing " & addInURL & ".  Reason: " & Err.Description,, "SolmeMex.InstallUpdates")
    End Sub

    ''' <summary>
    ''' Expects UpgradeInstaller.exe at the same folder InstallUpdate downloaded it to, and quotes
    ''' the add-in path so that spaces survive as one argument.
    ''' </summary>
    Private Function ExecuteInstaller(myDownloadLocation As String) As Boolean
        Dim qts As String = Chr(34)
        On Error GoTo EH
        ExecuteInstaller = False
        Dim installerLocation As String = YSUtil_GetAppDataFolder() & "UpgradeInstaller.exe"
        WriteToLog("ExecuteInstaller", "Starting '" & installerLocation & " " & myDownloadLocation)
        Dim commandline As String = qts & myDownloadLocation & qts
        ' Hidden is False and Wait is True, so True means the installer started and has already
        ' exited.
        If (ProcessStart(installerLocation, commandline, False, True)) Then
            ExecuteInstaller = True
        End If
        Exit Function
EH:
        YSUtil_MsgBox("Error occurred starting installer at " & myDownloadLocation & ".  Reason: " & Err.Description,, "SolmeMex.ExecuteInstaller")
    End Function

    ''' <summary>
    ''' Runs fn through the shell, with its own folder as the working directory, and returns False
    ''' only if starting or waiting throws; ErrorDialog lets Windows show its own dialog when the
    ''' file cannot be opened.
    ''' </summary>
    Private Function ProcessStart(ByRef fn As String, ByRef commandline As String, ByRef Hidden As Boolean, Wait As Boolean) As Boolean
        Dim PathOnly As String = String.Empty
        Dim PathName As String = String.Empty
        Dim P As New Process

        Call PathParsing(fn, PathOnly, PathName)

        Try
            If Hidden Then
                P.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            End If
            P.StartInfo.FileName = fn
            P.StartInfo.UseShellExecute = True
            P.StartInfo.ErrorDialog = True
            P.StartInfo.Arguments = commandline
            P.StartInfo.WorkingDirectory = PathOnly
            P.Start()
            If Wait Then P.WaitForExit()
        Catch ex As Exception
            YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,, "SolmeMex.ProcessStart")
            P.Dispose()
            Return False
        End Try
        P.Dispose()
        Return True
    End Function

    '     PathParsing()
    '
    ' inputs:
    '    ByRef Path as string        : full file path name
    ' outputs:
    '    ByRef strPath as string     : Path portion of "Path"
    '    ByRef strName as string   : File Name portion of "Path"
    Public Function PathParsing(ByRef Path As String, ByRef strPath As String, ByRef strName As String) As Boolean
        ' break a string into a directory path and file name
        Dim i As Integer
        ' If no separator is found, the loop ends with i at -1, so strPath becomes "" and strName
        ' the whole string; an empty Path also leaves i at -1.
        For i = Path.Length - 1 To 0 Step -1
            If Path.Substring(i, 1) = "/" Or Path.Substring(i, 1) = "\" Then
                Exit For
            End If
        Next i
        ' For "C:\App\Setup.exe" the last backslash is at index 6, giving strPath "C:\App\"
        ' (separator kept) and strName "Setup.exe"; a path ending in a separator gives strName "".
        strPath = Path.Substring(0, i + 1)
        Try
            strName = Path.Substring(i + 1)
        Catch ex As Exception
            strName = ""
        End Try
        Return True
    End Function
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        ' Each message creates a new CLog and tags it with the source "Registration.CUpgrade".
        Dim log As CLog = New CLog
        log.SaveMessage("Registration.CUpgrade", functionName, msg, False)
        log = Nothing
    End Sub
End Class
