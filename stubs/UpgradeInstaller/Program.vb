' Stand-in for the vendor's UpgradeInstaller.exe: it reports what it would install and exits 0,
' or 1 when the downloaded add-in is missing.
Module Program
    Function Main(args() As String) As Integer
        Dim addIn = If(args.Length > 0, args(0), "")
        If Not File.Exists(addIn) Then
            Console.WriteLine("UpgradeInstaller: add-in not found: " & addIn)
            Return 1
        End If
        Console.WriteLine("UpgradeInstaller: would install " & addIn & " (" & New FileInfo(addIn).Length & " bytes)")
        Return 0
    End Function
End Module
