' Stand-in for the Windows service control program sc.exe, which can't be had here. It records
' the services it is asked to create in the registry, under SYSTEM\CurrentControlSet\Services\
' NAME, one value a "option= value" pair (binPath, start, reset, actions), so that what
' cConfig.instalar_servei asked for can be read back. Calls: create NAME options, failure NAME
' options.
Module sc
    Function Main(args As String()) As Integer
        Dim clau As String = "SYSTEM\CurrentControlSet\Services\" + args(1)
        Dim servei As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(clau, True)

        If args(0) = "create" AndAlso servei Is Nothing Then
            servei = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(clau)
        ElseIf args(0) <> "failure" OrElse servei Is Nothing Then
            Console.WriteLine("[SC] " + args(0) + " " + args(1) + ": FAILED")
            Return 1
        End If

        For i As Integer = 2 To args.Length - 2 Step 2
            servei.SetValue(args(i).TrimEnd("="c), args(i + 1))
        Next
        servei.Close()
        Console.WriteLine("[SC] " + args(0) + " " + args(1) + ": SUCCESS")
        Return 0
    End Function
End Module
