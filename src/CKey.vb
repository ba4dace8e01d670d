' Manages a per-user add-in license, kept as encrypted, colon-joined records that are appended
' under one registry key along with a running count. Load asks LoadKey for a stored record, which
' prefers purchased records whose server key lists the add-in id, then a trial record whose last
' field carries the id. If nothing is stored, Load calls StartTrial, which gets an activation code
' and, on a "Valid" status, builds and saves a trial record through CreateKey and SaveKey.
' InstallKey turns the loaded state into a purchased record. VerifyServer rechecks the fingerprint
' that GetClientUniqueId builds against the current machine.
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Friend Class CKey

    ''' <summary>
    ''' Every encrypt and decrypt in this class sets this value as the CEncryption section.
    ''' </summary>
    Private Const m_section As String = "CKey"
    ''' <summary>
    ''' Written as field 0 of each record, and used as the prefix of the trial tag in field 7.
    ''' </summary>
    Private Const m_version As String = "01"
    Private Const HKEY_CURRENT_USER As Int32 = &H80000001

    Private m_addInName As String
    Private m_addInId As Long
    ''' <summary>
    ''' Record mode: "1" marks a trial record, and "2" is set by InstallKey and read by LoadKey as
    ''' purchased.
    ''' </summary>
    Private m_trialMode As String = "1"
    Private m_startDate As String
    Private m_orderId As String
    Private m_emailAddress As String
    Private m_fingerprint As String
    Private m_serverKey As String
    ''' <summary>
    ''' Holds the current record text. Load treats an empty value as "not yet loaded" and only then
    ''' reads the registry.
    ''' </summary>
    Private m_key As String

    ''' <summary>
    ''' Returns True only when a "Valid" activation code was decoded and CreateKey saved a new trial
    ''' record. A missing code, any other status or an exception leaves it False.
    ''' </summary>
    Public Function StartTrial(ByRef addInName As String, ByRef AddInId As Integer) As Boolean
        Dim lineNo As Integer
        Try
            lineNo = 2

            StartTrial = False

            Dim activationCode As String
            Dim licenseDetails As String

            ' The stored-setting branch runs when IsWebServiceAvailable returns True, and the web
            ' service is called when it returns False.
            Dim usewebservice As Boolean = True

            If IsWebServiceAvailable() Then usewebservice = False

            If usewebservice Then
                'restore activationcode from the registry
                activationCode = GetSetting(YSUtil_GetAppTitle, addInName, "ETAC", "")

            Else

                lineNo = 600
                ' A separate instance is used only to compute the fingerprint sent to the service.
                ' This object's own fields stay untouched until the status is checked.
                Dim trialKey As New CKey
                Dim localFingerprint As String

                localFingerprint = trialKey.GetClientUniqueId(AddInId)

                Dim lservice As New SelleVik.Service.Service
                Dim proxy As Net.IWebProxy

                ' Uses either the system proxy or a proxy pointed at the service's own URL. In
                ' both cases it sends the current user's default credentials.
                If UseSystemProxy() Then
                    lineNo = 602
                    proxy = System.Net.WebRequest.GetSystemWebProxy
                Else
                    lineNo = 603
                    proxy = New System.Net.WebProxy(lservice.Url)
                End If

                lineNo = 604
                proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                lservice.Proxy = proxy

                lineNo = 606
                localFingerprint = trialKey.GetClientUniqueId(AddInId)

                lineNo = 608
                activationCode = lservice.ActivateTrial(localFingerprint)

            End If


            ' An empty code, whether from an unset setting or from the service, jumps past the Try
            ' block, so the function returns False without a message.
            If activationCode = "" Then
                Call WriteToLog("StartTrial", "Warning: No valid ETAC found for " & addInName & "; Exiting...")
                GoTo StartTrialExit
            End If

            lineNo = 8
            Dim c As New CEncryption
            c.Section = m_section
            licenseDetails = c.Decrypt(activationCode)
            c = Nothing

            Call WriteToLog("StartTrial", "TrialActivationCode: " & licenseDetails)

            lineNo = 10
            Dim tokens As String()
            ' The decrypted text is read positionally: field 1 is the status and field 2 becomes
            ' the trial start date. A text with fewer than two colons raises an index error, which
            ' the general handler reports.
            tokens = Split(licenseDetails, ":")

            Dim status As String = tokens(1)

            If status = "Valid" Then
                m_trialMode = "1"
                m_startDate = tokens(2)
                m_orderId = "00000000"
                ' Converts the Integer id through a string to fill the Long field, so an id of 5
                ' becomes 5L.
                m_addInId = CLng(CType(AddInId, String))

                lineNo = 12
                m_emailAddress = GetCurrentUserSMTPAddress()
                m_fingerprint = GetClientUniqueId(AddInId)
                m_serverKey = ""

                lineNo = 14
                ' CreateKey persists the record and also sets m_key, which Load then parses.
                Return CreateKey(addInName)
            End If

        Catch ex As Configuration.ConfigurationException
            Dim msg As String
            msg = "ConfigurationException: Error occurred at line " & lineNo & ".  Reason: " & ex.Message
            Call YSUtil_MsgBox(msg, MsgBoxResult.Ok, "CKey.StartTrial")
            msg = "ConfigurationException: Error Filename: " & ex.Filename
            Call YSUtil_MsgBox(msg, MsgBoxResult.Ok, "CKey.StartTrial")

            If Not ex.InnerException Is Nothing Then
                msg = "ConfigurationException: Error InnerException: " & ex.InnerException.Message
                Call YSUtil_MsgBox(msg, MsgBoxResult.Ok, "CKey.StartTrial")
            End If
        Catch ex As Exception
            Dim msg As String
            msg = "Error occurred at line " & lineNo & ".  Reason: " & ex.Message
            Call YSUtil_MsgBox(msg, MsgBoxResult.Ok, "CKey.StartTrial")

            If Not ex.InnerException Is Nothing Then
                msg = "Error InnerException: " & ex.InnerException.Message
                Call YSUtil_MsgBox(msg, MsgBoxResult.Ok, "CKey.StartTrial")
            End If
        End Try

StartTrialExit:

    End Function

    ''' <summary>
    ''' Serialises the fields into the eight-part record and appends it to the registry. The result
    ''' is always True, whatever SaveKey reports.
    ''' </summary>
    Private Function CreateKey(ByRef addInName As String) As Boolean

        Dim keyParts(7) As String

        keyParts(0) = m_version
        keyParts(1) = m_trialMode
        keyParts(2) = m_startDate
        keyParts(3) = m_orderId
        keyParts(4) = m_emailAddress
        keyParts(5) = m_fingerprint
        keyParts(6) = m_serverKey

        Dim addInIdString As String

        addInIdString = CType(m_addInId, String)

        ' Pads single-digit ids so the tag always has four characters: an id of 5 gives "0105" and
        ' an id of 12 gives "0112". This matches the search string LoadKey builds for trial
        ' records.
        If Len(addInIdString) = 1 Then addInIdString = "0" & addInIdString
        keyParts(7) = m_version & addInIdString
        m_key = Join(keyParts, ":")
        Call SaveKey(addInName, m_addInId, m_key)

        Return True
    End Function

    ''' <summary>
    ''' Builds a colon-joined machine profile and returns it encrypted. Its fields are the app
    ''' version, processor id, volume serial, Windows user name, computer name, mail address and
    ''' "01" followed by the add-in id. VerifyServer relies on the processor id being field 1 and
    ''' the volume serial field 2. On error it shows a message and returns Nothing, because hash is
    ''' never assigned.
    ''' </summary>
    Public Function GetClientUniqueId(ByVal addInId As Long) As String
        On Error GoTo Catch_Exception

        Dim hash As String
        Dim key As String
        Dim lineno As Integer = 2
        Dim emailAddress As String

        key = My.Application.Info.Version.ToString()
        key = key & ":" & GetProcessorId()

        lineno = 4
        key = key & ":" & GetVolumeSerialId()

        lineno = 12
        key = key & ":" & Environ("USERNAME")

        lineno = 14
        key = key & ":" & My.Computer.Name

        lineno = 16
        emailAddress = GetCurrentUserSMTPAddress()

        lineno = 18
        key = key & ":" & emailAddress

        ' No separator is inserted after "01", so id 5 becomes "015" here, unlike the
        ' four-character tag CreateKey writes.
        key = key & ":01" & addInId

        Dim c As New CEncryption
        c.Section = m_section
        hash = c.Encrypt(key)
        c = Nothing

Exit_Function:

        Return hash

Catch_Exception:
        Call YSUtil_MsgBox("Error occurred at line " & lineno & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "CKey.GetClientUniqueId")
        GoTo Exit_Function

    End Function


    ''' <summary>
    ''' Uses the first non-empty processorID reported by WMI. If none is found, it falls back to the
    ''' total size of the first fixed drive, as text. Any exception returns the fixed text
    ''' "UnknownPID", so two failing machines produce the same value.
    ''' </summary>
    Private Function GetProcessorId() As String
        On Error GoTo Catch_Exception

        Dim mc As System.Management.ManagementClass
        Dim mci As System.Management.ManagementObjectCollection
        Dim mo As System.Management.ManagementObject
        Dim processorId As String

        processorId = ""
        mc = New System.Management.ManagementClass("win32_processor")
        mci = mc.GetInstances()

        'GET PROCESSOR ID
        For Each mo In mci
            ' A processor whose processorID value is Nothing raises here, which lands in the error
            ' handler rather than trying the next processor.
            processorId = mo.Properties("processorID").Value.ToString()
            If processorId <> "" Then Exit For
        Next

        Dim d As System.IO.DriveInfo
        Dim i As Integer

        Dim driveId As String

        If processorId = "" Then
            driveId = ""
            For i = 0 To My.Computer.FileSystem.Drives.Count - 1
                d = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.Drives.Item(i).Name)
                If d.DriveType = IO.DriveType.Fixed Then
                    driveId = My.Computer.FileSystem.Drives.Item(i).Name
                    Exit For
                End If
            Next

            If driveId <> "" Then
                d = My.Computer.FileSystem.GetDriveInfo(driveId)
                processorId = d.TotalSize
            End If
        End If

        Return processorId


Catch_Exception:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "CKey.GetProcessorId")
        Return "UnknownPID"

    End Function

    ''' <summary>
    ''' Finds the first fixed drive and asks WMI for its volume serial number. It returns "" when no
    ''' fixed drive exists and "UnknownVSID" on any exception.
    ''' </summary>
    Private Function GetVolumeSerialId() As String
        On Error GoTo Catch_Exception

        Dim id As String = ""

        Dim d As System.IO.DriveInfo
        Dim i As Integer
        Dim deviceID As String

        deviceID = ""
        For i = 0 To My.Computer.FileSystem.Drives.Count - 1
            d = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.Drives.Item(i).Name)
            If d.DriveType = IO.DriveType.Fixed Then
                deviceID = My.Computer.FileSystem.Drives.Item(i).Name
                Exit For
            End If
        Next

        If deviceID <> "" Then
            id = ""
            ' Drive names end with a backslash, so "C:\" becomes "C:", the form win32_logicaldisk
            ' uses as its device id.
            deviceID = deviceID.Substring(0, deviceID.Length - 1)
            Dim dsk As New System.Management.ManagementObject("win32_logicaldisk.deviceid=""" & deviceID & """")

            dsk.Get()
            id = dsk("VolumeSerialNumber").ToString

        End If

        Return id

Catch_Exception:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "CKey.GetVolumeSerialId")
        Return "UnknownVSID"

    End Function

    ''' <summary>
    ''' Decrypts the stored fingerprint and returns True only when both its processor id and its
    ''' volume serial equal the values read now. An empty fingerprint, a mismatch or an error gives
    ''' False.
    ''' </summary>
    Public Function VerifyServer() As Boolean
        On Error GoTo Catch_Exception

        VerifyServer = False

        If m_fingerprint <> "" Then
            Dim tokens As String()
            Dim clearText As String

            Dim c As New CEncryption
            c.Section = m_section
            clearText = c.Decrypt(m_fingerprint)
            c = Nothing

            tokens = Split(clearText, ":")

            Dim storedProcessorId As String
            ' Indexes follow the field order in GetClientUniqueId: 0 is the app version, 1 the
            ' processor id and 2 the volume serial.
            storedProcessorId = tokens(1)
            Dim processorId As String
            processorId = GetProcessorId()

            If storedProcessorId = processorId Then
                Dim storedVolumeSerialId As String
                storedVolumeSerialId = tokens(2)
                Dim volumeSerialId As String
                volumeSerialId = GetVolumeSerialId()

                If storedVolumeSerialId = volumeSerialId Then Return True
            End If
        End If

        Return False
Catch_Exception:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "CKey.VerifyServer")

    End Function

    Public Property TrialMode() As String
        Get
            Return m_trialMode
        End Get
        Set(ByVal Value As String)
            m_trialMode = Value
        End Set
    End Property

    Public Property StartDate() As String
        Get
            Return m_startDate
        End Get
        Set(ByVal Value As String)
            m_startDate = Value
        End Set
    End Property

    Public Property orderId() As String
        Get
            Return m_orderId
        End Get
        Set(ByVal Value As String)
            m_orderId = Value
        End Set
    End Property

    Public ReadOnly Property EmailAddress() As String
        Get
            Return m_emailAddress
        End Get
    End Property

    Public Property Fingerprint() As String
        Get
            Return m_fingerprint
        End Get
        Set(ByVal Value As String)
            m_fingerprint = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter decrypts the stored value, but the setter stores what it is given, so callers
    ''' must set it in its encrypted form.
    ''' </summary>
    Public Property ServerKey() As String
        Get
            Dim c As New CEncryption
            c.Section = m_section
            ServerKey = c.Decrypt(m_serverKey)
            c = Nothing
        End Get
        Set(ByVal Value As String)
            m_serverKey = Value
        End Set
    End Property

    Public Property AddInName() As String
        Get
            AddInName = m_addInName
        End Get
        Set(ByVal Value As String)
            m_addInName = Value
        End Set
    End Property

    Public Property AddInId() As String
        Get
            ' Kept as a Long but exposed as text. The setter converts through Integer, so
            ' non-numeric text raises.
            AddInId = CType(m_addInId, String)
        End Get
        Set(ByVal Value As String)
            m_addInId = CType(Value, Integer)
        End Set
    End Property

    ''' <summary>
    ''' Returns the encrypted record with fields 0 to 6. Field 7 is left unset, so the joined text
    ''' ends with an empty eighth field. As a side effect it overwrites m_key, which makes a later
    ''' Load skip the registry lookup.
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            Dim keyParts(7) As String

            keyParts(0) = m_version
            keyParts(1) = m_trialMode
            keyParts(2) = m_startDate
            keyParts(3) = m_orderId
            keyParts(4) = m_emailAddress
            keyParts(5) = m_fingerprint
            keyParts(6) = m_serverKey

            m_key = Join(keyParts, ":")

            Dim c As New CEncryption
            c.Section = m_section
            Value = c.Encrypt(m_key)
            c = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Fills the fields from a stored record, starting a trial when none exists. It returns True
    ''' once a record is held, or when one was already loaded. It returns False if the trial cannot
    ''' start or an error occurs.
    ''' </summary>
    Public Function Load(ByRef addInName As String, ByRef AddInId As Integer) As Boolean
        On Error GoTo Catch_Exception

        Call WriteToLog("Load", "AddInName: " & addInName & "; Id: " & AddInId)

        m_addInName = addInName

        Load = False

        If m_key = "" Then
            m_key = LoadKey(addInName, AddInId)

            Call WriteToLog("Load", "KeyA: " & m_key)

            If m_key = "" Then
                Dim trialStarted As Boolean
                trialStarted = StartTrial(addInName, AddInId)

                Call WriteToLog("Load", "KeyB: " & m_key)

                If Not trialStarted Then
                    GoTo Exit_Function
                End If

            End If
        End If

        If m_key <> "" Then
            Dim tokens As String()
            tokens = Split(m_key, ":")
            ' Mode, start date, order id and server key come from the record. The mail address and
            ' fingerprint are recomputed for this machine and user instead of being taken from
            ' fields 4 and 5.
            m_trialMode = tokens(1)
            m_startDate = tokens(2)
            m_orderId = tokens(3)
            m_emailAddress = GetCurrentUserSMTPAddress()
            m_fingerprint = GetClientUniqueId(AddInId)
            m_serverKey = tokens(6)
        End If

        Load = True

        Call WriteToLog("Load", "Exiting: " & Load)

Exit_Function:
        Exit Function

Catch_Exception:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "CKey.Load")
    End Function

    ''' <summary>
    ''' Reads LicenseV4Key1..KeyV4Count under HKCU\Software\Elneto Software. Purchased keys
    ''' that list this add-in come first, then a trial key whose tag matches. Returns the
    ''' decrypted key text, or "" when nothing matches or the count is zero.
    ''' </summary>
    Private Function LoadKey(ByRef addInName As String, ByRef AddInId As Integer) As String
        Const ROUTINE As String = "LoadKey"
        On Error GoTo Catch_Exception

        Dim lineNo As Integer = 2

        LoadKey = ""

        Dim r As New CRegistry
        Dim nFound As Integer

        lineNo = 4
        ' Opens the per-user key that SaveKey writes to. Records live as LicenseV4Key1 up to
        ' LicenseV4Key{KeyV4Count}.
        nFound = r.OpenKey("Software\Elneto Software\", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

        Dim licenseCounter As Integer

        lineNo = 6
        licenseCounter = r.GetLong("KeyV4Count", 0)

        lineNo = 8

        Call WriteToLog(ROUTINE, "keyCount: " & licenseCounter)

        If licenseCounter > 0 Then
            Dim licenseNo As Integer
            Dim key As String
            Dim clearText As String
            Dim parts() As String
            Dim serverKeyText As String
            Dim serverAddInIds As String

            Dim maxDate As String = ""
            Dim maxDateTime As DateTime
            Dim searchDateTime As DateTime
            Dim maxDateFound As Boolean

            For licenseNo = 1 To licenseCounter
                lineNo = 10
                key = r.GetString("LicenseV4Key" & licenseNo, "")

                If key <> "" Then
                    lineNo = 12
                    Dim c As New CEncryption
                    c.Section = m_section
                    clearText = c.Decrypt(key)
                    c = Nothing

                    Call WriteToLog(ROUTINE, "Purchased LicenseKey" & licenseNo & ": " & clearText)

                    Dim strNumChars As Integer

                    lineNo = 14
                    parts = Split(clearText, ":")

                    lineNo = 16
                    ' For a purchased record, field 6 decrypts to a string of two-digit add-in ids
                    ' whose first pair is skipped.
                    If parts(1) = "2" Then
                        lineNo = 18
                        serverKeyText = parts(6)
                        lineNo = 20

                        Dim c2 As New CEncryption
                        c2.Section = m_section
                        serverAddInIds = c2.Decrypt(serverKeyText)
                        c2 = Nothing

                        Call WriteToLog(ROUTINE, "ServerLicenseKey: " & serverAddInIds)

                        lineNo = 22

                        ' Counts the id pairs after the first. For "01050712" (8 chars) this gives
                        ' 8 / 2 - 1 = 3, and the loop reads positions 3, 5 and 7, giving 05, 07
                        ' and 12.
                        strNumChars = Len(serverAddInIds) / 2 - 1
                        Dim strCharNo As Integer
                        Dim addInIdPart As Integer

                        Dim purchasedDate As Date

                        maxDateFound = False
                        lineNo = 24
                        For strCharNo = 1 To strNumChars
                            lineNo = 26

                            Call WriteToLog(ROUTINE, "Fetching " & Mid(serverAddInIds, 1 + (strCharNo * 2), 2))

                            lineNo = 28
                            ' A pair that is not numeric raises here and aborts the whole lookup
                            ' through the error handler.
                            addInIdPart = CType(Mid(serverAddInIds, 1 + (strCharNo * 2), 2), Integer)

                            lineNo = 30

                            Call WriteToLog(ROUTINE, "Comparing " & addInIdPart & " to " & AddInId)

                            lineNo = 32
                            If addInIdPart = AddInId Then
                                'Try to handle single digits in month and days.
                                Dim myDateProvider As New System.Globalization.CultureInfo("en-US")
                                Dim myFormats() As String = {"MM/dd/yyyy", "M/dd/yyyy", "MM/d/yyyy", "M/d/yyyy"}

                                Call WriteToLog(ROUTINE, "Raw Date: " & parts(2))
                                ' A failed parse leaves purchasedDate at DateTime.MinValue, so
                                ' that match loses to any later parsed date of the same key.
                                If System.DateTime.TryParseExact(parts(2), myFormats, myDateProvider, Globalization.DateTimeStyles.None, purchasedDate) Then
                                    Call WriteToLog(ROUTINE, "Date conversion succeeded!")
                                Else
                                    Call WriteToLog(ROUTINE, "Date conversion failed")
                                End If

                                Call WriteToLog(ROUTINE, "New Date: " & purchasedDate.ToString)

                                searchDateTime = purchasedDate
                                If maxDate = "" Then
                                    maxDate = searchDateTime.ToString
                                    maxDateTime = searchDateTime
                                    m_addInId = AddInId

                                    lineNo = 34
                                    LoadKey = clearText
                                    maxDateFound = True
                                Else
                                    If DateTime.Compare(maxDateTime, searchDateTime) < 0 Then
                                        maxDate = searchDateTime.ToString
                                        maxDateTime = searchDateTime
                                        m_addInId = AddInId
                                        LoadKey = clearText
                                        maxDateFound = True
                                    End If

                                End If
                            End If
                        Next strCharNo

                        If maxDateFound Then Exit For
                    End If
                End If
            Next licenseNo

            Call WriteToLog(ROUTINE, "Purchased license Key Found: " & maxDateFound)

            lineNo = 36
            'Look for trial key
            If Not maxDateFound Then
                Dim searchStr As String

                ' Builds the same four-character tag that CreateKey writes, for example "0105" for
                ' id 5.
                If Len(CStr(AddInId)) = 1 Then
                    searchStr = "010" & AddInId
                Else
                    searchStr = m_version & AddInId
                End If

                Call WriteToLog(ROUTINE, "Now Looking For: " & searchStr)

                For licenseNo = 1 To licenseCounter
                    key = r.GetString("LicenseV4Key" & licenseNo, "")

                    If key <> "" Then
                        Dim c As New CEncryption
                        c.Section = m_section
                        clearText = c.Decrypt(key)
                        c = Nothing

                        If clearText <> "" Then
                            parts = Split(clearText, ":")

                            ' Only mode "1" records are checked here, and the first one whose
                            ' field 7 equals the tag is returned.
                            If parts(1) = "1" Then
                                Call WriteToLog(ROUTINE, "RawKey(7): " & parts(7))
                                If parts(7) = searchStr Then
                                    maxDateFound = True
                                    LoadKey = clearText
                                    Call WriteToLog(ROUTINE, "Trial Found: " & maxDateFound)
                                    Exit For
                                End If

                            End If

                        End If
                    End If
                Next licenseNo

            End If
        End If

        r = Nothing

Exit_Function:
        Exit Function

Catch_Exception:
        Call YSUtil_MsgBox("Error occurred at line " & lineNo & ".  Reason: " & Err.Description, vbOKOnly, addInName & ".Ckey.LoadKey")

    End Function

    ''' <summary>
    ''' Turns the current state into a purchased record (mode "2") with the given order id and
    ''' server key. The start date, mail address and fingerprint are taken from whatever Load filled
    ''' in. The server key is stored as given, and the ServerKey getter decrypts it.
    ''' </summary>
    Public Function InstallKey(ByRef addInName As String, ByRef AddInId As Integer, ByRef ServerKey As String, ByRef newOrderId As String) As Boolean

        m_orderId = newOrderId
        m_serverKey = ServerKey
        m_trialMode = "2"

        Return Save(addInName, AddInId)

    End Function

    ''' <summary>
    ''' Appends a new record rather than replacing one. Field 7 is the bare add-in id (5 gives "5"),
    ''' not the prefixed tag CreateKey writes.
    ''' </summary>
    Public Function Save(ByRef addInName As String, ByRef AddInId As Integer) As Boolean

        Dim keyParts(7) As String

        keyParts(0) = m_version
        keyParts(1) = m_trialMode
        keyParts(2) = m_startDate
        keyParts(3) = m_orderId
        keyParts(4) = m_emailAddress
        keyParts(5) = m_fingerprint
        keyParts(6) = m_serverKey
        keyParts(7) = CType(m_addInId, String)

        m_key = Join(keyParts, ":")

        Return SaveKey(addInName, AddInId, m_key)
    End Function

    ''' <summary>
    ''' Appends the encrypted record after the last counted entry. For example, with a count of 3 it
    ''' writes LicenseV4Key4 and then sets KeyV4Count to 4. It returns True only when both writes
    ''' report 0.
    ''' </summary>
    Private Function SaveKey(ByRef addInName As String, ByRef AddInId As Integer, ByRef key As String) As Boolean
        On Error GoTo Catch_Exception

        Dim nFound As Integer
        Dim r As New CRegistry

        nFound = r.OpenKey("Software\Elneto Software\", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim licenseCounter As Integer

        licenseCounter = r.GetLong("KeyV4Count", 0)
        licenseCounter = licenseCounter + 1
        Dim c As New CEncryption
        c.Section = m_section
        Dim newKey As String
        newKey = c.Encrypt(key)
        c = Nothing
        ' The value is written before the count, so if the count write fails, the new entry lies
        ' beyond the range LoadKey scans.
        nFound = r.PutString("LicenseV4Key" & licenseCounter, newKey)
        If nFound = 0 Then
            nFound = r.PutLong("KeyV4Count", licenseCounter)
            If nFound = 0 Then
                SaveKey = True
            Else
                Call YSUtil_MsgBox("Error occurred: Could not write KeyCount registry value.  Reason: " & nFound, vbOKOnly, addInName & ".Ckey.SaveKey")
            End If
        Else
            Call YSUtil_MsgBox("Error occurred: Could not write LicenseKey registry value.  Reason: " & nFound, vbOKOnly, addInName & ".Ckey.SaveKey")
        End If

        r = Nothing

Exit_Function:
        Exit Function


Catch_Exception:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, addInName & ".Ckey.SaveKey")
        GoTo Exit_Function
    End Function

    ''' <summary>
    ''' Reads the mail address from a stored application setting, defaulting to "unknown". Only when
    ''' that read raises does it fall back to querying the mail client's current user.
    ''' </summary>
    Private Function GetCurrentUserSMTPAddress() As String
        On Error GoTo Catch_Exception
        GetCurrentUserSMTPAddress = GetSetting(YSUtil_GetAppTitle, "SelleVik", "UserSMTPAddress", "unknown")

        Exit Function


Catch_Exception:
        Dim lastLineNo As Integer

        Call YSUtil_MsgBox("Error occurred retrieving current user name.  LastLineNumber: " & lastLineNo & "; Reason: " & Err.Description & vbNewLine & "Continuing...", vbOKOnly, "CActivation.GetCurrentUserSMTPAddress")
        Err.Clear()
        GetCurrentUserSMTPAddress = GetSafeCurrentUserSMTPAddress
    End Function

    ''' <summary>
    ''' Creates a COM object by ProgID and takes its SMTP address, falling back to its plain address
    ''' when that is empty. On error it shows a message and returns Nothing.
    ''' </summary>
    Private Function GetSafeCurrentUserSMTPAddress() As String
        On Error GoTo Catch_Exception
        Dim lineNo As Integer = 2
        Dim sName As String = ""

        Dim sso As Redemption.SafeCurrentUser

        sso = CreateObject("SSOutlook.SSSafeCurrentUser")
        lineNo = 4
        sName = sso.SMTPAddress

        If sName = "" Then
            sName = sso.Address
        End If
        GetSafeCurrentUserSMTPAddress = sName

        sso = Nothing

Exit_Function:
        Exit Function


Catch_Exception:
        Call YSUtil_MsgBox("Error occurred retrieving current user name.  LastLineNumber: " & lineNo & "; Reason: " & Err.Description & vbNewLine & "Continuing...", vbOKOnly, "CActivation.GetSafeCurrentUserSMTPAddress")

        sso = Nothing

        GoTo Exit_Function

    End Function

    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)

    End Sub

End Class

''' <summary>
''' Exception type that adds no members of its own.
''' </summary>
Public Class CTrialException
    Inherits Exception
End Class
