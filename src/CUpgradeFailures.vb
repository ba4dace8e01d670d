Imports ElnetoShared
Imports System.Collections.ObjectModel

Public Class CUpgradeFailures
    Private Const m_section = "SelleVik"
    Private m_list As Collection(Of Object)

	Public Sub New()
		'Get the list of failures from the registry
		Dim f As String
		' Reads from the VB application-settings area of the current user's registry, using the
		' app title as the key; a missing value yields "".
		f = GetSetting(YSUtil_GetAppTitle, m_section, "UpgradeFailures", "")
		m_list = New Collection(Of Object)
		If f <> "" Then
			' Saved lists end with ";", so splitting leaves an empty last item, which is skipped
			' here.
			For Each item As String In Split(f, ";")
				If item <> "" Then m_list.Add(item)
			Next
		End If
	End Sub

	''' <summary>
	''' Entries are name:version keys, and a duplicate is ignored, so each key is stored once.
	''' </summary>
	Public Sub Add(addInNameAndVersion As String)
		'This Add-In just failed to upgrade
		Dim isListed = IsOnList(addInNameAndVersion)
		If isListed = False Then
			m_list.Add(addInNameAndVersion)
			' Each new entry is saved immediately, so failures persist even if this object is
			' discarded.
			SaveList()
		End If
	End Sub

	Public Function UpgradeFailed(addInNameAndVersion As String) As Boolean
		UpgradeFailed = IsOnList(addInNameAndVersion)
	End Function

	Private Function IsOnList(lookFor As String) As Boolean
		IsOnList = False
		For i = 0 To m_list.Count - 1
			Dim found As String = CStr(m_list(i))
			If lookFor = found Then
				IsOnList = True
				Exit For
			End If
		Next
	End Function

	Private Sub SaveList()
		'Convert the collection to semicolon-separated string and save it
		Dim s As String = ""
		For i = 0 To m_list.Count - 1
			' Every entry gets a trailing semicolon; for example, two entries are saved as
			' "A:1;B:2;".
			s = s & CStr(m_list(i)) & ";"
		Next
		SaveSetting(YSUtil_GetAppTitle, m_section, "UpgradeFailures", s)
	End Sub
End Class
