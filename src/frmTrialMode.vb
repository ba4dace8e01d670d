' Shows the trial-mode dialog. It reads the remaining trial days from a CActivation and fills its
' controls from a language-string table. It then offers three paths. Continuing the trial
' broadcasts a one-time trial notice and closes the form. Buying asks for confirmation, then
' fetches a product URL from a web service, falling back to a fixed link, and opens it through the
' shell. The bought-it button passes this form's settings to an activation form. Callers set the
' write-only properties before showing the form, because Load builds a CActivation from Section
' and AddInId when none was supplied.
Imports System.Collections.Generic
Imports System.Globalization
Imports XDMessaging
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Public Class frmTrialMode
    Private m_friendlyName As String
    Private m_appTitle As String
    Private m_section As String
    Private m_addInId As Integer
    Private m_engine As IXDBroadcaster
    ''' <summary>
    ''' Set in Load; the closing handler compares it with zero to decide whether to show the expiry
    ''' message.
    ''' </summary>
    Private m_daysLeftInTrial As Integer
    ''' <summary>
    ''' Loaded lazily in Load and cleared on closing, so the next Load of this instance reloads and
    ''' reapplies the strings.
    ''' </summary>
    Private m_langStrings As Dictionary(Of String, String)
    Private m_activation As CActivation

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
        (ByVal hWnd As Integer, ByVal lpOperation As String, _
        ByVal lpFile As String, ByVal lpParameters As String, _
        ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Public Event SecurityFailure(ByRef Section As String)

    Public WriteOnly Property friendlyName As String
        Set(ByVal Value As String)
            m_friendlyName = Value
        End Set
    End Property

    Public WriteOnly Property AppTitle As String
        Set(ByVal Value As String)
            m_appTitle = Value
        End Set
    End Property

    Public WriteOnly Property Section As String
        Set(ByVal Value As String)
            m_section = Value
        End Set
    End Property

    Public WriteOnly Property AddInId As Integer
        Set(ByVal Value As Integer)
            m_addInId = Value
        End Set
    End Property

    Public WriteOnly Property Engine As IXDBroadcaster
        Set(ByVal Value As IXDBroadcaster)
            m_engine = Value
        End Set
    End Property

    Public WriteOnly Property Activation As CActivation
        Set(ByVal Value As CActivation)
            m_activation = Value
        End Set
    End Property

    Private Sub cmdContinueTrial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinueTrial.Click
        ' SendTrialEmail returns early once its per-user flag is set, so later clicks just close
        ' the form.
        SendTrialEmail(m_engine)
        Me.Close()
    End Sub
    Private Sub frmTrialMode_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler
        Dim sOldTrialNotice As String
        Dim strMsg As String

        Call YSUtil_SetTheme(Me)

        ' SetControlsWithLocalStrings must follow the load because every control caption is read
        ' from m_langStrings.
        If m_langStrings Is Nothing Then
            YSUtil_LoadLanguageStrings(m_langStrings, "SelleVik")
            SetControlsWithLocalStrings()
        End If

        ' A supplied Activation is reused; otherwise Section and AddInId must already hold the
        ' values used to build one.
        If (m_activation Is Nothing) Then
            m_activation = New CActivation(m_section, m_addInId)
        End If

        m_daysLeftInTrial = m_activation.DaysLeftInTrial()
        lblDaysLeft.Text = CStr(m_daysLeftInTrial)

        ' When strings were just loaded, this is the localized notice from key "178".
        sOldTrialNotice = lblTrialMode.Text

        ' Only for US English is the generic plural wording swapped for one naming this add-in;
        ' Replace leaves the text unchanged when the phrase is absent.
        If CultureInfo.CurrentCulture.IetfLanguageTag = "en-US" Then
            lblTrialMode.Text = sOldTrialNotice.Replace("Our add-ins for Outlook are not free.  They are", m_friendlyName & " for Outlook is not free.  It is")
        End If

        Exit Sub
ErrHandler:
        strMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(strMsg, vbOK, m_section & ".frmTrialMode.Load")

        ' After an error the same substitution runs whatever the current culture.
        lblTrialMode.Text = sOldTrialNotice.Replace("Our add-ins for Outlook are not free.  They are", m_friendlyName & " for Outlook is not free.  It is")
    End Sub

    Private Function ObtainProductURL(ByVal addInId As Integer) As String
        On Error GoTo ErrHandler
        Dim lineNo As Integer = 2
        ' Fixed fallback returned when the service is unavailable, returns an empty string, or
        ' raises an error.
        Dim url As String = "https://www.vendor.example/Email-Tools/shop"

        Dim sCurLanguage As String
        Dim webProxy As Net.IWebProxy
        Dim objService As SelleVik.Service.Service
        Dim strURL As String

        If (IsWebServiceAvailable()) Then
            sCurLanguage = CultureInfo.CurrentCulture.IetfLanguageTag
            lineNo = 4
            objService = New SelleVik.Service.Service()

            ' Either proxy gets the current user's default credentials before it is attached to
            ' the service.
            If (UseSystemProxy()) Then
                lineNo = 602
                webProxy = Net.WebRequest.GetSystemWebProxy()
            Else
                lineNo = 603
                webProxy = New Net.WebProxy(objService.Url)
            End If
            lineNo = 604
            webProxy.Credentials = Net.CredentialCache.DefaultCredentials
            objService.Proxy = webProxy

            lineNo = 670
            ' Sends the add-in id and the IETF tag, for example "en-US"; any non-empty reply is
            ' used instead of the fallback.
            strURL = objService.SendMessage("FetchURL", addInId.ToString, sCurLanguage)
            If (strURL <> "") Then
                ObtainProductURL = strURL
                Exit Function
            End If
        End If

        ObtainProductURL = url
        Exit Function
ErrHandler:
        YSUtil_MsgBox("Error occurred obtaining exact product URL.  Reason: " & Err.Description, MsgBoxResult.Ok, m_section & ".ObtainProductURL")
        ObtainProductURL = url
    End Function
    Private Sub cmdReadyToBuy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReadyToBuy.Click

        On Error GoTo ErrHandler
        Dim response As Integer
        Dim msgResult As MsgBoxResult
        Dim URLSite As String

        ' Key "183" holds the confirmation text; choosing Cancel leaves the form untouched.
        msgResult = MsgBox(YSUtil_GetHelpForControl(m_langStrings, "183"), MsgBoxStyle.OkCancel, m_friendlyName)
        If (msgResult = MsgBoxResult.Ok) Then

            URLSite = Me.ObtainProductURL(m_addInId)
            ' "OPEN" on a URL lets the shell choose the handler; the window handle is narrowed to
            ' Integer to match the declaration.
            response = ShellExecute(Me.Handle.ToInt32(), "OPEN", URLSite, "", "", 0)
        End If

        Exit Sub
ErrHandler:
        MsgBox("An error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_appTitle & ".ReadyToBuy")
    End Sub

    Private Sub cmdBoughtIt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBoughtIt.Click

        ' Shown modelessly with this form as TrialWindow, so the activation form can refer back to
        ' it while this form stays open.
        Dim fActivation As frmActivate = New frmActivate
        fActivation.friendlyName = m_friendlyName
        fActivation.Section = m_section
        fActivation.AppTitle = m_appTitle
        fActivation.AddInId = m_addInId
        fActivation.Engine = m_engine
        fActivation.TrialWindow = Me
        fActivation.Show()
    End Sub

    Private Sub frmTrialMode_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim sMessage As String
        Dim proInfo As CProcessList

        ' The expiry message (key "184") appears only while still in trial with zero days left;
        ' Load is what sets m_activation.
        If m_activation.IsInTrialMode Then
            If (m_daysLeftInTrial = 0) Then
                sMessage = YSUtil_GetHelpForControl(m_langStrings, CStr(184))
                proInfo = Nothing
                MsgBox(sMessage, MsgBoxStyle.OkOnly, Me.m_friendlyName)
            End If
        End If

        ' Clearing the table makes the next Load reload the strings and reapply them to the
        ' controls.
        m_langStrings = Nothing

        ' Cancel was copied from eventArgs at the start, so the close proceeds as requested.
        eventArgs.Cancel = Cancel
    End Sub


    Private Sub SetControlsWithLocalStrings()
        frameAddIn.Text = YSUtil_GetHelpForControl(m_langStrings, "177")
        lblTrialMode.Text = YSUtil_GetHelpForControl(m_langStrings, "178")
        cmdReadyToBuy.Text = YSUtil_GetHelpForControl(m_langStrings, "179")
        cmdBoughtIt.Text = YSUtil_GetHelpForControl(m_langStrings, "180")
        cmdContinueTrial.Text = YSUtil_GetHelpForControl(m_langStrings, "181")
        ' The caption becomes the localized title plus the add-in name, for example "Trial Mode -
        ' MyAddIn".
        Me.Text = YSUtil_GetHelpForControl(m_langStrings, "182") & " - " & m_friendlyName
        lblDaysLeft1.Text = YSUtil_GetHelpForControl(m_langStrings, "162")
        lblDaysLeft2.Text = YSUtil_GetHelpForControl(m_langStrings, "163")

    End Sub
    Private Sub SendTrialEmail(ByVal engine As IXDBroadcaster)
        On Error GoTo ErrHandler
        Dim bExpress As Boolean
        Dim strTo As String
        Dim strSubject As String
        Dim strBody As String
        Dim strMessage As String
        Dim strTitle As String
        Dim sOutlookVer As String

        ' The "SentAlready" setting makes the notice one-time per user; it is saved before
        ' sending, so a later failure does not cause a resend.
        If CBool(GetSetting(YSUtil_GetAppTitle, "SelleVik", "SentAlready", "False")) Then
            Exit Sub
        End If
        SaveSetting(YSUtil_GetAppTitle, "SelleVik", "SentAlready", "True")

        ' The subject, body and confirmation text use keys "204" to "207", so the table is loaded
        ' here as well.
        YSUtil_LoadLanguageStrings(m_langStrings, "SelleVik")

        sOutlookVer = GetSetting(YSUtil_GetAppTitle, "SelleVik", "OutlookVersion", "Unspecified")

        strTo = "Trials@vendor.example"
        strSubject = YSUtil_GetHelpForControl(m_langStrings, "206") & ": " & m_friendlyName
        ' The body lists the client version stored in settings ("Unspecified" if absent), the OS
        ' name, the installed UI culture and the add-in name, one per line.
        strBody = "Outlook Version: " & sOutlookVer & vbCrLf & "Windows Version: " & My.Computer.Info.OSFullName & vbCrLf & _
           "Culture: " & My.Computer.Info.InstalledUICulture.EnglishName & vbCrLf & _
                     "Add-In: " & m_friendlyName

        strBody = strBody & vbCrLf & vbCrLf & YSUtil_GetHelpForControl(m_langStrings, "207")
        bExpress = True

        ' This form only broadcasts the command. Whatever listens on "OutlookCommand" sends the
        ' mail, reading the express flag, recipient, subject and body separated by "; " after the
        ' command prefix.
        engine.SendToChannel("OutlookCommand", m_commandOutlookSendEmail & bExpress.ToString & "; " & strTo & "; " & strSubject & "; " & strBody)

        strTitle = YSUtil_GetHelpForControl(m_langStrings, "204")
        strMessage = YSUtil_GetHelpForControl(m_langStrings, "205")
        ' Shown right after the broadcast, so it does not confirm that the mail was delivered.
        MsgBox(strMessage, MsgBoxStyle.OkOnly, strTitle)
        Exit Sub
ErrHandler:
        strMessage = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(strMessage, vbOK, "SolmeMex.SendTrialEmail")
    End Sub
End Class
