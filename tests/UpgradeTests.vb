' Upgrade checks, downloads and the installer, against the catalogue of the licensing-service
' stand-in (SampleAddIn 2.1.0, OtherAddIn 1.0.0).
Public Class UpgradeTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so recorded upgrade failures are cleared before
    ''' every test and the installer URL points at the local service.
    ''' </summary>
    Public Sub New()
        Ui.ForgetSetting("SelleVik", "UpgradeFailures")
        ' The installer is served by the licensing-service stand-in.
        Global.SolmeMex.My.MySettings.Default("UpgradeInstallerUrl") = "http://localhost:8080/Downloads/UpgradeInstaller.exe"
    End Sub

    <Fact>
    Public Sub AnOlderVersionFindsTheCataloguesUpgradeAndItsLocation()
        Ui.Run(Sub()
                   Dim upgrade As New CUpgrade
                   ' IsUpgradeAvailable answers "Yes" or "No", or the catalogue version when its
                   ' third argument is True; IsNewUpgradeAvailableEx packs both into one
                   ' "key=value;" text.
                   Assert.Equal("Yes", upgrade.IsUpgradeAvailable("SampleAddIn", "1.0.0"))
                   Assert.Equal("2.1.0", upgrade.IsUpgradeAvailable("SampleAddIn", "1.0.0", True))
                   Assert.Equal("UpgradeAvailable=Yes;Version=2.1.0", upgrade.IsNewUpgradeAvailableEx("SampleAddIn", "1.0.0"))
                   Assert.Equal("http://localhost:8080/Downloads/SampleAddIn-Setup.msi", upgrade.UpgradeLocation("SampleAddIn", "16.0"))
               End Sub)
    End Sub

    <Fact>
    Public Sub AVersionThatIsNotOlderHasNoUpgrade()
        Ui.Run(Sub()
                   Dim upgrade As New CUpgrade
                   Assert.Equal("No", upgrade.IsUpgradeAvailable("SampleAddIn", "2.1.0"))
                   ' When no upgrade is offered, the Ex text drops the Version part, and an add-in
                   ' missing from the catalogue has an empty location.
                   Assert.Equal("UpgradeAvailable=No", upgrade.IsNewUpgradeAvailableEx("SampleAddIn", "3.0.0"))
                   Assert.Equal("", upgrade.UpgradeLocation("UnknownAddIn", "16.0"))
               End Sub)
    End Sub

    <Fact>
    Public Sub AnUpgradeThatFailedBeforeIsNotOfferedAgain()
        Ui.Run(Sub()
                   Dim failures As New CUpgradeFailures
                   ' Add persists: fresh CUpgradeFailures instances see it. Matching is on the
                   ' exact "name:version", so 1.0.1 is not marked as failed, and the failed
                   ' upgrade turns "Yes" into "No" while the version query still reports 1.0.0.
                   failures.Add("OtherAddIn:1.0.0")
                   Assert.True(New CUpgradeFailures().UpgradeFailed("OtherAddIn:1.0.0"))
                   Assert.False(New CUpgradeFailures().UpgradeFailed("OtherAddIn:1.0.1"))
                   Assert.Equal("No", New CUpgrade().IsUpgradeAvailable("OtherAddIn", "0.9.0"))
                   Assert.Equal("1.0.0", New CUpgrade().IsUpgradeAvailable("OtherAddIn", "0.9.0", True))
               End Sub)
    End Sub

    <Fact>
    Public Sub PathParsingSplitsFolderAndFileName()
        Dim upgrade As New CUpgrade
        Dim folder As String = Nothing, name As String = Nothing
        ' The split falls after the last separator, either / or \, which stays on the folder; a
        ' bare file name gives an empty folder.
        upgrade.PathParsing("/opt/add-in/UpgradeInstaller.exe", folder, name)
        Assert.Equal({"/opt/add-in/", "UpgradeInstaller.exe"}, {folder, name})
        upgrade.PathParsing("C:\Add-in\Setup.msi", folder, name)
        Assert.Equal({"C:\Add-in\", "Setup.msi"}, {folder, name})
        upgrade.PathParsing("Setup.msi", folder, name)
        Assert.Equal({"", "Setup.msi"}, {folder, name})
    End Sub

    <Fact>
    Public Sub ADownloadJobShowsProgressToCompletion()
        Dim target = IO.Path.Combine(IO.Path.GetTempPath(), "SolmeMex-download.msi")
        ' Deleting the target first keeps a file left by an earlier run from passing the byte
        ' comparison.
        IO.File.Delete(target)
        Dim label As String = Nothing
        Dim form = ShowDownload("http://localhost:8080/Downloads/SampleAddIn-Setup.msi", target, New RecordingEngine,
                                Sub(ended)
                                    label = ended.lblDownloadProgress.Text
                                    ended.Close()
                                End Sub)
        Assert.Equal("Download complete.  Click Install to continue...", label)
        ' On completion the progress bar sits at its Maximum, and the bytes match the copy served
        ' from the Downloads folder beside the test binaries.
        Assert.Equal(form.ProgressBar1.Maximum, form.ProgressBar1.Value)
        Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Downloads", "SampleAddIn-Setup.msi")), IO.File.ReadAllBytes(target))
    End Sub

    <Fact>
    Public Sub AFailedDownloadGivesTheReasonAndInstallTurnsIntoExit()
        Dim engine As New RecordingEngine
        Dim label As String = Nothing, button As String = Nothing
        ' A 404 leaves the reason in the label and turns btnInstall into an Exit button, where the
        ' ampersand marks the access key; clicking it is the last thing the callback does.
        Dim form = ShowDownload("http://localhost:8080/Downloads/NoSuchFile.msi", IO.Path.Combine(IO.Path.GetTempPath(), "NoSuchFile.msi"), engine,
                                Sub(ended)
                                    label = ended.lblDownloadProgress.Text
                                    button = ended.btnInstall.Text
                                    ended.btnInstall.PerformClick()
                                End Sub)
        Assert.Equal("Error occurred while downloading: The remote server returned an error: (404) Not Found.", label)
        Assert.Equal("E&xit", button)
        ' Exit closes the form without starting the installer; the job is cancelled.
        Assert.Empty(engine.Sent)
        ' The job is read from the returned form after the dialog has closed.
        Assert.Equal(Microsoft.Net.BITS.BackgroundCopyJobState.Cancelled, form.DownloadJob.State)
    End Sub

    <Fact>
    Public Sub InstallUpdateDownloadsTheAddInAndStartsTheInstaller()
        Dim engine As New RecordingEngine
        ' The app data folder ends in a separator, as the concatenation shows; both files are
        ' deleted so their presence afterwards proves the downloads.
        Dim folder = ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder()
        IO.File.Delete(folder & "SampleAddIn-Setup.msi")
        IO.File.Delete(folder & "UpgradeInstaller.exe")
        ' Call is needed to invoke a method on a New expression as a statement.
        Dim messages = Ui.Run(Sub() Call New CUpgrade().InstallUpdate(engine, "http://localhost:8080/Downloads/SampleAddIn-Setup.msi"))
        Assert.True(IO.File.Exists(folder & "SampleAddIn-Setup.msi"))
        ' The single engine message asks Outlook to exit before the installer runs.
        Assert.Equal("OutlookCommand: 8engine; ExitOutlook", Assert.Single(engine.Sent))
        ' The only box is the one that asks to install; a failed start would show more.
        Assert.StartsWith("A new version of the add-in has been downloaded", Assert.Single(messages))
        ' The installer that runs is the one just downloaded beside the add-in.
        Dim started = IO.File.ReadAllLines(folder & "log.txt").Last(Function(line) line.Contains("CUpgrade.ExecuteInstaller"))
        Assert.EndsWith("Starting '" & folder & "UpgradeInstaller.exe " & folder & "SampleAddIn-Setup.msi", started)

        ' A download that fails is reported, and nothing is installed.
        engine.Sent.Clear()
        messages = Ui.Run(Sub() Call New CUpgrade().InstallUpdate(engine, "http://localhost:8080/Downloads/NoSuchFile.msi"))
        ' The failed download gives one box with the URL and the reason, and no exit request
        ' reaches the engine.
        Assert.Equal("Error occurred processing http://localhost:8080/Downloads/NoSuchFile.msi.  Reason: The download did not complete.", Assert.Single(messages))
        Assert.Empty(engine.Sent)
    End Sub

    ''' <summary>
    ''' Shows a BITS job that downloads url to target in frmDownloadProgress, as the example does;
    ''' ended runs on the form once its Install button is enabled.
    ''' </summary>
    Private Shared Function ShowDownload(url As String, target As String, engine As RecordingEngine, ended As Action(Of frmDownloadProgress)) As frmDownloadProgress
        ' The job is named after the target's file name and holds one file, from url to target.
        Dim job = Microsoft.Net.BITS.BackgroundCopyManager.CreateJob(IO.Path.GetFileName(target))
        job.Files.Add(url, target)
        Dim form As New frmDownloadProgress With {.DownloadJob = job, .DownloadLocation = target, .Engine = engine}
        ' Once btnInstall is enabled, which the test takes as the end of the job, the timer stops
        ' itself and hands the form to ended; ended must close the form so that ShowDialog
        ' returns.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   If form.btnInstall.Enabled Then
                                       timer.Stop()
                                       ended(form)
                                   End If
                               End Sub
        timer.Start()
        ' Ui.Run answers any boxes during the download and closes every form after 30 s.
        Ui.Run(Sub() form.ShowDialog())
        timer.Dispose()
        ' The form is returned closed, so the caller can still read its progress bar and job.
        Return form
    End Function
End Class
