''' <summary>
''' The end-of-session alert, run from pxControl.Main as the program starts it, with the
''' registry's session and the stand-in server.
''' </summary>
<Collection("px")>
Public Class AlertaTests
    ''' <summary>Saves a session in the registry for pxControl.Main to load.</summary>
    Private Sub sessio(mac As String, id_usuari As Long, tarificacio As Byte)
        ' The server address and MAC are written as single registry values and then the whole user
        ' is saved, so pxControl.Main finds them in its own cConfig(True). Credit is not set here,
        ' and the refusal test expects it back as 0.
        Dim c As New cConfig(True)
        c.actualitzar_valor_registre("servidor", Servidor.url)
        c.actualitzar_valor_registre("mac", mac)
        c.usuari = New cConfig.strUsuari With {.id = id_usuari, .nomusuari = "prova", .idSessio = 1, .tarificacio = tarificacio, .horaRetorn = #10:30#}
        c.guardar_usuari_registre()
    End Sub

    ''' <summary>
    ''' Runs the program with accio done on its alert once it is shown, and returns the alert when
    ''' the program has ended. After 15 s the alert is closed and the test fails.
    ''' </summary>
    Private Function executar(accio As Action(Of frmAlerta)) As frmAlerta
        Dim frm As frmAlerta = Nothing
        Dim limit As New Timer With {.Interval = 15000}
        Dim mostrat As EventHandler = Nothing
        ' Application.Idle first fires once Application.Run has shown the alert and its message
        ' loop is waiting. The handler removes itself so accio runs only once, and the 15 s limit
        ' starts only from that point.
        mostrat = Sub()
                      RemoveHandler Application.Idle, mostrat
                      frm = CType(Application.OpenForms(0), frmAlerta)
                      limit.Start()
                      accio(frm)
                  End Sub
        ' Stopping the timer here is what the check after Main reads as a failure.
        AddHandler limit.Tick, Sub()
                                   limit.Stop()
                                   frm.tancar = True
                                   frm.Close()
                               End Sub
        AddHandler Application.Idle, mostrat
        ' Main blocks in Application.Run until the alert closes or the application exits.
        pxControl.Main()
        ' The limit is still enabled only if the program ended before the Tick handler stopped it.
        Assert.True(limit.Enabled, "the program did not end")
        limit.Dispose()
        Return frm
    End Function

    <Fact>
    Public Sub Sessio_lliure_es_tanca_amb_Acceptar()
        sessio("px-lliure", 8, 0)
        Dim nomesAcceptar As Boolean
        Dim frm As frmAlerta = executar(Sub(f)
                                            ' And, unlike AndAlso, reads all three Visible flags.
                                            ' A free session (tarificacio 0) must show only the
                                            ' Acceptar button.
                                            nomesAcceptar = f.cmdTancar.Visible And Not f.cmdActualizar.Visible And Not f.cmdTancarSessio.Visible
                                            f.cmdTancar.PerformClick()
                                        End Sub)
        Assert.True(nomesAcceptar)
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub Sessio_de_pagament_refusa_tancar_fins_a_finalitzar()
        sessio("px-finalitzar", 8, 1)
        Dim obert As Boolean
        executar(Sub(f)
                     ' In paid mode, Close alone must leave the alert visible, with the renewal
                     ' button shown and cmdTancar hidden. Only cmdTancarSessio ends it, and the
                     ' server must print state 0 exactly once.
                     f.Close()
                     obert = f.Visible And f.cmdActualizar.Visible And Not f.cmdTancar.Visible
                     f.cmdTancarSessio.PerformClick()
                 End Sub)
        Assert.True(obert)
        Assert.Equal(1, Servidor.comptar("estat terminal px-finalitzar: 0"))
    End Sub

    <Fact>
    Public Sub Actualitzar_credit_renova_la_sessio()
        sessio("px-renovar", 7, 1)
        ' User 7 starts with 5 in the server's data and one renewal costs the default 1. The
        ' server therefore answers 4;HH:mm, and cCom saves credit 4, which desat reads back.
        Dim frm As frmAlerta = executar(Sub(f) f.cmdActualizar.PerformClick())
        Dim desat As New cConfig(True)
        Assert.True(frm.IsDisposed)
        Assert.Equal(4, desat.usuari.credit)
        ' The saved return time, formatted as the server formats it, must match the server's
        ' printed line. State 1 is the value desbloquejar_sessio sends.
        Assert.Equal(1, Servidor.comptar("reactivar usuari 7 sessio 1: renovada, 4;" + Format(desat.usuari.horaRetorn, "HH:mm")))
        Assert.Equal(1, Servidor.comptar("estat terminal px-renovar: 1"))
    End Sub

    <Fact>
    Public Sub Actualitzar_credit_sense_credit_deixa_la_finestra_oberta()
        sessio("px-refusar", 8, 1)
        Dim obert As Boolean
        executar(Sub(f)
                     ' User 8 has 0 credit, below the price of 1, so the server answers KO. That
                     ' splits into one part, reactivar_sessio_credit returns False and nothing is
                     ' saved, which is why the credit stays 0 and the return time stays 10:30.
                     f.cmdActualizar.PerformClick()
                     obert = f.Visible And f.timer_tancar.Enabled
                     f.cmdTancarSessio.PerformClick()
                 End Sub)
        Dim desat As New cConfig(True)
        Assert.True(obert)
        Assert.Equal(0, desat.usuari.credit)
        Assert.Equal(#10:30#, desat.usuari.horaRetorn)
    End Sub

    <Fact>
    Public Sub El_temporitzador_acaba_la_sessio_un_cop()
        sessio("px-temps", 8, 1)
        ' A 100 ms interval makes the end-of-session timer fire soon. The 500 ms pause lets any
        ' repeated state line reach the output, since comptar returns as soon as the first copy
        ' appears.
        executar(Sub(f) f.timer_tancar.Interval = 100)
        Threading.Thread.Sleep(500)
        Assert.Equal(1, Servidor.comptar("estat terminal px-temps: 0"))
    End Sub
End Class
