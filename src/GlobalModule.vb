' Checks once per run whether the web service can be reached, and caches the answer.
' IsWebServiceAvailable tries the system proxy first, then a proxy built from the service's own
' URL. UseSystemProxy reports which route was chosen, so it only means something after
' IsWebServiceAvailable has run. Each probe sends TestSum(3, 4) and counts a reply of "7" as
' success; any error shows a message box and counts as failure.
Imports ElnetoShared.CYSUtil

Public Module GlobalModule
    Public Const m_commandOutlookDisableOneModule As String = "6"
    Public Const m_commandOutlookTakeFocusBack As String = "7"
    Public Const m_commandOutlookSendMessageToModule As String = "8"
    Public Const m_commandOutlookSendEmail As String = "9"

    Private m_webServiceAvailable As Boolean = False
    Private m_webServiceAvailableInitialized As Boolean = False
    Private m_useSystemWebProxy As Boolean = False

    Public Property HasReadVolLicx As Boolean = False
    Public Property LicensedAddins As List(Of String)

    Function IsWebServiceAvailable() As Boolean
        Dim LineNumber As Integer = 2

        IsWebServiceAvailable = False

        If m_webServiceAvailableInitialized Then
            IsWebServiceAvailable = m_webServiceAvailable
            Exit Function
        End If

        LineNumber = 4
        ' The flag is set before probing, so the check never runs again, even when it fails. Every
        ' later call returns the cached result.
        m_webServiceAvailableInitialized = True
        ' When no network is available, the result stays False and the flag stays True, so later
        ' calls also return False without checking again.
        If My.Computer.Network.IsAvailable Then
            LineNumber = 6
            m_webServiceAvailable = TrySystemWebProxy()
            m_useSystemWebProxy = True
            If Not m_webServiceAvailable Then
                LineNumber = 8
                m_webServiceAvailable = TryCustomWebProxy()
                ' If both probes fail, this leaves the flag False, the same as when the custom
                ' proxy succeeds.
                m_useSystemWebProxy = False
            End If
            IsWebServiceAvailable = m_webServiceAvailable
        End If

        Exit Function

    End Function

    Function UseSystemProxy() As Boolean
        UseSystemProxy = m_useSystemWebProxy
    End Function

    Private Function TrySystemWebProxy() As Boolean
        Dim errorString As String
        Dim responseString As String
        Dim response As MsgBoxResult

        ' LineNumber is Static, so it keeps its value between calls. The error text shows the last
        ' step reached; for example, 10 means the TestSum call itself raised the error.
        Static LineNumber As Integer = 0
        On Error GoTo ErrorHandler

        TrySystemWebProxy = False

        Dim srclient As New SelleVik.Service.Service
        Dim systemWebProxy As System.Net.IWebProxy
        LineNumber = 4
        systemWebProxy = System.Net.WebRequest.GetSystemWebProxy()
        LineNumber = 6
        systemWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials

        LineNumber = 8
        srclient.Proxy = systemWebProxy

        LineNumber = 10
        responseString = srclient.TestSum(3, 4)
        ' Any reply other than "7" is a failure, but it shows no message box.
        If responseString = "7" Then
            TrySystemWebProxy = True
        End If

        systemWebProxy = Nothing
        srclient = Nothing

        Exit Function

        'Handle unexpected errors here ..

ErrorHandler:
        errorString = "Error occurred at line " & LineNumber & ".  Reason: " & Err.Description
        ' Each failing probe shows its own box, so the user can see two boxes when both routes
        ' throw.
        response = YSUtil_MsgBox(errorString, vbOKOnly, "TrySystemWebProxy")
        TrySystemWebProxy = False

    End Function


    Private Function TryCustomWebProxy() As Boolean
        Dim errorString As String
        Dim responseString As String
        Dim response As MsgBoxResult

        Static LineNumber As Integer = 0
        On Error GoTo ErrorHandler

        TryCustomWebProxy = False

        Dim srclient As SelleVik.Service.Service = New SelleVik.Service.Service
        Dim customWebProxy As System.Net.WebProxy

        LineNumber = 4
        ' The proxy address is the service URL itself, not a configured proxy server.
        customWebProxy = New System.Net.WebProxy(srclient.Url)

        LineNumber = 6
        customWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials

        LineNumber = 8
        srclient.Proxy = customWebProxy

        LineNumber = 10
        responseString = srclient.TestSum(3, 4)
        If responseString = "7" Then
            TryCustomWebProxy = True
        End If

        customWebProxy = Nothing
        srclient = Nothing

        Exit Function

        'Handle unexpected errors here ..

ErrorHandler:
        errorString = "Error occurred at line " & LineNumber & ".  Reason: " & Err.Description
        response = YSUtil_MsgBox(errorString, vbOKOnly, "TryCustomWebProxy")
        TryCustomWebProxy = False

    End Function

End Module
