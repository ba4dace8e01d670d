' Stand-in for ElnetoShared, the maker's shared library (not to be had here): the members that
' SolmeMex calls, written from their callers.
Imports System.Reflection

Namespace ElnetoShared

    Public Module CYSUtil
        Private m_debugInfo As String = ""

        Public Function YSUtil_MsgBox(prompt As String, Optional buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional title As String = "") As MsgBoxResult
            Dim log As New CLog
            log.SaveMessage("CYSUtil", "YSUtil_MsgBox", title & ": " & prompt & m_debugInfo, False)
            Return MsgBox(prompt, buttons, title)
        End Function

        Public Function YSUtil_GetAppTitle() As String
            Dim a As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            Dim t = CType(Attribute.GetCustomAttribute(a, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute)
            If t IsNot Nothing AndAlso t.Title <> "" Then Return t.Title
            Return a.GetName().Name
        End Function

        Public Function YSUtil_GetAppDataFolder() As String
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Elneto Software", YSUtil_GetAppTitle())
            Directory.CreateDirectory(folder)
            Return folder & Path.DirectorySeparatorChar
        End Function

        Public Sub YSUtil_SetTheme(form As Form)
            form.Font = Drawing.SystemFonts.MessageBoxFont
        End Sub

        Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Dictionary(Of String, String), section As String)
            strings = New Dictionary(Of String, String)
            For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, section & ".txt"))
                Dim i = line.IndexOf("="c)
                If i > 0 Then strings(line.Substring(0, i)) = line.Substring(i + 1)
            Next
        End Sub

        Public Function YSUtil_GetHelpForControl(strings As Dictionary(Of String, String), id As String) As String
            Dim text As String = ""
            If strings IsNot Nothing AndAlso strings.TryGetValue(id, text) Then Return text
            Return ""
        End Function

        Public Sub SetDebugInfo(Optional moduleName As String = "", Optional routineName As String = "", Optional lineNo As Integer = 0)
            m_debugInfo = " (at " & moduleName & "." & routineName & " line " & lineNo & ")"
        End Sub
    End Module

    Public Class CLog
        Public Sub SaveMessage(source As String, routine As String, message As String, display As Boolean)
            Dim line = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & source & "." & routine & ": " & message
            File.AppendAllText(YSUtil_GetAppDataFolder() & "log.txt", line & Environment.NewLine)
            If display Then MsgBox(message, MsgBoxStyle.OkOnly, source)
        End Sub
    End Class

    Public Class CRegistry
        Private m_key As Microsoft.Win32.RegistryKey

        Public Function OpenKey(subKey As String, hive As Microsoft.Win32.RegistryHive, permissionCheck As Microsoft.Win32.RegistryKeyPermissionCheck) As Integer
            Try
                m_key = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, Microsoft.Win32.RegistryView.Default).CreateSubKey(subKey.TrimEnd("\"c), permissionCheck)
                Return 0
            Catch ex As Exception
                Return If(ex.HResult <> 0, ex.HResult, 1)
            End Try
        End Function

        Public Function GetLong(name As String, defaultValue As Long) As Long
            Return CLng(m_key.GetValue(name, defaultValue))
        End Function

        Public Function GetString(name As String, defaultValue As String) As String
            Return CStr(m_key.GetValue(name, defaultValue))
        End Function

        Public Function PutString(name As String, value As String) As Integer
            Return PutValue(name, value, Microsoft.Win32.RegistryValueKind.String)
        End Function

        Public Function PutLong(name As String, value As Long) As Integer
            Return PutValue(name, CInt(value), Microsoft.Win32.RegistryValueKind.DWord)
        End Function

        Private Function PutValue(name As String, value As Object, kind As Microsoft.Win32.RegistryValueKind) As Integer
            Try
                m_key.SetValue(name, value, kind)
                Return 0
            Catch ex As Exception
                Return If(ex.HResult <> 0, ex.HResult, 1)
            End Try
        End Function
    End Class

    Public Class ApplicationConstants
        Public Const BROADCASTCHANNEL As String = "OutlookCommand"

        Public Class Commands
            Public Const DISPLAYAPPOINTMENTMESSAGE As String = "8engine"
        End Class
    End Class

    Public Class CProcessList
    End Class

End Namespace
