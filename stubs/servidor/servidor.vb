' Stand-in for the terminal system's web server, which can't be had here. It answers the two
' requests that pxTemps makes, and prints what it did:
'   sql/escriure_estat_px3.php?mac=…&estat=…  prints the terminal's state;
'   sql/reactivar_sessio_credit.php?mac=…&id_usuari=…&id_sessio=…  renews the session when the
'   user's credit covers one renewal, deducts its price and answers "credit;HH:mm" (the credit
'   left, the new return time); any other answer is a refusal.
' Usage: servidor.exe URL DATA [price] [minutes], where DATA has one "id_usuari;credit" line a
' user, and one renewal costs price (1) for minutes (30).
Module servidor
    Sub Main(args As String())
        Dim preu As Double = If(args.Length > 2, Double.Parse(args(2), CultureInfo.InvariantCulture), 1)
        Dim minuts As Integer = If(args.Length > 3, CInt(args(3)), 30)
        Dim credits As New Dictionary(Of String, Double)

        For Each linia As String In IO.File.ReadAllLines(args(1))
            Dim camps As String() = linia.Split(";"c)
            If camps.Length = 2 Then credits(camps(0).Trim()) = Double.Parse(camps(1), CultureInfo.InvariantCulture)
        Next

        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("servidor: listening on " + args(0))

        Do
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim q As Specialized.NameValueCollection = context.Request.QueryString
            Dim resposta As String = "KO"

            Select Case context.Request.Url.AbsolutePath
                Case "/sql/escriure_estat_px3.php"
                    resposta = "OK"
                    Console.WriteLine("estat terminal " + q("mac") + ": " + q("estat"))
                Case "/sql/reactivar_sessio_credit.php"
                    Dim credit As Double = 0
                    credits.TryGetValue(q("id_usuari"), credit)
                    If credit >= preu Then
                        credits(q("id_usuari")) = credit - preu
                        resposta = (credit - preu).ToString(CultureInfo.InvariantCulture) + ";" + Now.AddMinutes(minuts).ToString("HH:mm")
                    End If
                    Console.WriteLine("reactivar usuari " + q("id_usuari") + " sessio " + q("id_sessio") + ": " +
                                      If(resposta = "KO", "credit insuficient (" + credit.ToString(CultureInfo.InvariantCulture) + ")", "renovada, " + resposta))
            End Select

            Dim dades As Byte() = Text.Encoding.UTF8.GetBytes(resposta)
            context.Response.OutputStream.Write(dades, 0, dades.Length)
            context.Response.Close()
        Loop
    End Sub
End Module
