Imports XDMessaging
Imports ElnetoShared.CYSUtil

''' <summary>
''' Activates a bought add-in with the order id of the purchase. The write-only properties must be
''' set before the form is shown.
''' </summary>
Public Class frmActivate
    Private m_friendlyName As String
    Private m_section As String
    Private m_appTitle As String
    Private m_addInId As Integer
    ''' <summary>
    ''' Passed on only to the manual activation form, when the service cannot be reached.
    ''' </summary>
    Private m_engine As IXDBroadcaster
    ''' <summary>
    ''' The trial window this form was opened from, if set; it is closed together with this form
    ''' after an activation that takes.
    ''' </summary>
    Private m_trialWindow As Form

    Public WriteOnly Property friendlyName As String
        Set(ByVal Value As String)
            m_friendlyName = Value
        End Set
    End Property

    Public WriteOnly Property Section As String
        Set(ByVal Value As String)
            m_section = Value
        End Set
    End Property

    Public WriteOnly Property AppTitle As String
        Set(ByVal Value As String)
            m_appTitle = Value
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

    Public WriteOnly Property TrialWindow As Form
        Set(ByVal Value As Form)
            m_trialWindow = Value
        End Set
    End Property

    Private Sub frmActivate_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
        ' The title is the add-in's name followed by " - Activation", e.g. "Foo - Activation".
        Me.Text = m_friendlyName & " - Activation"
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdActivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdActivate.Click
        ' Any run-time error from here on, such as a failed service call or key install, jumps to
        ' ErrHandler, which reports it and leaves the form open.
        On Error GoTo ErrHandler
        ' Trim makes an id of only spaces count as empty.
        Dim orderId As String = Trim(txtOrderId.Text)
        Dim reply As String

        If orderId = "" Then
            MsgBox("Please enter the order id of your purchase.", MsgBoxStyle.OkOnly, m_friendlyName)
            Exit Sub
        End If

        ' The request code is the add-in's key with the order id, encrypted.
        Dim key As New CKey
        ' The code is built from the key as Load leaves it, with the typed order id set on top.
        key.Load(m_section, m_addInId)
        key.orderId = orderId
        Dim code As String = key.Value

        If IsWebServiceAvailable() Then
            Dim service As New SelleVik.Service.Service
            Dim proxy As Net.IWebProxy
            ' With UseSystemProxy the machine's configured proxy is used; otherwise a WebProxy is
            ' made from the service's own URL.
            If UseSystemProxy() Then
                proxy = Net.WebRequest.GetSystemWebProxy()
            Else
                proxy = New Net.WebProxy(service.Url)
            End If
            ' Either way the proxy is given the signed-in user's default credentials.
            proxy.Credentials = Net.CredentialCache.DefaultCredentials
            service.Proxy = proxy
            reply = service.Activate(code)
        Else
            ' Without the service the code goes to the manual form with TrialActivationWanted
            ' False, where CActivation sets it True; ShowIt(True) gives the reply or "".
            Dim manual As New frmManualActivation
            manual.TrialActivationWanted = False
            manual.Key = code
            manual.Engine = m_engine
            manual.friendlyName = m_friendlyName
            reply = manual.ShowIt(True)
        End If

        ' Both paths use "" to mean no reply, and the form stays open for another try.
        If reply = "" Then
            MsgBox(m_friendlyName & " was not activated.", MsgBoxStyle.OkOnly, m_friendlyName)
            Exit Sub
        End If

        ' The reply is installed first, then a fresh CActivation reloads the key: if TrialMode is
        ' still "1" the activation counts as failed. That constructor may itself show the manual
        ' activation form when the key does not load and the service is down.
        key.InstallKey(m_section, m_addInId, reply, orderId)
        If New CActivation(m_section, m_addInId).IsInTrialMode Then
            MsgBox("The activation of " & m_friendlyName & " failed.", MsgBoxStyle.OkOnly, m_friendlyName)
        Else
            MsgBox(m_friendlyName & " is now activated.  Thank you for your purchase.", MsgBoxStyle.OkOnly, m_friendlyName)
            ' The trial window is closed before this one, so neither stays open after a successful
            ' activation.
            If m_trialWindow IsNot Nothing Then m_trialWindow.Close()
            Me.Close()
        End If
        ' Keeps the normal path from falling through into the handler.
        Exit Sub

ErrHandler:
        ' The title names the section and routine, e.g. section "Foo" gives
        ' "Foo.frmActivate.Activate".
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".frmActivate.Activate")
    End Sub
End Class
