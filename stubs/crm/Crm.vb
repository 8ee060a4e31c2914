' Stand-in for the CRM web API (http://crm.example/api/app/...), which this machine can't reach.
' Usage: crm PORT. It serves on PORT as the service's HTTP proxy, from crm_data.txt beside it:
' customers (code, password, the nine sign-in fields, kinds still being processed) and orders
' (customer, then the record it serves). It keeps the masters it receives and the bill numbers
' confirmed as files in its working folder.
Module Crm
    Dim simpleEnc As New SimpleEncClass("q")
    Dim customers As New List(Of String())
    Dim orders As New List(Of String())

    Sub Main(ByVal args() As String)
        For Each line In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm_data.txt"))
            Dim fields As String() = line.Split("|")
            If fields(0) = "customer" Then customers.Add(fields.Skip(1).ToArray) Else orders.Add(fields.Skip(1).ToArray)
        Next
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim answer As String
            Try
                answer = Serve(context.Request)
            Catch ex As Exception
                answer = "false"
            End Try
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ' The customer whose sign-in keys the auth key and userlogin_keysaralweb carry; none throws.
    Function SignedIn(ByVal authkey As String, ByVal userloginkey As String) As String()
        Dim auth As String() = simpleEnc.DecryptData(authkey).Split("~")
        Return customers.Single(Function(c) c(2) = auth(0) AndAlso c(6) = auth(5) AndAlso c(7) = userloginkey)
    End Function

    Function Confirmed(ByVal custcode As String) As Integer
        Return If(IO.File.Exists("confirmed_" & custcode & ".txt"), CInt(IO.File.ReadAllText("confirmed_" & custcode & ".txt")), 0)
    End Function

    Function Serve(ByVal request As Net.HttpListenerRequest) As String
        Dim query = request.QueryString
        Select Case request.Url.Segments.Last
            Case "getuserloginandwebsessionskey"
                Dim login As String() = Split(simpleEnc.DecryptData(query("custcode")), "^^")
                Dim customer = customers.Single(Function(c) c(0) = login(0) AndAlso c(1) = login(1))
                Return simpleEnc.EncryptData(Join(customer.Skip(2).Take(9).ToArray, "^^"))
            Case "GetCurrentStatusReqTable"
                Dim req As String() = query("reqstring").Split("|")
                Dim customer = SignedIn(req(0), req(1))
                Return (customer(0) = req(2) AndAlso customer(6) = req(7) AndAlso Not customer(11).Split(",").Contains(req(4))).ToString.ToLower
            Case "postsaral_masters"
                Dim json As New Web.Script.Serialization.JavaScriptSerializer
                Dim body As String = json.Deserialize(Of String)(New IO.StreamReader(request.InputStream).ReadToEnd)
                Dim compdata As Byte() = Convert.FromBase64String(json.Deserialize(Of Dictionary(Of String, Object))(body)("compdata"))
                Dim data = json.Deserialize(Of Dictionary(Of String, Object))(New IO.StreamReader(New IO.Compression.GZipStream(New IO.MemoryStream(compdata), IO.Compression.CompressionMode.Decompress)).ReadToEnd)
                Dim customer = SignedIn(Web.HttpUtility.UrlDecode(data("authstr")), CStr(data("userlogin_keysaralweb")))
                For Each master In {"gb_pty", "gb_pro", "gb_bch"}
                    If data.ContainsKey(master) Then IO.File.WriteAllText(customer(0) & "_" & master & ".txt", data(master))
                Next
                Return "true"
            Case "GetOrderDetailsForSaral"
                Dim customer = SignedIn(query("authkey"), query("userlogin_keySaralweb"))
                Dim pending = orders.Where(Function(o) o(0) = customer(0) AndAlso CInt(o(2)) > Confirmed(customer(0))).Select(Function(o) Join(o.Skip(1).ToArray, "|"))
                Return "{""orders"":""" & Join({"party|ordno|itemcode|qty"}.Concat(pending).ToArray, "!!!") & """}"
            Case "ProcessOrderPharmaSaralSuccess"
                Dim customer = SignedIn(query("authkey"), query("userlogin_keySaralweb"))
                IO.File.WriteAllText("confirmed_" & customer(0) & ".txt", query("billno"))
                Return "true"
        End Select
        Return "false"
    End Function
End Module
