''' <summary>
''' Requests to the terminal system's server for the current user's session.
''' </summary>
Public Class cCom
    ''' <summary>
    ''' Asks the server to renew the session out of the user's credit. It answers "credit;HH:mm"
    ''' when it renewed; the new credit and return time are then saved in the Usuari key.
    ''' </summary>
    Public Function reactivar_sessio_credit() As Boolean
        Dim oConfig As cConfig = pxControl.oConfig
        Dim credit As Double
        Dim horaRetorn As Date
        Dim resposta As String() = oConfig.peticio_web(oConfig.servidor + "sql/reactivar_sessio_credit.php?mac=" + oConfig.mac + "&id_usuari=" + CStr(oConfig.usuari.id) + "&id_sessio=" + CStr(oConfig.usuari.idSessio)).Split(";"c)

        If resposta.Length <> 2 OrElse Not Double.TryParse(resposta(0), NumberStyles.Float, CultureInfo.InvariantCulture, credit) _
            OrElse Not Date.TryParseExact(resposta(1), "HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, horaRetorn) Then
            Return False
        End If

        oConfig.usuari.credit = credit
        oConfig.usuari.horaRetorn = horaRetorn
        oConfig.guardar_usuari_registre()
        Return True
    End Function
End Class
