''' <summary>
''' cConfig's public calls, as the terminal's programs make them, on the test run's own registry
''' folder and the stand-in server.
''' </summary>
<Collection("px")>
Public Class cConfigTests
    <Fact>
    Public Sub Primera_execucio_crea_les_claus_amb_els_valors_per_defecte()
        ' False makes the delete do nothing when the tree is missing, so the constructor starts
        ' with no Puntxarxa key and must create each checked key with its default.
        Registry.LocalMachine.DeleteSubKeyTree("Software\Puntxarxa", False)
        Dim c As New cConfig(True)
        Dim proxy As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Puntxarxa\Proxy")
        Assert.Equal("localhost:8118", proxy.GetValue("ProxyServer"))
        Assert.Equal(1, proxy.GetValue("ProxyEnable"))
        Assert.Equal("es.pool.ntp.org", c.recuperar_clau_registre_px("sntp_server"))
        Assert.Equal("0", c.terminal)
        Assert.Equal(0L, c.usuari.id)
        ' hora_apagada_1 is checked only after guardar_registre has run.
        c.guardar_registre()
        Assert.Equal("23:59", c.recuperar_clau_registre_px("hora_apagada_1"))
    End Sub

    <Fact>
    Public Sub El_registre_desat_es_llegeix_de_nou()
        ' The values are saved through four calls: guardar_registre, guardar_usuari_registre,
        ' guardar_credit_usuari and actualitzar_valor_registre. A fresh cConfig(True) must then
        ' read all of them back.
        Dim c As New cConfig(True)
        c.terminal = "12"
        c.opac_norvofen = True
        c.guardar_registre()
        c.usuari = New cConfig.strUsuari With {.id = 5, .nomusuari = "anna", .horaRetorn = #18:45#, .tarificacio = 1, .bTarificacioGratis = True, .preu_color_a3 = 100}
        c.guardar_usuari_registre()
        c.usuari.credit = 7.25
        c.guardar_credit_usuari()
        c.actualitzar_valor_registre("offline", "1")

        Dim llegit As New cConfig(True)
        Assert.Equal("12", llegit.terminal)
        Assert.True(llegit.opac_norvofen)
        Assert.Equal("1", llegit.offline)
        Assert.Equal("anna", llegit.usuari.nomusuari)
        Assert.Equal(#18:45#, llegit.usuari.horaRetorn)
        Assert.True(llegit.usuari.bTarificacioGratis)
        Assert.Equal(100L, llegit.usuari.preu_color_a3)
        ' Zeroing the credit first shows that 7.25 comes from recuperar_credit_usuari and not from
        ' an earlier load.
        llegit.usuari.credit = 0
        llegit.recuperar_credit_usuari()
        Assert.Equal(7.25, llegit.usuari.credit)
        Assert.Equal("1", llegit.recuperar_clau_registre_px("offline"))
        ' A value that does not exist reads as the string 0, not as Nothing.
        Assert.Equal("0", llegit.recuperar_clau_registre_px("no_hi_es"))
    End Sub

    <Fact>
    Public Sub El_moneder_sense_clau_es_crea_i_es_llegeix()
        Dim c As New cConfig(True)
        ' Deleting the key named by regMoneder makes carregar_registre_moneder fall back to the
        ' defaults checked below.
        Registry.LocalMachine.DeleteSubKeyTree(c.regMoneder, False)
        c.carregar_registre_moneder()
        Assert.Equal("4", c.moneder.com)
        Assert.Equal({0, 100, 200, 5, 10, 20, 50}, c.moneder.lineas)
        Assert.Equal({12, 11, 10, 9, 8, 7}, {c.moneder.moneda200, c.moneder.moneda100, c.moneder.moneda50, c.moneder.moneda20, c.moneder.moneda10, c.moneder.moneda5})
        Assert.Equal(270, c.moneder.pLoginHeight)
    End Sub

    <Fact>
    Public Sub Les_peticions_arriben_al_servidor()
        Dim c As New cConfig() With {.servidor = Servidor.url, .mac = "px-estat"}
        c.enviar_estat(2)
        Assert.Equal(1, Servidor.comptar("estat terminal px-estat: 2"))
        Assert.Equal("OK", c.peticio_web(Servidor.url + "sql/escriure_estat_px3.php?mac=px-web&estat=3"))
        ' port_lliure returns a loopback port it has just released, so nothing listens there, and
        ' peticio_web must return an empty string rather than throw.
        Assert.Equal("", c.peticio_web("http://127.0.0.1:" + CStr(Servidor.port_lliure()) + "/sql/escriure_estat_px3.php?mac=px-web&estat=3"))
    End Sub

    <Fact>
    Public Sub El_log_afegeix_una_linia()
        ' A fresh GUID folder means the logs folder holds only this test's files, so Single fails
        ' if the two calls write to different files.
        Dim c As New cConfig() With {.appPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())}
        c.crear_log(cConfig.tipusLogs.px_error, "primer")
        c.crear_log(cConfig.tipusLogs.px_info, "segon")
        Dim linies As String() = File.ReadAllLines(Directory.GetFiles(Path.Combine(c.appPath, "logs")).Single())
        Assert.Equal(2, linies.Length)
        ' Lines are appended in call order. The second line carries the info tag and ends with the
        ' message after [-].
        Assert.StartsWith("[PX_INFO]", linies(1))
        Assert.EndsWith("[-]segon", linies(1))
    End Sub

    <Fact>
    Public Sub Les_ajudes_de_text()
        Dim c As New cConfig() With {.appPath = "C:\px", .lang = "es_ES"}
        Assert.Equal("U2Vzc2nDsw==", c.base64encode("Sessió"))
        Assert.Equal("Sessió", c.base64decode("U2Vzc2nDsw=="))
        Using dades As New MemoryStream()
            Using gzip As New Compression.GZipStream(dades, Compression.CompressionMode.Compress)
                ' è takes two bytes in UTF-8, so crèdit is 7 bytes and the whole string is
                ' compressed.
                gzip.Write(Text.Encoding.UTF8.GetBytes("crèdit"), 0, 7)
            End Using
            Assert.Equal("crèdit", c.descomprimir_string(Convert.ToBase64String(dades.ToArray())))
        End Using
        ' Input that is not base64 yields an empty string instead of an exception.
        Assert.Equal("", c.descomprimir_string("no és base64"))
        c.setFitxerLang("a.txt")
        ' fitxerLang joins appPath, Locales, lang and the file name.
        Assert.Equal("C:\px\Locales\es_ES\a.txt", c.fitxerLang)
    End Sub

    <Fact>
    Public Sub Instalar_servei_crida_sc()
        Dim c As New cConfig()
        c.instalar_servei("px prova", "/opt/px/servei.exe", True)
        Dim servei As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\px prova")
        Assert.Equal("/opt/px/servei.exe", servei.GetValue("binPath"))
        Assert.Equal("Auto", servei.GetValue("start"))
        Assert.Equal("restart/0", servei.GetValue("actions"))
    End Sub

    <Fact>
    Public Sub La_informacio_del_sistema()
        Dim c As New cConfig()
        Assert.Equal(0, c.versio_windows())
        ' nomUsuariActiu must drop the domain part before the backslash and lower-case the rest.
        Threading.Thread.CurrentPrincipal = New Security.Principal.GenericPrincipal(New Security.Principal.GenericIdentity("XARXA\Joan"), Nothing)
        Assert.Equal("joan", c.nomUsuariActiu())
    End Sub
End Class
