''' <summary>
''' Start of pxTemps: loads the terminal's configuration and the user's session, then shows the
''' end-of-session alert in the session's mode.
''' </summary>
Module pxControl
    Public oConfig As cConfig
    Public oCom As cCom

    Sub Main()
        oConfig = New cConfig(True)
        oCom = New cCom()

        Dim frm As New frmAlerta
        frm.tarificacio = (oConfig.usuari.tarificacio = 1)
        Application.Run(frm)
    End Sub

    Public Sub desbloquejar_sessio()
        oConfig.enviar_estat(1)
    End Sub

    Public Sub tancar_sessio()
        oConfig.enviar_estat(0)
        Application.Exit()
    End Sub
End Module
