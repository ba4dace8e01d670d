Imports ElnetoShared.CYSUtil

''' <summary>
''' The trial state of one add-in, read from its key. When no key loads and the licensing service
''' cannot be reached, the user is offered manual trial activation.
''' </summary>
Public Class CActivation
    Private Const m_trialDays As Integer = 15
    Private m_key As New CKey

    Public Sub New(ByVal section As String, ByVal addInId As Integer)
        If m_key.Load(section, addInId) OrElse IsWebServiceAvailable() Then Exit Sub

        Dim manual As New frmManualActivation
        manual.TrialActivationWanted = True
        manual.friendlyName = section
        manual.Key = m_key.GetClientUniqueId(addInId)
        Dim code As String = manual.ShowIt(True)
        If code <> "" Then
            ' StartTrial reads the code from here.
            SaveSetting(YSUtil_GetAppTitle, section, "ETAC", code)
            m_key.Load(section, addInId)
        End If
    End Sub

    Public Function IsInTrialMode() As Boolean
        Return m_key.TrialMode = "1"
    End Function

    ''' <summary>
    ''' The days left of the trial, counted from the key's start date (read in the en-US forms that
    ''' LoadKey reads); 0 when there is no start date or the trial is over.
    ''' </summary>
    Public Function DaysLeftInTrial() As Integer
        Dim formats() As String = {"MM/dd/yyyy", "M/dd/yyyy", "MM/d/yyyy", "M/d/yyyy"}
        Dim started As Date
        If Not Date.TryParseExact(m_key.StartDate, formats, New Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, started) Then
            Return 0
        End If
        Return Math.Max(0, m_trialDays - (Date.Today - started.Date).Days)
    End Function
End Class
