''' <summary>
''' Starts the stand-in server once for all tests, on a free loopback port, with the tests' own
''' data: user 7 has credit for renewals, user 8 has none. Each line it prints is kept.
''' </summary>
Public Class Servidor
    Implements IDisposable

    Public Shared url As String
    Private Shared sortida As New List(Of String)
    Private ReadOnly proces As Process

    Public Sub New()
        Dim dades As String = Path.GetTempFileName()
        File.WriteAllLines(dades, {"7;5", "8;0"})
        url = "http://127.0.0.1:" + CStr(port_lliure()) + "/"
        proces = Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "servidor.exe") + " " + url + " " + dades) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler proces.OutputDataReceived, Sub(s, e)
                                                  SyncLock sortida
                                                      sortida.Add(e.Data)
                                                  End SyncLock
                                              End Sub
        proces.BeginOutputReadLine()
        comptar("servidor: listening on " + url)
    End Sub

    Public Shared Function port_lliure() As Integer
        Dim socol As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        socol.Start()
        port_lliure = CType(socol.LocalEndpoint, Net.IPEndPoint).Port
        socol.Stop()
    End Function

    ''' <summary>How many times the server has printed this line, waiting up to 10 s for the first.</summary>
    Public Shared Function comptar(linia As String) As Integer
        For i As Integer = 1 To 100
            SyncLock sortida
                If sortida.Contains(linia) Then Return sortida.FindAll(Function(l) l = linia).Count
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Return 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proces.Kill()
    End Sub
End Class

<CollectionDefinition("px")>
Public Class ColleccioPx
    Implements ICollectionFixture(Of Servidor)
End Class
