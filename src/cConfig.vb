' Holds the terminal's configuration and its current user session as public fields, loaded from
' and saved to a fixed tree of keys under HKEY_LOCAL_MACHINE. Callers normally construct it with
' autoLoad True, or call autoLoad, before anything else, because logging, language paths and
' server calls all build their strings from appPath, servidor and mac. The user session and the
' moneder settings live in their own subkeys, each with its own load and save methods, and several
' of these methods reuse the one class-level regKey field. The remaining members are standalone
' helpers: an HTTP GET, a file logger, Base64 and GZip decoding, Windows service control through
' sc.exe and ServiceController, and OS version checks.
Imports Microsoft.Win32
Imports System.IO

Public Class cConfig
    ''' <summary>
    ''' The numeric values run from 1 to 3; crear_log writes the member name in upper case, so
    ''' px_warning appears as "[PX_WARNING]".
    ''' </summary>
    Public Enum tipusLogs
        px_info = 1
        px_warning = 2
        px_error = 3
    End Enum

    ''' <summary>
    ''' Filled by carregar_registre_moneder from the regMoneder subkey. Every member except com is
    ''' an Integer converted from a stored string. lineas is sized 0..6 and slot 0 is never filled.
    ''' </summary>
    Public Structure strMoneder
        Dim com As String
        Dim lineas As Integer()
        Dim pLoginTop As Integer
        Dim pLoginLeft As Integer
        Dim pLoginWidth As Integer
        Dim pLoginHeight As Integer
        Dim moneda200 As Integer
        Dim moneda100 As Integer
        Dim moneda50 As Integer
        Dim moneda20 As Integer
        Dim moneda10 As Integer
        Dim moneda5 As Integer
        Dim version As Integer
    End Structure
    ''' <summary>
    ''' Mirrors the values under regUser: autoLoad reads them and guardar_usuari_registre writes
    ''' them. Several registry names differ from the field names (horaRetorn is hora_retorn,
    ''' bNavergarTarificacio is navegar_tarificacio), so renaming one side means renaming the other
    ''' in both methods.
    ''' </summary>
    Public Structure strUsuari
        Dim id As Long
        Dim nomusuari As String
        Dim edat As Byte
        Dim navegar As Byte
        Dim preferent As Byte
        Dim credit As Double
        Dim horaRetorn As Date
        'Sessio
        Dim idSessio As Long
        Dim tarificacio As Byte
        Dim horaInici As Date
        Dim horaTarificacio As Date
        Dim fiTarificacio As Boolean
        Dim bNavergarTarificacio As Boolean 'la tarificació depenent del mode
        Dim bTarificacioGratis As Boolean 'si s'està tarificant per temps gratis
        Dim minuts_gratis As Long
        Dim bTarificacioImpressions As Boolean 'la tarificació d'impressions depenent del mode
        Dim preu_bn_a4 As Long
        Dim preu_color_a4 As Long
        Dim preu_bn_a3 As Long
        Dim preu_color_a3 As Long
    End Structure
    ''' <summary>
    ''' Shared by autoLoad, guardar_registre, guardar_usuari_registre, carregar_registre_moneder and
    ''' crear_registre_moneder, each of which opens, uses and closes it. The other registry methods
    ''' declare a local regKey instead, so they leave this field alone. Calls that reassign it must
    ''' not run at the same time.
    ''' </summary>
    Dim regKey As RegistryKey

    Public appPath As String = ""

    'RUTES DE REGISTRE PER A PUNTXARXA
    Public regApp As String = "Software\Puntxarxa\"
    ''' <summary>
    ''' These paths are built once, when the field initialisers run, from the value regApp has then.
    ''' Changing regApp afterwards leaves them pointing at the old path. Each one keeps a trailing
    ''' backslash.
    ''' </summary>
    Public regPrinter As String = regApp + "Impressores\"
    Public regUser As String = regApp + "Usuari\"
    Public regIcones As String = regApp + "Icones\"
    Public regHorari As String = regApp + "Horari\"
    Public regFestius As String = regApp + "Festius\"
    Public regMoneder As String = regApp + "Moneder\"

    'VARIABLES CONFIGURACIÓ
    Public servidor As String = ""
    Public terminal As String = ""
    Public grup As String = ""
    Public client As String = ""
    Public dirLocal As String = "ftp\"
    Public unitat_treball As String
    Public lang As String = "ca_ES"

    Public fitxerLang As String 'path amb el fitxer amb els recursos de l'idioma

    ''' <summary>
    ''' Loaded by autoLoad, but guardar_registre does not write it back; actualitzar_valor_registre
    ''' is the way to persist it.
    ''' </summary>
    Public mode As Integer = 0
    Public usuari As strUsuari
    Public moneder As strMoneder
    ''' <summary>
    ''' Holds an unexpanded %...% environment variable reference; nothing in this class expands it.
    ''' </summary>
    Public iePath As String = "%ProgramFiles(x86)%\Microsoft\Edge\Application\msedge.exe"
    Public mac As String = ""
    ''' <summary>
    ''' Kept as text ("0" by default), unlike automatic, which autoLoad converts to an Integer.
    ''' </summary>
    Public offline As String
    Public automatic As Integer = 0
    Public num_terminal As String
    Public ample As String
    Public alt As String
    Public imprimir_a3 As Integer = 0 'Indica si el terminal pot imprimir a A3 - 0: No - 1: Si
    Public nom_maqueta As String = ""
    Public loginant As String = "0"
    Public crear_plantilla As Boolean = False
    Public hora_apagada_1 As String
    Public hora_apagada_2 As String
    Public opac_norvofen As Boolean = False
    Public opac As Boolean = False
    Public color1 As String = ""
    Public color2 As String = ""
    Public loginAutoEnabled As Boolean = False
    Public loginAutoInterval As Integer = 10
    Public loginAutoElapsed As Integer = 0
    Public retornOpac As Integer = 3
    Public paginaInici As String
    Public dni As Boolean = False
    Public sha_proxy As String
    Public pagina_inici As String
    ''' <summary>
    ''' Stored in the registry under the name "bloqueigOpac", not under the field name.
    ''' </summary>
    Public tipus_bloqueig_opac As Integer = 0
    Public ocultar_credit As Boolean = False


    ''' <summary>
    ''' Leaves every field at its initialiser value and reads nothing from the registry.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Chains to the empty constructor first, so the field initialisers have run before autoLoad
    ''' reads the registry.
    ''' </summary>
    Public Sub New(ByVal autoLoad As Boolean)
        Me.New()
        If autoLoad Then
            Me.autoLoad()
        End If
    End Sub
    ''' <summary>
    ''' If the application key exists, reads its values into the fields and then reads the user
    ''' subkey. Otherwise it creates the key with a full set of defaults, writes the proxy subkey,
    ''' and sets the fields to the same defaults, so the object and the registry agree.
    ''' </summary>
    Public Sub autoLoad()
        ' Opened read-only; a result of Nothing (no key yet) selects the create-defaults branch.
        regKey = Registry.LocalMachine.OpenSubKey(regApp)
        If Not (regKey Is Nothing) Then
            ' These five values are read without a default: a missing value makes GetValue return
            ' Nothing, and ToString then throws, so an existing key must contain all five.
            Me.appPath = regKey.GetValue("appPath").ToString
            Me.servidor = regKey.GetValue("servidor").ToString
            Me.client = regKey.GetValue("client").ToString
            Me.grup = regKey.GetValue("grup").ToString
            Me.terminal = regKey.GetValue("terminal").ToString
            Me.lang = regKey.GetValue("lang", "ca_ES").ToString
            ' The default is the string "0" passed through CInt; a non-numeric string stored under
            ' mode throws InvalidCastException.
            Me.mode = CInt(regKey.GetValue("mode", "0"))

            Me.mac = regKey.GetValue("mac", "").ToString
            Me.offline = regKey.GetValue("offline", "0").ToString
            Me.ample = regKey.GetValue("ample", "1280").ToString
            Me.alt = regKey.GetValue("alt", "1024").ToString
            Me.num_terminal = regKey.GetValue("num_terminal", "0").ToString
            ' When an existing key lacks "automatic", the result is 0, but a freshly created key
            ' gets "1" in the branch below.
            Me.automatic = CInt(regKey.GetValue("automatic", "0"))
            Me.imprimir_a3 = CInt(regKey.GetValue("imprimir_a3", "0"))
            Me.nom_maqueta = regKey.GetValue("nom_maqueta", "").ToString
            Me.loginant = regKey.GetValue("loginant", "0").ToString
            ' CBool accepts "true"/"false" in any letter case, which matches both these defaults
            ' and the "True"/"False" text that guardar_registre writes with Boolean.ToString.
            Me.crear_plantilla = CBool(regKey.GetValue("crear_plantilla", "false").ToString)
            Me.hora_apagada_1 = regKey.GetValue("hora_apagada_1", "23:59").ToString
            Me.hora_apagada_2 = regKey.GetValue("hora_apagada_2", "23:59").ToString
            Me.opac_norvofen = CBool(regKey.GetValue("opac_norvofen", "false").ToString)
            Me.opac = CBool(regKey.GetValue("opac", "false").ToString)
            Me.color1 = regKey.GetValue("color1", "").ToString
            Me.color2 = regKey.GetValue("color2", "").ToString
            Me.loginAutoEnabled = CBool(regKey.GetValue("loginAutoEnabled", "false").ToString)
            Me.loginAutoElapsed = CInt(regKey.GetValue("loginAutoElapsed", "0").ToString)
            Me.loginAutoInterval = CInt(regKey.GetValue("loginAutoInterval", "10").ToString)
            Me.retornOpac = CInt(regKey.GetValue("retornOpac", "3").ToString)
            Me.tipus_bloqueig_opac = CInt(regKey.GetValue("bloqueigOpac", "0").ToString)
            Me.dni = CBool(regKey.GetValue("dni", "false").ToString)
            Me.sha_proxy = regKey.GetValue("sha_proxy", "").ToString
            Me.pagina_inici = regKey.GetValue("pagina_inici", "").ToString
            Me.ocultar_credit = CBool(regKey.GetValue("ocultar_credit", "false").ToString)
            ' The key is closed before regKey is reassigned to the user subkey.
            regKey.Close()

            'usuari
            regKey = Registry.LocalMachine.OpenSubKey(Me.regUser)
            If Not (regKey Is Nothing) Then
                ' Values read without a default convert Nothing to 0 for CLng, CByte and CDbl, and
                ' to midnight of day one for CDate, so a partly filled user key still loads.
                Me.usuari.id = CLng(regKey.GetValue("id"))
                Me.usuari.nomusuari = regKey.GetValue("nomusuari").ToString
                Me.usuari.edat = CByte(regKey.GetValue("edat"))
                Me.usuari.navegar = CByte(regKey.GetValue("navegar"))
                Me.usuari.preferent = CByte(regKey.GetValue("preferent"))
                ' credit is written as Double.ToString and read back with CDbl, both in the
                ' current culture, so it round-trips while the culture stays the same.
                Me.usuari.credit = CDbl(regKey.GetValue("credit"))
                ' hora_retorn is saved as a short time only, so "14:30" reads back as 14:30 on the
                ' default date; its date part is never kept.
                Me.usuari.horaRetorn = CDate(regKey.GetValue("hora_retorn"))
                Me.usuari.idSessio = CLng(regKey.GetValue("id_sessio"))
                Me.usuari.tarificacio = CByte(regKey.GetValue("tarificacio"))
                Me.usuari.horaInici = CDate(regKey.GetValue("hora_inici"))
                Me.usuari.horaTarificacio = CDate(regKey.GetValue("hora_tarificacio"))
                Me.usuari.fiTarificacio = CBool(regKey.GetValue("fi_tarificacio", "false").ToString)
                Me.usuari.bNavergarTarificacio = CBool(regKey.GetValue("navegar_tarificacio", "false").ToString)
                Me.usuari.bTarificacioGratis = CBool(regKey.GetValue("tarificacio_gratis", "false").ToString)
                Me.usuari.minuts_gratis = CLng(regKey.GetValue("minuts_gratis"))
                Me.usuari.bTarificacioImpressions = CBool(regKey.GetValue("tarificacio_impressions", "false").ToString)
                Me.usuari.preu_bn_a4 = CLng(regKey.GetValue("preu_bn_a4"))
                Me.usuari.preu_color_a4 = CLng(regKey.GetValue("preu_color_a4"))
                Me.usuari.preu_bn_a3 = CLng(regKey.GetValue("preu_bn_a3"))
                Me.usuari.preu_color_a3 = CLng(regKey.GetValue("preu_color_a3"))
                regKey.Close()
            Else
                ' An id of 0 marks "no user"; the other usuari fields keep whatever they held
                ' before.
                Me.usuari.id = 0
            End If


        Else
            ' The appPath written here is whatever the field holds at this point, which is ""
            ' unless it was set before autoLoad was called.
            regKey = Registry.LocalMachine.CreateSubKey(Me.regApp, RegistryKeyPermissionCheck.Default)
            regKey.SetValue("actualitzant", "0", RegistryValueKind.String)
            regKey.SetValue("admin_imprimir", "0", RegistryValueKind.String)
            regKey.SetValue("alt", "1024", RegistryValueKind.String)
            regKey.SetValue("ample", "1280", RegistryValueKind.String)
            regKey.SetValue("appPath", Me.appPath, RegistryValueKind.String)
            regKey.SetValue("automatic", "1", RegistryValueKind.String)
            regKey.SetValue("client", "0", RegistryValueKind.String)
            regKey.SetValue("crear_plantilla", "false", RegistryValueKind.String)
            ' Several values written in this block (actualitzant, admin_imprimir, dia_reserva,
            ' proxima_reserva, xarxa and others) are not copied into fields by autoLoad;
            ' recuperar_clau_registre_px reads them by name.
            regKey.SetValue("dia_reserva", "", RegistryValueKind.String)
            regKey.SetValue("estat_terminal", "0", RegistryValueKind.String)
            regKey.SetValue("grup", "0", RegistryValueKind.String)
            regKey.SetValue("hora_reserva", "", RegistryValueKind.String)
            regKey.SetValue("imprimir_a3", "0", RegistryValueKind.String)
            regKey.SetValue("lang", "ca_ES", RegistryValueKind.String)
            regKey.SetValue("loginant", "0", RegistryValueKind.String)
            regKey.SetValue("mac", "", RegistryValueKind.String)
            regKey.SetValue("mode", "0", RegistryValueKind.String)
            regKey.SetValue("nom_maqueta", "", RegistryValueKind.String)
            regKey.SetValue("num_terminal", "0", RegistryValueKind.String)
            regKey.SetValue("offline", "0", RegistryValueKind.String)
            regKey.SetValue("pagina_inici", "", RegistryValueKind.String)
            regKey.SetValue("proxima_reserva", "", RegistryValueKind.String)
            regKey.SetValue("servidor", "", RegistryValueKind.String)
            regKey.SetValue("sntp_server", "es.pool.ntp.org", RegistryValueKind.String)
            regKey.SetValue("terminal", "0", RegistryValueKind.String)
            regKey.SetValue("tipus_sessio", "", RegistryValueKind.String)
            regKey.SetValue("xarxa", "", RegistryValueKind.String)
            regKey.SetValue("opac_norvofen", "false", RegistryValueKind.String)
            regKey.SetValue("opac", "false", RegistryValueKind.String)
            regKey.SetValue("hora_apagada_1", "23:59", RegistryValueKind.String)
            regKey.SetValue("hora_apagada_2", "23:59", RegistryValueKind.String)
            regKey.SetValue("color1", "", RegistryValueKind.String)
            regKey.SetValue("color2", "", RegistryValueKind.String)
            regKey.SetValue("loginAutoEnabled", "false", RegistryValueKind.String)
            regKey.SetValue("loginAutoInterval", "10", RegistryValueKind.String)
            regKey.SetValue("loginAutoElapsed", "0", RegistryValueKind.String)
            regKey.SetValue("retornOpac", "3", RegistryValueKind.String)
            regKey.SetValue("bloqueigOpac", "0", RegistryValueKind.String)
            regKey.SetValue("dni", "false", RegistryValueKind.String)
            regKey.SetValue("sha_proxy", "", RegistryValueKind.String)
            regKey.SetValue("ocultar_credit", "false", RegistryValueKind.String)


            regKey.Close()

            ' Created under the application key; ProxyEnable is written as a DWORD, unlike the
            ' string values above.
            regKey = Registry.LocalMachine.CreateSubKey(Me.regApp + "\Proxy", RegistryKeyPermissionCheck.Default)
            regKey.SetValue("ProxyEnable", 1, RegistryValueKind.DWord)
            regKey.SetValue("ProxyOverride", "puntxarxa.*;norvofen.*;<local>", RegistryValueKind.String)
            regKey.SetValue("ProxyServer", "localhost:8118", RegistryValueKind.String)

            regKey.Close()

            ' Only the configuration fields are set; usuari keeps its default, id 0, and moneder
            ' stays unloaded until carregar_registre_moneder runs.
            Me.servidor = ""
            Me.client = "0"
            Me.grup = "0"
            Me.terminal = "0"
            Me.lang = "ca_ES"
            Me.mode = 0
            Me.mac = ""
            Me.offline = "0"
            Me.automatic = 1
            Me.num_terminal = "0"

            Me.ample = "1280"
            Me.alt = "1024"
            Me.imprimir_a3 = 0
            Me.nom_maqueta = ""

            Me.loginant = "0"
            Me.crear_plantilla = False
            Me.hora_apagada_1 = "23:59"
            Me.hora_apagada_2 = "23:59"
            Me.opac_norvofen = False
            Me.opac = False
            Me.color1 = ""
            Me.color2 = ""
            Me.loginAutoEnabled = False
            Me.loginAutoInterval = 10
            Me.loginAutoElapsed = 0
            Me.retornOpac = 3
            Me.tipus_bloqueig_opac = 0
            Me.dni = False

            Me.sha_proxy = ""
            Me.pagina_inici = ""
            Me.ocultar_credit = False
        End If


    End Sub
    ''' <summary>
    ''' Sends a GET and returns the body decoded as UTF-8. Any exception, including a timeout,
    ''' returns "", so callers cannot tell an empty body from a failed request.
    ''' </summary>
    Public Function peticio_web(ByVal URL As String, Optional ByVal TimeoutSeconds As Integer = 10) As String
        Dim strResponse As System.Net.WebResponse
        Dim responseString As String = ""
        Dim receiveStream As Stream
        Dim encode As System.Text.Encoding

        ' The suffix starts with "&", so URL must already carry a query string. For example,
        ' "x.php?mac=1" at 09:05:07 becomes "x.php?mac=1&nocache=090507", which changes every
        ' second and keeps caches from serving an old copy.
        URL = URL + "&nocache=" + Format(Now, "hhmmss")
        Try
            Dim httpWebRequest As System.Net.WebRequest = System.Net.WebRequest.Create(URL)
            ' Seconds are converted to the milliseconds that WebRequest.Timeout expects, so 10
            ' becomes 10000.
            httpWebRequest.Timeout = TimeoutSeconds * 1000

            strResponse = httpWebRequest.GetResponse()

            ' Pick up the response:
            receiveStream = strResponse.GetResponseStream()
            ' UTF-8 is used whatever charset the response declares.
            encode = System.Text.Encoding.GetEncoding("utf-8")

            Dim readStream As StreamReader = New StreamReader(receiveStream, encode)
            responseString = readStream.ReadToEnd()

            If Not (strResponse Is Nothing) Then
                strResponse.Close()
            End If
        Catch
            responseString = ""
        End Try
        Return responseString
    End Function

    ''' <summary>
    ''' Appends one line to &lt;appPath&gt;\logs\&lt;assembly name&gt;.log. On Error Resume Next
    ''' skips any failing step (creating the directory, a locked file), so logging never raises an
    ''' error to the caller and may silently write nothing.
    ''' </summary>
    Public Sub crear_log(ByVal tipus As tipusLogs, Optional ByVal strMissatge As String = "")
        On Error Resume Next
        Dim strNomApp As String = My.Application.Info.AssemblyName
        Dim strMessage As String
        Dim file As System.IO.StreamWriter

        ' Depends on appPath having been loaded; if it is still "", the path becomes "\logs",
        ' relative to the current drive's root.
        If Not My.Computer.FileSystem.DirectoryExists(Me.appPath + "\logs") Then
            My.Computer.FileSystem.CreateDirectory(Me.appPath + "\logs")
        End If

        Dim pathFile As String = Me.appPath + "\logs\" + strNomApp + ".log"

        ' Create a writer and open the file:
        strMessage = "[" + UCase(tipus.ToString()) + "]" & Now & "[-]" + strMissatge
        ' True opens the file in append mode, so the file keeps growing; nothing here rotates or
        ' trims it.
        file = My.Computer.FileSystem.OpenTextFileWriter(pathFile, True)

        file.WriteLine(strMessage)
        file.Close()
    End Sub

    ''' <summary>
    ''' Empty or whitespace-only input returns "" without encoding. Any other input is encoded
    ''' whole, spaces included, as UTF-8 bytes and then Base64, so "abc" gives "YWJj".
    ''' </summary>
    Public Function base64encode(ByVal data As String) As String
        Dim encData As String = ""

        If (Trim(data) <> "") Then
            Dim encDataByte As Byte()
            encDataByte = System.Text.Encoding.UTF8.GetBytes(data)
            encData = System.Convert.ToBase64String(encDataByte)
        End If

        Return encData
    End Function

    ''' <summary>
    ''' The inverse of base64encode; blank input returns "". FromBase64String throws FormatException
    ''' on input that is not valid Base64, and this method does not catch it.
    ''' </summary>
    Public Function base64decode(ByVal data As String) As String
        Dim decData As String = ""

        If (Trim(data) <> "") Then
            Dim decDataByte As Byte()
            decDataByte = System.Convert.FromBase64String(data)
            decData = System.Text.Encoding.UTF8.GetString(decDataByte)
        End If


        Return decData
    End Function

    ''' <summary>
    ''' Refreshes only usuari.credit from the user subkey. The subkey must exist, because OpenSubKey
    ''' returns Nothing when it is absent.
    ''' </summary>
    Public Sub recuperar_credit_usuari()
        Dim regKey As Microsoft.Win32.RegistryKey

        regKey = Registry.LocalMachine.OpenSubKey(Me.regUser)
        Me.usuari.credit = CDbl(regKey.GetValue("credit"))
        regKey.Close()
    End Sub
    ''' <summary>
    ''' Opens the user subkey for writing. SetValue with a Double and no value kind stores it as a
    ''' string, which recuperar_credit_usuari and autoLoad read back with CDbl.
    ''' </summary>
    Public Sub guardar_credit_usuari()
        Dim regKey As Microsoft.Win32.RegistryKey

        regKey = Registry.LocalMachine.OpenSubKey(Me.regUser, True)
        regKey.SetValue("credit", Me.usuari.credit)
        regKey.Close()
    End Sub
    ''' <summary>
    ''' Writes a single string value to the application key; the matching field in this object is
    ''' not updated, so the caller must set it too if the object should agree.
    ''' </summary>
    Public Sub actualitzar_valor_registre(ByVal strNomValor As String, ByVal Valor As String)
        Dim regKey As Microsoft.Win32.RegistryKey

        regKey = Registry.LocalMachine.OpenSubKey(Me.regApp, True)
        regKey.SetValue(strNomValor, Valor, RegistryValueKind.String)

        regKey.Close()
    End Sub
    ''' <summary>
    ''' Returns strDefecte when the value is absent, so reading a name that was never written gives
    ''' "0" unless another default is passed.
    ''' </summary>
    Public Function recuperar_clau_registre_px(ByVal strNomClau As String, Optional ByVal strDefecte As String = "0") As String
        Dim Valor As String = ""
        Dim regKey As Microsoft.Win32.RegistryKey

        regKey = Registry.LocalMachine.OpenSubKey(Me.regApp, True)
        Valor = regKey.GetValue(strNomClau, strDefecte).ToString()

        regKey.Close()

        Return Valor
    End Function

    ''' <summary>
    ''' CreateSubKey opens the key for writing, or creates it. Only the fourteen values below are
    ''' written; the others, such as servidor, mac, mode and opac, keep their stored values.
    ''' </summary>
    Public Sub guardar_registre()
        regKey = Registry.LocalMachine.CreateSubKey(Me.regApp)

        If Not (regKey Is Nothing) Then
            regKey.SetValue("alt", Me.alt)
            regKey.SetValue("ample", Me.ample)
            regKey.SetValue("appPath", Me.appPath)
            regKey.SetValue("client", Me.client)
            regKey.SetValue("grup", Me.grup)
            regKey.SetValue("lang", Me.lang)
            regKey.SetValue("num_terminal", Me.num_terminal)
            regKey.SetValue("terminal", Me.terminal)
            ' Stored as a string so that CInt in autoLoad reads it back.
            regKey.SetValue("automatic", Me.automatic.ToString)
            regKey.SetValue("nom_maqueta", Me.nom_maqueta)
            regKey.SetValue("opac_norvofen", Me.opac_norvofen.ToString)
            regKey.SetValue("hora_apagada_1", Me.hora_apagada_1)
            regKey.SetValue("hora_apagada_2", Me.hora_apagada_2)
            regKey.SetValue("pagina_inici", Me.pagina_inici)
            regKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' SetValue without a value kind stores an Int32 as a DWORD and the Long, Byte, Double and Date
    ''' values here as strings, which autoLoad converts back with CLng, CByte, CDbl and CDate.
    ''' </summary>
    Public Sub guardar_usuari_registre()
        regKey = Registry.LocalMachine.CreateSubKey(Me.regUser)

        If Not (regKey Is Nothing) Then
            regKey.SetValue("id", Me.usuari.id)
            regKey.SetValue("nomusuari", Me.usuari.nomusuari)
            regKey.SetValue("edat", Me.usuari.edat)
            regKey.SetValue("navegar", Me.usuari.navegar)
            regKey.SetValue("preferent", Me.usuari.preferent)
            regKey.SetValue("credit", Me.usuari.credit)
            ' Only the short time is saved, for example "14:30"; see the matching read in
            ' autoLoad.
            regKey.SetValue("hora_retorn", FormatDateTime(Me.usuari.horaRetorn, DateFormat.ShortTime))
            regKey.SetValue("id_sessio", Me.usuari.idSessio)
            regKey.SetValue("tarificacio", Me.usuari.tarificacio)
            ' The Date is stored as its current-culture text and parsed again by CDate, so the
            ' culture must be the same at save and at load.
            regKey.SetValue("hora_inici", Me.usuari.horaInici)
            regKey.SetValue("hora_tarificacio", Me.usuari.horaTarificacio)
            regKey.SetValue("fi_tarificacio", Me.usuari.fiTarificacio.ToString)
            regKey.SetValue("navegar_tarificacio", Me.usuari.bNavergarTarificacio.ToString)
            regKey.SetValue("tarificacio_gratis", Me.usuari.bTarificacioGratis.ToString)
            regKey.SetValue("minuts_gratis", Me.usuari.minuts_gratis)
            regKey.SetValue("tarificacio_impressions", Me.usuari.bTarificacioImpressions.ToString)
            regKey.SetValue("preu_bn_a4", Me.usuari.preu_bn_a4)
            regKey.SetValue("preu_color_a4", Me.usuari.preu_color_a4)
            regKey.SetValue("preu_bn_a3", Me.usuari.preu_bn_a3)
            regKey.SetValue("preu_color_a3", Me.usuari.preu_color_a3)
            regKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Loads moneder from its subkey, first creating the subkey with defaults if it is missing.
    ''' Every value except com goes through CInt, so a missing value reads as 0, while a missing com
    ''' makes ToString throw.
    ''' </summary>
    Public Sub carregar_registre_moneder()
        regKey = Registry.LocalMachine.OpenSubKey(Me.regMoneder)

        If regKey Is Nothing Then
            Me.crear_registre_moneder()
            ' crear_registre_moneder reassigns and closes the shared regKey, so the key has to be
            ' opened again here before it is read.
            regKey = Registry.LocalMachine.OpenSubKey(Me.regMoneder)
        End If

        Me.moneder.com = regKey.GetValue("com").ToString
        Me.moneder.version = CInt(regKey.GetValue("version"))
        ' ReDim with 6 gives indices 0..6; the loop fills 1..6 from linia1..linia6, and index 0
        ' stays 0.
        ReDim Me.moneder.lineas(6)

        For i = 1 To 6
            Me.moneder.lineas(i) = CInt(regKey.GetValue("linia" + CStr(i)))
        Next

        Me.moneder.moneda200 = CInt(regKey.GetValue("moneda200"))
        Me.moneder.moneda100 = CInt(regKey.GetValue("moneda100"))
        Me.moneder.moneda50 = CInt(regKey.GetValue("moneda50"))
        Me.moneder.moneda20 = CInt(regKey.GetValue("moneda20"))
        Me.moneder.moneda10 = CInt(regKey.GetValue("moneda10"))
        Me.moneder.moneda5 = CInt(regKey.GetValue("moneda5"))

        Me.moneder.pLoginTop = CInt(regKey.GetValue("pLoginTop"))
        Me.moneder.pLoginLeft = CInt(regKey.GetValue("pLoginLeft"))
        Me.moneder.pLoginWidth = CInt(regKey.GetValue("pLoginWidth"))
        Me.moneder.pLoginHeight = CInt(regKey.GetValue("pLoginHeight"))
        regKey.Close()
    End Sub
    ''' <summary>
    ''' Writes the default moneder values, all as strings, which carregar_registre_moneder reads
    ''' back through CInt.
    ''' </summary>
    Private Sub crear_registre_moneder()
        regKey = Registry.LocalMachine.CreateSubKey(Me.regMoneder)
        If Not (regKey Is Nothing) Then
            regKey.SetValue("com", "4")
            regKey.SetValue("linia1", "100", RegistryValueKind.String)
            regKey.SetValue("linia2", "200", RegistryValueKind.String)
            regKey.SetValue("linia3", "5", RegistryValueKind.String)
            regKey.SetValue("linia4", "10", RegistryValueKind.String)
            regKey.SetValue("linia5", "20", RegistryValueKind.String)
            regKey.SetValue("linia6", "50", RegistryValueKind.String)

            regKey.SetValue("pLoginTop", "170", RegistryValueKind.String)
            regKey.SetValue("pLoginLeft", "5", RegistryValueKind.String)
            regKey.SetValue("pLoginWidth", "396", RegistryValueKind.String)
            regKey.SetValue("pLoginHeight", "270", RegistryValueKind.String)

            regKey.SetValue("moneda200", "12", RegistryValueKind.String)
            regKey.SetValue("moneda100", "11", RegistryValueKind.String)
            regKey.SetValue("moneda50", "10", RegistryValueKind.String)
            regKey.SetValue("moneda20", "9", RegistryValueKind.String)
            regKey.SetValue("moneda10", "8", RegistryValueKind.String)
            regKey.SetValue("moneda5", "7", RegistryValueKind.String)

            regKey.SetValue("version", "1", RegistryValueKind.String)

            regKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Reports a status byte to the server with a GET built from servidor, which is used as a plain
    ''' URL prefix and so must end with "/". The response is ignored, the call blocks for up to 10
    ''' seconds, and failures pass silently because peticio_web returns "".
    ''' </summary>
    Public Sub enviar_estat(ByVal estat As Byte)
        Dim dadesGet As String = ""

        dadesGet = Me.servidor + "sql/escriure_estat_px3.php?mac=" + Me.mac + "&estat=" + CStr(estat)
        peticio_web(dadesGet, 10)
    End Sub
    ''' <summary>
    ''' Builds the path from appPath and lang; for example "C:\app", "ca_ES" and "menu.xml" give
    ''' "C:\app\Locales\ca_ES\menu.xml".
    ''' </summary>
    Public Sub setFitxerLang(ByVal strNom As String)
        Me.fitxerLang = Me.appPath + "\Locales\" + Me.lang + "\" + strNom
    End Sub


    ''' <summary>
    ''' A blank name does nothing. Quotes are stripped from the name and the path before they are
    ''' wrapped in quotes, so the command line stays well formed. sc.exe needs the space after each
    ''' "=" as written. Each Shell call waits up to 2000 ms and its result is not checked.
    ''' </summary>
    Public Sub instalar_servei(ByVal nomServei As String, ByVal exePath As String, Optional ByVal bFailure As Boolean = False, Optional ByVal opStart As String = "Auto")
        Dim numEspera As Integer = 2000

        If (Trim(nomServei) <> "") Then
            Shell("sc.exe create " + Chr(34) + nomServei.Replace(Chr(34), "") + Chr(34) + " binPath= " + Chr(34) + exePath.Replace(Chr(34), "") + Chr(34) + " start= " + opStart, AppWinStyle.Hide, True, numEspera)
            If (bFailure) Then
                ' Makes the service restart immediately (restart/0) after any failure, with the
                ' failure count reset period set to 0.
                Shell("sc.exe failure " + Chr(34) + nomServei.Replace(Chr(34), "") + Chr(34) + " reset= 0 actions= restart/0", AppWinStyle.Hide, True, numEspera)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stops the service through op_servei before sc.exe deletes it. op_servei does not wait, so
    ''' the service may still be stopping when the delete runs.
    ''' </summary>
    Public Sub eliminar_servei(ByVal nomServei As String)
        Dim numEspera As Integer = 2000

        If (Trim(nomServei) <> "") Then
            Me.op_servei(nomServei, False)
            Shell("sc.exe delete " + Chr(34) + nomServei.Replace(Chr(34), "") + Chr(34), AppWinStyle.Hide, True, numEspera)
        End If
    End Sub
    ''' <summary>
    ''' Stops the service, then runs "sc config ... start= disabled" through shell execute with the
    ''' runas verb, which can show an elevation prompt. Process.Start returns without waiting for sc
    ''' to finish.
    ''' </summary>
    Public Sub disable_servei(ByVal nomServei As String)
        If (Trim(nomServei) <> "") Then
            Me.op_servei(nomServei, False)
            Dim processInfo As New System.Diagnostics.ProcessStartInfo
            processInfo.FileName = "sc"
            processInfo.Verb = "runas"
            processInfo.Arguments = "config " + Chr(34) + nomServei.Replace(Chr(34), "") + Chr(34) + " start= disabled"
            processInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
            processInfo.UseShellExecute = True
            System.Diagnostics.Process.Start(processInfo)

        End If
    End Sub
    ''' <summary>
    ''' A name with no installed service makes ServiceController.Status throw
    ''' InvalidOperationException, and this method does not catch it.
    ''' </summary>
    Public Function estat_servei(ByVal nomServei As String) As System.ServiceProcess.ServiceControllerStatus
        Dim resultat As System.ServiceProcess.ServiceControllerStatus
        Dim scServei As System.ServiceProcess.ServiceController

        scServei = New System.ServiceProcess.ServiceController(nomServei)
        resultat = scServei.Status
        scServei.Close()

        Return resultat
    End Function

    ''' <summary>
    ''' Starts the service only if it is Stopped, so a Paused or pending service is left as it is.
    ''' Stops it only when it is not Stopped and reports CanStop. Neither branch waits for the new
    ''' status, so the service may still be StartPending or StopPending when the method returns.
    ''' </summary>
    Public Sub op_servei(ByVal nomServei As String, ByVal bActivar As Boolean)
        Dim scServei As System.ServiceProcess.ServiceController

        If Not (Trim(nomServei) = "") Then
            scServei = New System.ServiceProcess.ServiceController(nomServei)

            If bActivar Then
                If scServei.Status = System.ServiceProcess.ServiceControllerStatus.Stopped Then
                    scServei.Start()
                End If
            Else
                If Not (scServei.Status = System.ServiceProcess.ServiceControllerStatus.Stopped) And scServei.CanStop Then
                    scServei.Stop()
                End If
            End If
            scServei.Close()
        End If
    End Sub

    ''' <summary>
    ''' Expects Base64 text of GZip-compressed data and returns the decompressed text. Empty input,
    ''' bad Base64 or a corrupt stream all return "". StreamReader defaults to UTF-8 unless a
    ''' byte-order mark says otherwise.
    ''' </summary>
    Public Function descomprimir_string(ByVal dadesZip As String) As String
        Dim resultat As String = ""

        If dadesZip <> "" Then
            Try

                Dim decDataByte As Byte()
                decDataByte = Convert.FromBase64String(dadesZip)

                Using memDesComprimit As MemoryStream = New MemoryStream(decDataByte)
                    Using descomprimir As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(memDesComprimit, System.IO.Compression.CompressionMode.Decompress)
                        Using objReader As StreamReader = New StreamReader(descomprimir)
                            resultat = objReader.ReadToEnd()
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                resultat = ""

            End Try
        End If
        Return resultat
    End Function

    ''' <summary>
    ''' Matches substrings of the lower-cased OS name; "Microsoft Windows 10 Pro" gives 10, any name
    ''' containing "windows 8" (8.1 included) gives 8, and an unmatched name gives 0.
    ''' </summary>
    Public Function versio_windows() As Integer
        Dim resultat As Integer

        If (My.Computer.Info.OSFullName.ToLower.Contains("windows 11")) Then
            resultat = 11
        ElseIf (My.Computer.Info.OSFullName.ToLower.Contains("windows 10")) Then
            resultat = 10
        ElseIf (My.Computer.Info.OSFullName.ToLower.Contains("windows 8")) Or (My.Computer.Info.OSFullName.ToLower.Contains("windows 8.1")) Or (My.Computer.Info.OSFullName.ToLower.Contains("windows 8.2")) Then
            resultat = 8
        ElseIf (My.Computer.Info.OSFullName.ToLower.Contains("windows 7")) Then
            resultat = 7
        Else
            resultat = 0
        End If

        Return resultat
    End Function

    ''' <summary>
    ''' Returns 1 when "pro" appears anywhere in the lower-cased OS name, as in "Windows 10 Pro",
    ''' and 2 otherwise, as in "Windows 10 Home".
    ''' </summary>
    Public Function versio_so_edicio() As Byte
        'Obtenir l'edició del Windows
        Dim resultat As Byte

        If (My.Computer.Info.OSFullName.ToLower.Contains("pro")) Then
            resultat = 1
        Else
            resultat = 2
        End If
        versio_so_edicio = resultat
    End Function

    ''' <summary>
    ''' Uses Environment.OSVersion: 6.1 gives 7, 6.2 or 6.3 gives 8, and every other version,
    ''' including major 5 or anything other than 6, gives 0.
    ''' </summary>
    Public Function versio_so() As Byte
        'Obtenir versió del Windows
        Dim resultat As Byte

        Dim vMajor As Integer = Environment.OSVersion.Version.Major
        Dim vMenor As Integer = Environment.OSVersion.Version.Minor
        '5 = XP
        '6=Win7
        resultat = 0
        If (vMajor = 6) Then
            If (vMenor = 1) Then
                resultat = 7
            ElseIf (vMenor = 2) Or (vMenor = 3) Then
                resultat = 8
            End If
        End If

        Return resultat
    End Function


    ''' <summary>
    ''' Strips any domain or machine prefix and lower-cases the rest, so "DOMAIN\User" gives "user".
    ''' With no backslash, LastIndexOf returns -1 and Substring(0) keeps the whole name.
    ''' </summary>
    Public Function nomUsuariActiu() As String
        Dim uName As String = My.User.Name
        Dim nomUsuari As String
        Dim resultat As String
        Dim pos As Integer = uName.LastIndexOf("\")
        nomUsuari = uName.Substring(pos + 1)

        resultat = LCase(nomUsuari)

        Return resultat
    End Function
End Class
