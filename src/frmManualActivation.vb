''' <summary>
''' Collects a license for manual activation. The caller must set friendlyName,
''' TrialActivationWanted, Key and Engine before showing the form, because the Load handler reads
''' the first three to build the title, instructions and displayed code, and the email button sends
''' through Engine. The user requests a license by email (relayed as a command over the broadcaster)
''' or from a web page, pastes it in, then clicks Ok or Cancel. Whatever way the form closes, the
''' Response event reports the outcome and the trimmed license, and ShowIt also returns the license
''' when the form is shown modally.
''' </summary>
Public Class frmManualActivation
    Public Event Response(ByVal returnedResponse As MsgBoxResult, ByVal returnedLicense As String)
    Private m_response As MsgBoxResult
    Private m_license As String
    Private m_broadcast As XDMessaging.IXDBroadcaster
    Private m_friendlyName As String
    Private m_trialActivationWanted As Boolean
    Private m_key As String

    ''' <summary>
    ''' Runs on every close path, so listeners get a result even when the window is closed without
    ''' either button. In that case the response and license keep whatever the fields last held.
    ''' </summary>
    Private Sub frmManualActivation_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Under Mono, cmdOk's DialogResult closes the dialog before cmdOk_Click has run.
        If Me.DialogResult = DialogResult.OK Then
            m_response = MsgBoxResult.Ok
            m_license = Trim(txtLicense.Text)
        End If
        RaiseEvent Response(m_response, m_license)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Clearing the license means the Response event carries an empty string rather than
        ' whatever was typed.
        m_response = MsgBoxResult.Cancel
        m_license = ""
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ' Sets the same values that FormClosing sets when DialogResult is OK, so the outcome
        ' matches whichever handler runs first.
        m_response = MsgBoxResult.Ok
        m_license = Trim(txtLicense.Text)
        Me.Close()
    End Sub

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (
        ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String,
        ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) _
        As Integer

    Private Sub frmManualActivation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)
        Me.Text = m_friendlyName + " - Manual Activation"

        If m_trialActivationWanted Then
            Me.lblInstructions.Text = "You can use the code below to obtain a trial license that can be input " +
                "below.  The license can be obtained by using one of the two methods below.  Once " +
                "you have the license, paste it into the space provided below, then click Ok."
        Else
            Me.lblInstructions.Text = "You can use the code below to obtain a license that can be input below.  " +
                "The license can be obtained by using one of the two methods below.  " +
                "Once you have the license, paste it into the space provided below, then click Ok."
        End If

        ' Ok stays disabled until txtLicense first changes. After that, any edit enables it,
        ' including one that leaves the box empty.
        Me.cmdOk.Enabled = False
        Me.txtKey.Text = m_key
    End Sub


    ''' <summary>
    ''' Only the modal path yields a license here, and it is the untrimmed text, whereas Response
    ''' carries the trimmed text. A non-modal call returns "" at once, and the result arrives only
    ''' through Response.
    ''' </summary>
    Public Function ShowIt(ByVal modalWanted As Boolean) As String

        ShowIt = ""

        If modalWanted Then
            Dim result As DialogResult = Me.ShowDialog()
            If result = System.Windows.Forms.DialogResult.OK Then
                ShowIt = txtLicense.Text
            Else
                ShowIt = ""
            End If

            Me.Close()
        Else
            Me.Show()
        End If

    End Function


    ''' <summary>
    ''' The email button is the only member that uses this broadcaster.
    ''' </summary>
    Public Property Engine() As XDMessaging.IXDBroadcaster
        Get
            Return m_broadcast
        End Get
        Set(ByVal value As XDMessaging.IXDBroadcaster)
            m_broadcast = value
        End Set
    End Property

    Public WriteOnly Property friendlyName() As String
        Set(ByVal value As String)
            m_friendlyName = value
        End Set
    End Property


    Public WriteOnly Property TrialActivationWanted() As Boolean
        Set(ByVal value As Boolean)
            m_trialActivationWanted = value
        End Set
    End Property

    Public WriteOnly Property Key() As String
        Set(ByVal value As String)
            m_key = value
        End Set
    End Property

    Private Sub txtLicense_TextChanged(sender As Object, e As EventArgs) Handles txtLicense.TextChanged
        Me.cmdOk.Enabled = True
    End Sub

    Private Sub cmdLicenseFromEmail_Click(sender As Object, e As EventArgs) Handles cmdLicenseFromEmail.Click
        On Error GoTo err_handler
        Dim toEMail As String = "keyadmin@activation.example"
        Dim subject As String
        Dim body As String

        ' The key is wrapped in a tag that marks the request type. With key ABC and a full
        ' license, the body is <activationCode>ABC</activationCode>.
        If m_trialActivationWanted Then
            subject = "Trial Activation Requested"
            body = "<trialCode>" & Me.txtKey.Text & "</trialCode>"
        Else
            subject = "Activation Requested"
            body = "<activationCode>" & Me.txtKey.Text & "</activationCode>"
        End If


        ' The email is not sent from this form. The request goes as a command on the shared
        ' broadcast channel, with command, send-email command, recipient, subject and body joined
        ' by semicolons.
        m_broadcast.SendToChannel(
            ElnetoShared.ApplicationConstants.BROADCASTCHANNEL,
            ElnetoShared.ApplicationConstants.Commands.DISPLAYAPPOINTMENTMESSAGE & "; " &
                    m_commandOutlookSendEmail & ";" & toEMail & ";" & subject & ";" & body
            )

        MsgBox("Press Send.  Once you receive the reply email, simply paste the license into this window.", MsgBoxStyle.OkOnly, "Elneto Software Activation")
        Exit Sub

' Any runtime error above lands here, including a call made while Engine was never set, and the
' user sees its description instead of an unhandled exception.
err_handler:
        MsgBox("An error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SolmeMex.LicenseFromEmail")
    End Sub

    Private Sub cmdLicenseFromWeb_Click(sender As Object, e As EventArgs) Handles cmdLicenseFromWeb.Click
        On Error GoTo err_handler
        Dim result As Integer
        Dim response As MsgBoxResult

        ' Both branches differ only in the prompt text and which activation page opens. Choosing
        ' Cancel at the prompt opens nothing.
        If m_trialActivationWanted = True Then
            response = MsgBox("You will now be taken to the Elneto Software web site.  Once you get your trial license code from the website paste it here.", MsgBoxStyle.OkCancel, "Elneto Software Activations")

            If response = MsgBoxResult.Ok Then
                ' ShellExecute with the OPEN verb passes the page address to the shell, which
                ' opens it in the default handler for web addresses.
                result = ShellExecute(Me.Handle.ToInt32, "OPEN", "https://www.activation.example/Outlook/ManualActivations/TrialActivation.aspx", "", "", 0)

            Else
                ' take no action
            End If
        Else
            response = MsgBox("You will now be taken to the Elneto Software web site.  Once you get your license from the website paste it here.", MsgBoxStyle.OkCancel, "Elneto Software Activations")

            If response = MsgBoxResult.Ok Then
                result = ShellExecute(Me.Handle.ToInt32, "OPEN", "https://www.activation.example/Outlook/ManualActivations/OrderActivation.aspx", "", "", 0)
            Else
                ' take no action
            End If
        End If

        Exit Sub

' Reached when the prompt or the ShellExecute call raises a runtime error, and it reports the
' error description in a message box.
err_handler:
        MsgBox("An error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SolmeMex.LicenseFromWeb")
    End Sub
End Class
