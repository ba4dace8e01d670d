Imports Microsoft.Net.BITS

''' <summary>
''' Runs one licensing path chosen by the first argument and prints what it gives back; the result
''' is 0 after any known command and 2, with the usage text, for an unknown or missing one.
''' </summary>
Module Program
    ' The add-in's engine: here it prints each message it is sent.
    Private Class ConsoleBroadcaster
        Implements XDMessaging.IXDBroadcaster

        ''' <summary>
        ''' Whatever the forms or InstallUpdate send through the engine they are given lands here as
        ''' one line, channel first: channel "a" with message "b" prints "a: b".
        ''' </summary>
        Public Sub SendToChannel(channelName As String, message As String) Implements XDMessaging.IXDBroadcaster.SendToChannel
            Console.WriteLine(channelName & ": " & message)
        End Sub
    End Class

    ''' <summary>
    ''' The WinForms dialogs shown below need the main thread in a single-threaded apartment, which
    ''' this attribute sets.
    ''' </summary>
    <STAThread>
    Function Main(args() As String) As Integer
        Dim engine As New ConsoleBroadcaster
        ' With no arguments the command is "", which no case matches, so the usage text is
        ' printed.
        Dim command = If(args.Length > 0, args(0), "")
        Select Case command
            Case "status"
                ' Building CActivation loads the add-in's key; when the key does not load and the
                ' licensing service cannot be reached, the constructor itself shows the manual
                ' activation form before these lines run.
                Dim activation As New CActivation(args(1), CInt(args(2)))
                Console.WriteLine("IsInTrialMode: " & activation.IsInTrialMode())
                ' Fifteen days counted from the key's start date, never below 0: a trial started
                ' 10 days ago prints 5, one started 20 days ago prints 0, and a missing or
                ' unreadable date also prints 0.
                Console.WriteLine("DaysLeftInTrial: " & activation.DaysLeftInTrial())
            Case "trial"
                Dim form As New frmTrialMode
                form.Section = args(1)
                form.AddInId = CInt(args(2))
                form.friendlyName = args(3)
                form.AppTitle = ElnetoShared.CYSUtil.YSUtil_GetAppTitle()
                form.Engine = engine
                ' ShowDialog blocks until the form closes; its DialogResult is printed by name,
                ' such as OK or Cancel.
                Console.WriteLine("frmTrialMode: " & form.ShowDialog().ToString())
                ' Like Outlook, keep a message loop while a form that the dialog opened is open.
                For Each other As Form In Application.OpenForms
                    If other.Visible Then
                        ' Run keeps a message loop going until this form closes; the loop is then
                        ' left at once, since OpenForms has changed by then, so only the first
                        ' visible form is waited for.
                        Application.Run(other)
                        Exit For
                    End If
                Next
            Case "manual"
                Dim form As New frmManualActivation
                form.friendlyName = args(1)
                form.Key = args(2)
                ' Only a fourth argument equal to "trial", in exactly that case, asks for trial
                ' activation; any other value, or none, leaves it False.
                form.TrialActivationWanted = args.Length > 3 AndAlso args(3) = "trial"
                form.Engine = engine
                ' ShowIt(True) gives back the code the user entered; CActivation treats "" from it
                ' as no code.
                Console.WriteLine("License: " & form.ShowIt(True))
            Case "upgrade"
                Dim upgrade As New CUpgrade
                Console.WriteLine("IsUpgradeAvailable: " & upgrade.IsUpgradeAvailable(args(1), args(2)))
                Console.WriteLine("IsUpgradeAvailable (showProgress): " & upgrade.IsUpgradeAvailable(args(1), args(2), True))
                Console.WriteLine("IsNewUpgradeAvailableEx: " & upgrade.IsNewUpgradeAvailableEx(args(1), args(2)))
                ' The location is asked for with the major.minor argument, not the full version
                ' that the checks above use.
                Dim location = upgrade.UpgradeLocation(args(1), args(3))
                Console.WriteLine("UpgradeLocation: " & location)
                ' InstallUpdate runs only when a location came back; "" means none.
                If location <> "" Then upgrade.InstallUpdate(engine, location)
            Case "failed"
                Dim failures As New CUpgradeFailures
                ' The entry joins name and version with a colon: "Foo" and "1.2" give "Foo:1.2".
                failures.Add(args(1) & ":" & args(2))
                Console.WriteLine("Upgrade failure listed: " & args(1) & ":" & args(2))
            Case "download"
                ' The job is named after the local file name and carries one file, from the URL to
                ' the full path of the second argument, resolved against the current folder.
                Dim job = BackgroundCopyManager.CreateJob(IO.Path.GetFileName(args(2)))
                job.Files.Add(args(1), IO.Path.GetFullPath(args(2)))
                Dim form As New frmDownloadProgress
                form.DownloadJob = job
                form.DownloadLocation = IO.Path.GetFullPath(args(2))
                form.Engine = engine
                form.ShowDialog()
                ' The state is read after the dialog closes, so it shows where the job stood when
                ' the form was left.
                Console.WriteLine("Download job: " & job.State.ToString())
            Case "encrypt"
                Dim encryption As New CEncryption
                encryption.Section = "AddInExample"
                Dim encrypted = encryption.Encrypt(args(1))
                Console.WriteLine("Encrypted: " & encrypted)
                ' Decrypting what Encrypt returned lets the round trip be compared with the input.
                Console.WriteLine("Decrypted: " & encryption.Decrypt(encrypted))
            Case Else
                Console.WriteLine("Usage: AddInExample status <section> <addInId> | trial <section> <addInId> <friendlyName> |" &
                                  " manual <friendlyName> <code> [trial] | upgrade <addInName> <version> <major.minor> |" &
                                  " failed <addInName> <version> | download <url> <file> | encrypt <text>")
                Return 2
        End Select
        ' Known commands return 0 whatever their outcome; errors they raise are not caught here.
        Return 0
    End Function
End Module
