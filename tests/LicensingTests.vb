' Trial licensing and activation, against the licensing-service stand-in (which refuses every
' trial and activation) started by the test command.
Public Class LicensingTests
    ''' <summary>
    ''' Shared by the tests that build a CActivation or the trial and activation forms; NewTrialForm
    ''' reads both, so a change here moves every one of those tests to another settings section or
    ''' id.
    ''' </summary>
    Private Const Section As String = "SampleAddIn"
    Private Const AddInId As Integer = 1

    <Fact>
    Public Sub EncryptThenDecryptGivesTheTextBack()
        ' The round trip runs inside Ui.Run so that any box Encrypt or Decrypt raises is answered
        ' instead of blocking; checking that the encrypted text differs proves Encrypt does more
        ' than hand its input back.
        Dim c As New CEncryption With {.Section = "Tests"}
        Ui.Run(Sub()
                   Dim encrypted = c.Encrypt("01:1:12/1/2026")
                   Assert.NotEqual("01:1:12/1/2026", encrypted)
                   Assert.Equal("01:1:12/1/2026", c.Decrypt(encrypted))
               End Sub)
    End Sub

    <Fact>
    Public Sub DecryptReadsX64AndD3STexts()
        Dim c As New CEncryption With {.Section = "Tests"}
        ' Both prefixed texts carry this same Base64 payload, so the only thing that differs
        ' between the two calls is which prefix Decrypt dispatches on.
        Dim base64 = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("abc:Valid"))
        ' X64 text reads at once; D3S text ends, under Mono, in the same fallback after an error box.
        Assert.Empty(Ui.Run(Sub() Assert.Equal("abc:Valid", c.Decrypt("X64" & base64))))
        Ui.Run(Sub() Assert.Equal("abc:Valid", c.Decrypt("D3S" & base64)))
    End Sub

    <Fact>
    Public Sub TheRunningServiceIsAvailable()
        ' The availability probe runs inside Ui.Run so any box it raises is answered, while
        ' UseSystemProxy is checked on the test thread with no driver.
        Ui.Run(Sub() Assert.True(IsWebServiceAvailable()))
        ' No proxy is set here, so the system proxy's probe is the one that answers.
        Assert.True(UseSystemProxy())
    End Sub

    <Fact>
    Public Sub AFingerprintChangesWithTheAddInId()
        ' GetClientUniqueId returns encrypted text that a CEncryption with Section "CKey"
        ' decrypts; for id 1 the plain fingerprint ends in ":011", and for id 2 only its last
        ' character changes, so "...:011" becomes "...:012".
        Dim key As New CKey
        Dim c As New CEncryption With {.Section = "CKey"}
        Ui.Run(Sub()
                   Dim first = c.Decrypt(key.GetClientUniqueId(1))
                   Dim second = c.Decrypt(key.GetClientUniqueId(2))
                   Assert.EndsWith(":011", first)
                   Assert.Equal(first.Remove(first.Length - 1) & "2", second)
               End Sub)
    End Sub

    <Fact>
    Public Sub ANewAddInWhoseTrialIsRefusedIsInTrialModeWithNoDaysLeft()
        Dim activation As CActivation = Nothing
        ' The constructor runs inside Ui.Run because the refused trial can raise boxes; the
        ' assertions run afterwards on the finished object.
        Ui.Run(Sub() activation = New CActivation(Section, AddInId))
        Assert.True(activation.IsInTrialMode())
        Assert.Equal(0, activation.DaysLeftInTrial())
    End Sub

    <Fact>
    Public Sub WithoutTheServiceANewAddInIsOfferedManualTrialActivation()
        Const offline As String = "OfflineAddIn"
        ' IsWebServiceAvailable's cached answer is "not available" for this test only.
        Dim moduleType = GetType(CActivation).Assembly.GetType("SolmeMex.GlobalModule")
        Dim fields = {"m_webServiceAvailable", "m_webServiceAvailableInitialized"}.Select(Function(name) moduleType.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)).ToArray()
        Dim saved = fields.Select(Function(f) f.GetValue(Nothing)).ToArray()
        fields(0).SetValue(Nothing, False)
        fields(1).SetValue(Nothing, True)
        Dim offered As frmManualActivation = Nothing
        Dim answer As Action(Of frmManualActivation) = Nothing
        ' WinForms timers tick inside modal loops, so this one fires while the CActivation
        ' constructor is blocked in the dialog; offered lets answer run once per run and is reset
        ' before the second run.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of frmManualActivation)().FirstOrDefault(Function(f) f.Visible)
                                   If dialog IsNot Nothing AndAlso offered Is Nothing Then
                                       offered = dialog
                                       answer(dialog)
                                   End If
                               End Sub
        timer.Start()
        Try
            ' A code typed and OK is stored where StartTrial reads it; a code that is no license
            ' ends in StartTrial's error box, and the add-in stays in trial mode with no days.
            Ui.ForgetSetting(offline, "ETAC")
            Dim activation As CActivation = Nothing
            Dim title As String = Nothing, code As String = Nothing, fingerprint As String = Nothing
            ' The answer records the dialog's title and the code it shows in txtKey, types a text
            ' that is no license and clicks OK.
            answer = Sub(dialog)
                         title = dialog.Text
                         code = dialog.txtKey.Text
                         dialog.txtLicense.Text = "NOT-A-LICENSE"
                         dialog.cmdOk.PerformClick()
                     End Sub
            Dim messages = Ui.Run(Sub()
                                      activation = New CActivation(offline, 2)
                                      ' The fingerprint is taken with the same id 2, so it can be
                                      ' compared with the code the dialog showed.
                                      fingerprint = New CKey().GetClientUniqueId(2)
                                  End Sub)
            Assert.Equal("OfflineAddIn - Manual Activation", title)
            Assert.Equal(fingerprint, code)
            Assert.Equal("NOT-A-LICENSE", GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), offline, "ETAC"))
            ' Only the opening of the error text is pinned; the rest of the box may vary.
            Assert.Contains(messages, Function(m) m.StartsWith("Error occurred at line 10."))
            Assert.True(activation.IsInTrialMode())
            Assert.Equal(0, activation.DaysLeftInTrial())

            ' Cancel stores nothing.
            Ui.ForgetSetting(offline, "ETAC")
            offered = Nothing
            ' The second run answers by cancelling, and offered proves the dialog was really shown
            ' again.
            answer = Sub(dialog) dialog.cmdCancel.PerformClick()
            Ui.Run(Sub() activation = New CActivation(offline, 2))
            Assert.NotNull(offered)
            ' The default "none" comes back only when no key is stored, which tells an absent key
            ' apart from a stored empty text.
            Assert.Equal("none", GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), offline, "ETAC", "none"))
        Finally
            ' The timer is disposed before the cached fields are restored, so it can no longer
            ' answer dialogs once the real service answer is back.
            timer.Dispose()
            fields(0).SetValue(Nothing, saved(0))
            fields(1).SetValue(Nothing, saved(1))
        End Try
    End Sub

    <Fact>
    Public Sub TheTrialFormLoadsItsStringsAndDays()
        Dim form = NewTrialForm(New RecordingEngine)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is forced to en-US while the form loads, because the assertion on
        ' lblTrialMode relies on the en-US wording; it is reset as soon as ShowDialog returns.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        ' The driver closes the form once it has been shown, and the expired-trial box raised on
        ' closing is among the texts Ui.Run returns.
        Dim messages = Ui.Run(Sub() form.ShowDialog(), form, Sub() form.Close())
        Threading.Thread.CurrentThread.CurrentCulture = culture
        Assert.Equal("Trial Mode Detected - Sample Add-In", form.Text)
        Assert.Equal("You have", form.lblDaysLeft1.Text)
        Assert.Equal("0", form.lblDaysLeft.Text)
        ' In en-US the notice names the add-in.
        Assert.StartsWith("Sample Add-In for Outlook is not free.  It is offered as a trial", form.lblTrialMode.Text)
        ' Closing at 0 days in trial mode tells that the trial has expired.
        Assert.Contains("Your trial has expired.  Please buy the add-in to keep using it.", messages)
    End Sub

    <Fact>
    Public Sub ContinueTrialSendsTheTrialNoticeOnce()
        ' Clearing SentAlready lets the first Continue click send the notice; the second form
        ' shares the engine and sends nothing more, which Assert.Single checks.
        Ui.ForgetSetting("SelleVik", "SentAlready")
        Dim engine As New RecordingEngine
        For i = 1 To 2
            Dim form = NewTrialForm(engine)
            Ui.Run(Sub() form.ShowDialog(), form, Sub() form.cmdContinueTrial.PerformClick())
        Next
        Dim notice = Assert.Single(engine.Sent)
        ' Only the head and the tail of the notice are pinned; the text between them is not
        ' checked.
        Assert.StartsWith("OutlookCommand: 9True; Trials@vendor.example; Trial Started: Sample Add-In; ", notice)
        Assert.EndsWith("Add-In: Sample Add-In" & vbCrLf & vbCrLf & "Thank you,", notice)
    End Sub

    <Fact>
    Public Sub ActivateRefusesAnEmptyOrderIdAndReportsARefusedActivation()
        ' The first click, with an empty order id, gives the first box; after "ORD-1" the refused
        ' activation gives the last; the form is still visible after both, and that is read before
        ' Close.
        Dim form As New frmActivate With {.friendlyName = "Sample Add-In", .Section = Section, .AddInId = AddInId, .Engine = New RecordingEngine}
        Dim stillOpen As Boolean
        Dim messages = Ui.Run(Sub() form.ShowDialog(), form,
                              Sub()
                                  form.cmdActivate.PerformClick()
                                  form.txtOrderId.Text = "ORD-1"
                                  form.cmdActivate.PerformClick()
                                  stillOpen = form.Visible
                                  form.Close()
                              End Sub)
        Assert.Equal("Please enter the order id of your purchase.", messages.First())
        Assert.Equal("Sample Add-In was not activated.", messages.Last())
        Assert.True(stillOpen)
    End Sub

    <Fact>
    Public Sub ManualActivationReturnsTheLicenseOnOkAndNothingOnCancel()
        Dim form = NewManualForm(New RecordingEngine)
        Dim carried As String = Nothing
        AddHandler form.Response, Sub(response, returned) carried = returned
        Dim license As String = Nothing
        ' ShowIt returns the license exactly as typed, while the Response event carries it
        ' trimmed: " LIC-1 " against "LIC-1".
        Ui.Run(Sub() license = form.ShowIt(True), form,
               Sub()
                   form.txtLicense.Text = " LIC-1 "
                   form.cmdOk.PerformClick()
               End Sub)
        Assert.Equal(" LIC-1 ", license)
        Assert.Equal("LIC-1", carried)

        form = NewManualForm(New RecordingEngine)
        Dim cancelForm = form
        Ui.Run(Sub() license = cancelForm.ShowIt(True), cancelForm, Sub() cancelForm.cmdCancel.PerformClick())
        ' Cancel returns an empty string rather than Nothing.
        Assert.Equal("", license)
    End Sub

    <Fact>
    Public Sub ManualActivationAsksTheEngineForTheLicenseByEmail()
        Dim engine As New RecordingEngine
        Dim form = NewManualForm(engine)
        Ui.Run(Sub() form.ShowIt(True), form,
               Sub()
                   form.cmdLicenseFromEmail.PerformClick()
                   form.cmdCancel.PerformClick()
               End Sub)
        ' The email button sends exactly one engine message carrying the form's Key inside
        ' trialCode tags, and Cancel then closes the form.
        Assert.Equal("OutlookCommand: 8engine; 9;keyadmin@activation.example;Trial Activation Requested;<trialCode>CODE-1</trialCode>", Assert.Single(engine.Sent))
    End Sub

    ''' <summary>
    ''' The builders fill the fields the forms read when they load, so each test starts from a fresh
    ''' form on a known section, id and engine.
    ''' </summary>
    Private Shared Function NewTrialForm(engine As RecordingEngine) As frmTrialMode
        Return New frmTrialMode With {.Section = Section, .AddInId = AddInId, .friendlyName = "Sample Add-In", .AppTitle = "Tests", .Engine = engine}
    End Function

    Private Shared Function NewManualForm(engine As RecordingEngine) As frmManualActivation
        Return New frmManualActivation With {.friendlyName = "Sample Add-In", .Key = "CODE-1", .TrialActivationWanted = True, .Engine = engine}
    End Function
End Class
