Imports System.Security.Cryptography
Imports System.IO
Imports ElnetoShared.CYSUtil

''' <summary>
''' Encrypts strings to text and back. When a step raises an error, it falls back in turn from
''' Rijndael to TripleDES to plain Base64. The three output forms are told apart by a leading "D3S"
''' or "X64" tag, or by no tag for Rijndael.
''' </summary>
Public Class CEncryption
    ''' <summary>
    ''' Prefix placed before each method name in log entries and message box titles, so setting
    ''' Section identifies where a message came from.
    ''' </summary>
    Dim m_section As String
    Public Property Section() As String
        Get
            Return m_section
        End Get
        Set(ByVal Value As String)
            m_section = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Base64 of the Rijndael ciphertext with no tag; any error jumps to the handler,
    ''' which returns whatever EncryptTripleDES yields instead.
    ''' </summary>
    Public Function Encrypt(ByVal rawKey As String) As String
        Dim myAlg As RijndaelManaged
        Dim myStream As CryptoStream
        Dim myWriter As BinaryWriter
        Dim myMemoryStream As MemoryStream
        Dim bOutput() As Byte
        Dim encryptedKey As String
        Dim sPassword As String
        Dim Salt(7) As Byte

        On Error GoTo handler
        Dim rng As RNGCryptoServiceProvider
        Dim derivedEncryptionKey() As Byte
        Dim myPBKDF As PasswordDeriveBytes
        ' z records the last step reached, and the handlers put it into the error text; e.g. a
        ' failure inside CryptDeriveKey is reported with 6, since z becomes 8 only after that
        ' call.
        Dim z As Integer = 2
        ' if last good line +1 produces an error, check the line or chars (set length of strings) that contain this line
        myMemoryStream = New MemoryStream
        sPassword = "ENCRYPTION_PASSPHRASE"
        rng = New RNGCryptoServiceProvider
        ' Create a new random number generator.
        z = 4
        ' Fills the eight-byte salt with random bytes, so each call derives a different key.
        rng.GetBytes(Salt)
        z = 6
        myPBKDF = New PasswordDeriveBytes(sPassword, Salt)
        z = 8
        ' Requests 128 bits, giving a 16-byte key.
        derivedEncryptionKey = myPBKDF.CryptDeriveKey("RC2", "SHA", 128, Salt)

        myAlg = New RijndaelManaged
        With myAlg
            .Key = derivedEncryptionKey
            ' The 16-byte key also serves as the IV, which matches Rijndael's default 128-bit
            ' block size; an IV of another length would raise an error here.
            .IV = derivedEncryptionKey

        End With
        z = 10
        myStream = New CryptoStream(myMemoryStream, myAlg.CreateEncryptor, CryptoStreamMode.Write)

        z = 12
        myWriter = New BinaryWriter(myStream)
        z = 14
        ' BinaryWriter writes the string as a length prefix followed by its UTF-8 bytes;
        ' ReadString in the decrypt methods relies on that prefix to know how many bytes to read.
        myWriter.Write(rawKey)  ' give binaryWriter the data to be encrypted
        z = 16
        ' Pads and writes the last block; without it the memory stream would lack the final block
        ' and ToArray would return cut-off ciphertext.
        myStream.FlushFinalBlock() ' apply encryption to the binaryWriter data
        z = 18
        bOutput = myMemoryStream.ToArray() ' place the encrypted data in byte array
        z = 20
        encryptedKey = Convert.ToBase64String(bOutput) ' convert encrypted data to string for output
        Return encryptedKey

' Reached from any error above; control does not return to the main path, so the result becomes
' the TripleDES output.
handler:
        ' if an error occurs here, try another way
        WriteToLog(m_section & ".Encrypt", "Error occurred at line " & z & ".  Reason: " & Err.Description)

        Err.Clear()

        WriteToLog(m_section & ".Encrypt", "Trying D3S")
        Dim temp As String = EncryptTripleDES(rawKey)

        ' VB compares Nothing as equal to "", so a Nothing result from the Base64 fallback is also
        ' logged as a failure.
        If temp <> "" Then
            WriteToLog(m_section & ".Encrypt", "D3S succeeded")
        Else
            WriteToLog(m_section & ".Encrypt", "D3S failed")
        End If

        Return temp

    End Function

    ''' <summary>
    ''' Same steps as Encrypt but with TripleDES and a fixed IV; the result is tagged "D3S" so
    ''' Decrypt can route it, and errors fall through to EncryptBase64.
    ''' </summary>
    Public Function EncryptTripleDES(ByVal rawkey As String) As String    ' an old way to encrypt, hopefully no longer needed

        Dim myAlg As TripleDESCryptoServiceProvider
        Dim myStream As CryptoStream
        Dim myWriter As BinaryWriter
        Dim myMemoryStream As MemoryStream
        Dim bOutput() As Byte
        Dim encryptedKey As String
        Dim sPassword As String
        Dim Salt(7) As Byte
        ' Eight bytes, matching the 64-bit TripleDES block size; DecryptTripleDES declares the
        ' same bytes for its IV.
        Dim strTripleDesIV() As Byte = {&H44, &H48, &H49, &H2D, &H37, &H3E, &H3B, &H4E}

        On Error GoTo handler
        Dim z As Integer = 2 ' if last good line +1 produces an error, check the line or chars (set length of strings) that contain this line
        myMemoryStream = New MemoryStream
        sPassword = "ENCRYPTION_PASSPHRASE"
        Dim rng As New RNGCryptoServiceProvider
        Dim derivedEncryptionKey() As Byte
        Dim myPBKDF As PasswordDeriveBytes
        ' Create a new random number generator.
        z = 4
        rng.GetBytes(Salt)
        z = 6
        myPBKDF = New PasswordDeriveBytes(sPassword, Salt)
        z = 8
        derivedEncryptionKey = myPBKDF.CryptDeriveKey("RC2", "SHA", 128, Salt)

        z = 10
        myAlg = New TripleDESCryptoServiceProvider
        ' A 16-byte key gives two-key TripleDES.
        myAlg.Key = derivedEncryptionKey
        myAlg.IV = strTripleDesIV
        z = 12
        myStream = New CryptoStream(myMemoryStream, myAlg.CreateEncryptor, CryptoStreamMode.Write)

        z = 14
        myWriter = New BinaryWriter(myStream)

        z = 16
        myWriter.Write(rawkey)

        z = 18
        myStream.FlushFinalBlock()

        z = 20

        bOutput = myMemoryStream.ToArray()

        z = 22

        encryptedKey = Convert.ToBase64String(bOutput)

        Return "D3S" & encryptedKey

handler:
        Dim msg As String = "Error occurred at line " & z & ".  Reason: " & Err.Description
        ' Unlike Encrypt, this handler shows a message box before logging and falling back.
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, m_section & ".EncryptTripleDES")
        Err.Clear()

        WriteToLog(m_section & ".EncryptTripleDES", "Trying X64")
        Return EncryptBase64(rawkey)

    End Function

    ''' <summary>
    ''' Last fallback, with no cipher: the UTF-8 bytes in Base64 tagged "X64"; e.g. "ab" gives bytes
    ''' 61 62, Base64 "YWI=", result "X64YWI=". Returns Nothing if an error occurs.
    ''' </summary>
    Public Function EncryptBase64(ByVal rawKey As String) As String

        On Error GoTo handler

        Dim bOutput() As Byte
        Dim encryptedKey As String

        bOutput = System.Text.Encoding.UTF8.GetBytes(rawKey)

        encryptedKey = Convert.ToBase64String(bOutput)
        Return "X64" & encryptedKey

handler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, m_section & ".EncryptBase64")
        Return Nothing

    End Function

    ''' <summary>
    ''' Routes by the first three characters: "D3S" and "X64" strip the tag and go to the matching
    ''' method; anything else is treated as untagged Rijndael Base64.
    ''' </summary>
    Public Function Decrypt(ByVal key As String) As String
        Dim myAlg As RijndaelManaged
        Dim myStream As CryptoStream
        Dim myReader As BinaryReader
        Dim myMemoryStream As MemoryStream
        Dim bInput() As Byte
        Dim sPassword As String

        Dim Salt(7) As Byte
        ' If an error occurs, try to decrypt again with this algorithm

        On Error GoTo handler
        Dim rng As RNGCryptoServiceProvider
        Dim derivedEncryptionKey() As Byte
        Dim myPBKDF As PasswordDeriveBytes
        Dim efficiencyVersion As String
        Dim z As Integer

        If key.Length >= 2 Then
            efficiencyVersion = key.Substring(0, 3)
        Else
            efficiencyVersion = ""
        End If

        Dim encryptedKey As String
        If efficiencyVersion = "D3S" Then
            encryptedKey = key.Substring(3, key.Length - 3)

            Return DecryptTripleDES(encryptedKey)
        ElseIf efficiencyVersion = "X64" Then
            encryptedKey = key.Substring(3, key.Length - 3)

            Return DecryptBase64(encryptedKey)
        End If

        encryptedKey = key

        ' Throws on text that is not valid Base64, which sends control to the handler.
        bInput = Convert.FromBase64String(encryptedKey)

        myMemoryStream = New MemoryStream(bInput)

        sPassword = "ENCRYPTION_PASSPHRASE"

        rng = New RNGCryptoServiceProvider
        rng.GetBytes(Salt)

        myPBKDF = New PasswordDeriveBytes(sPassword, Salt)
        derivedEncryptionKey = myPBKDF.CryptDeriveKey("RC2", "SHA", 128, Salt)

        myAlg = New RijndaelManaged
        With myAlg
            .Key = derivedEncryptionKey
            .IV = derivedEncryptionKey
        End With

        myStream = New CryptoStream(myMemoryStream, myAlg.CreateDecryptor, CryptoStreamMode.Read)

        myReader = New BinaryReader(myStream)

        ' ReadString reads the length prefix written by BinaryWriter.Write, then that many
        ' decrypted bytes.
        Return myReader.ReadString ' give binaryReader data straight from memory stream

' On any error the whole untagged string is retried as TripleDES, which in turn may fall back to
' Base64.
handler:
        Dim aString As String = "Error occurred at line " & z & ".  Reason: " & Err.Description
        YSUtil_MsgBox(aString, MsgBoxResult.Ok, m_section & ".Decrypt")
        Err.Clear()

        WriteToLog(m_section & ".Decrypt", "Trying D3S")
        Return DecryptTripleDES(encryptedKey)

    End Function

    ''' <summary>
    ''' Accepts input with or without the "D3S" tag; "X64" input is passed straight to
    ''' DecryptBase64, which removes that tag itself.
    ''' </summary>
    Public Function DecryptTripleDES(ByVal key As String) As String
        Dim myAlg As TripleDESCryptoServiceProvider
        Dim myStream As CryptoStream
        Dim myReader As BinaryReader
        Dim myMemoryStream As MemoryStream
        Dim bInput() As Byte
        Dim sPassword As String
        Dim myKey As String
        Dim strTripleDesIV() As Byte = {&H44, &H48, &H49, &H2D, &H37, &H3E, &H3B, &H4E}
        Dim Salt(7) As Byte
        ' If an error occurs, try to decrypt again with this algorithm
        On Error GoTo handler

        If key.StartsWith("X64") Then
            Return DecryptBase64(key)
        End If

        Dim z As Integer = 2 ' if last good line +1 produces an error, check the line or chars (set length of strings) that contain this line
        If key.StartsWith("D3S") Then
            myKey = key.Substring(3, key.Length - 3)
        Else
            myKey = key
        End If

        bInput = Convert.FromBase64String(myKey)

        z = 4
        myMemoryStream = New MemoryStream(bInput)

        sPassword = "ENCRYPTION_PASSPHRASE"
        Dim rng As New RNGCryptoServiceProvider
        Dim derivedEncryptionKey() As Byte
        Dim myPBKDF As PasswordDeriveBytes

        z = 6
        rng.GetBytes(Salt)
        z = 8
        myPBKDF = New PasswordDeriveBytes(sPassword, Salt)
        z = 10
        derivedEncryptionKey = myPBKDF.CryptDeriveKey("RC2", "SHA", 128, Salt)

        z = 12
        myAlg = New TripleDESCryptoServiceProvider
        myAlg.Key = derivedEncryptionKey
        myAlg.IV = strTripleDesIV
        z = 14
        ' The decryptor uses the same fixed IV as EncryptTripleDES, and ReadString then reads the
        ' length-prefixed string that EncryptTripleDES wrote.
        myStream = New CryptoStream(myMemoryStream, myAlg.CreateDecryptor, CryptoStreamMode.Read)

        z = 16
        myReader = New BinaryReader(myStream)

        z = 18
        Return myReader.ReadString ' give binaryReader data straight from memory stream

' Any failure here hands the tag-stripped text to DecryptBase64, which shows its own message and
' returns Nothing if that decode fails too.
handler:
        Dim msg As String = "Error occurred at line " & z & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, m_section & ".DecryptTripleDES")
        Err.Clear()

        WriteToLog(m_section & ".DecryptTripleDES", "Trying X64")
        Return DecryptBase64(myKey)
    End Function

    ''' <summary>
    ''' Strips an optional "X64" tag and decodes Base64 to UTF-8; e.g. "X64YWI=" gives "ab". Returns
    ''' Nothing if the text is not valid Base64.
    ''' </summary>
    Public Function DecryptBase64(ByVal key As String) As String
        Dim bInput() As Byte
        Dim myKey As String

        On Error GoTo handler


        If key.StartsWith("X64") Then
            myKey = key.Substring(3, key.Length - 3)
        Else
            myKey = key
        End If

        bInput = Convert.FromBase64String(myKey)

        Return System.Text.Encoding.UTF8.GetString(bInput)

handler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, m_section & ".DecryptBase64")
        Return Nothing

    End Function

    ''' <summary>
    ''' Creates a fresh log object per message; the source passed is the section plus
    ''' ".CEncryption", and functionName already carries the section prefix.
    ''' </summary>
    Private Sub WriteToLog(ByVal functionName As String, ByVal msg As String)
        Dim Log As New ElnetoShared.CLog
        Log.SaveMessage(m_section & ".CEncryption", functionName, msg, False)
        Log = Nothing
    End Sub
End Class
