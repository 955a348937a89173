' STAND-IN: a small replacement for the Tax Authority's two SOAP services (invoices, faturas, and
' transport documents, documentosTransporte), which can't be had here. It is not the authority's
' service. It listens on 127.0.0.1 only, checks the WS-Security header that ATSup builds, and
' registers what it is sent in memory while it runs.
'
' Use: mono ATServidor.exe <port> <user NIF/n> <password>

Public Class Servidor

    Private Const NsFat As String = "http://servicos.portaldasfinancas.gov.pt/faturas/"
    Private Const NsDoc As String = "https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte"

    Private ReadOnly escuta As New HttpListener
    Private ReadOnly utz, pwd, nif As String
    Private ReadOnly chave As RSA
    Private ReadOnly faturas As New HashSet(Of String)
    Private docNum As Integer

    ''' <summary>
    ''' The body of the last request received, as it arrived.
    ''' </summary>
    Public Property UltimoPedido As String

    Public Sub New(ByVal porta As Integer, ByVal utilizador As String, ByVal senha As String)
        utz = utilizador
        pwd = senha
        nif = utilizador.Split("/"c)(0)
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        chave = CType(New X509Certificate2(Path.Combine(dir, "at.pfx"), "at-servidor", X509KeyStorageFlags.Exportable).PrivateKey, RSA)
        escuta.Prefixes.Add("http://127.0.0.1:" & porta & "/")
    End Sub

    Public Sub Iniciar()
        escuta.Start()
        Dim t As New Threading.Thread(AddressOf Escutar)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub Parar()
        escuta.Close()
    End Sub

    Private Sub Escutar()
        While escuta.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = escuta.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim pedido As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
            UltimoPedido = pedido
            Dim estado As Integer = 200
            Dim resposta As String = Atender(pedido, estado)
            Console.WriteLine("{0:HH:mm:ss} {1} {2}", Date.Now, estado, resposta)
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(resposta)
            ctx.Response.StatusCode = estado
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End While
    End Sub

    ''' <summary>
    ''' Answers one SOAP request. estado becomes 500 for a fault.
    ''' </summary>
    Private Function Atender(ByVal pedido As String, ByRef estado As Integer) As String
        Dim doc As New XmlDocument
        Try
            doc.LoadXml(pedido)
        Catch ex As XmlException
            estado = 500
            Return Falha(-9, "Pedido que não é XML: " & ex.Message)
        End Try
        Dim falhaSeg As String = Autenticar(doc)
        If falhaSeg <> "" Then
            estado = 500
            Return falhaSeg
        End If
        Dim corpo As XmlElement = CType(Nodo(doc.DocumentElement, "Body"), XmlElement)
        Dim op As XmlElement = If(corpo Is Nothing, Nothing, CType(corpo.SelectSingleNode("*"), XmlElement))
        If op IsNot Nothing AndAlso op.LocalName = "RegisterInvoiceElem" Then Return Fatura(op)
        If op IsNot Nothing AndAlso op.LocalName = "envioDocumentoTransporteRequestElem" Then Return DocTra(op)
        estado = 500
        Return Falha(-9, "Operação desconhecida")
    End Function

    ''' <summary>
    ''' Reads Security/UsernameToken. The Nonce is the 128-bit key, RSA-encrypted (PKCS#1 v1.5) with
    ''' this server's public key; Password and Created are AES-128 ECB with that key. Returns "" when
    ''' the user, password and time fit, else the fault that says why.
    ''' </summary>
    Private Function Autenticar(ByVal doc As XmlDocument) As String
        Dim tok As XmlNode = Nodo(doc.DocumentElement, "UsernameToken")
        If tok Is Nothing Then Return Falha(-1, "Falta o cabeçalho Security/UsernameToken")
        Dim senha, criacao As String
        Try
            Dim aes As Aes = Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.PKCS7
            aes.Key = chave.Decrypt(Convert.FromBase64String(Nodo(tok, "Nonce").InnerText), RSAEncryptionPadding.Pkcs1)
            senha = Decifrar(aes, Nodo(tok, "Password").InnerText)
            criacao = Decifrar(aes, Nodo(tok, "Created").InnerText)
        Catch ex As Exception
            Return Falha(-2, "Cabeçalho de segurança ilegível: " & ex.Message)
        End Try
        If Nodo(tok, "Username").InnerText <> utz OrElse senha <> pwd Then Return Falha(-3, "Utilizador ou senha inválidos")
        Dim quando As Date
        If Not Date.TryParseExact(criacao, "yyyy-MM-dd'T'HH:mm:ss.fff'Z'", Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, quando) _
           OrElse Math.Abs((Date.UtcNow - quando).TotalMinutes) > 5 Then
            Return Falha(-4, "Data de criação fora do prazo de 5 minutos: " & criacao)
        End If
        Return ""
    End Function

    Private Shared Function Decifrar(ByVal aes As Aes, ByVal b64 As String) As String
        Dim dados As Byte() = Convert.FromBase64String(b64)
        Return Text.Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(dados, 0, dados.Length))
    End Function

    Private Function Fatura(ByVal op As XmlElement) As String
        Dim cod As Integer = 0
        Dim msg As String
        Dim num As String = Valor(op, "InvoiceNo")
        If Valor(op, "TaxRegistrationNumber") <> nif Then
            cod = -11 : msg = "O NIF do emitente não é o do utilizador"
        ElseIf num = "" Then
            cod = -12 : msg = "Falta o número da fatura"
        ElseIf Nodo(op, "Line") Is Nothing Then
            cod = -13 : msg = "A fatura não tem linhas"
        ElseIf Not faturas.Add(num) Then
            cod = -14 : msg = "A fatura " & num & " já foi registada"
        Else
            msg = "Fatura " & num & " registada"
        End If
        Return Envelope("<fat:RegisterInvoiceResponseElem xmlns:fat=""" & NsFat & """><ReturnCode>" & cod & "</ReturnCode><ReturnMessage>" &
                        Security.SecurityElement.Escape(msg) & "</ReturnMessage></fat:RegisterInvoiceResponseElem>")
    End Function

    Private Function DocTra(ByVal op As XmlElement) As String
        Dim cod As Integer = 0
        Dim msg As String
        Dim num As String = Valor(op, "DocumentNumber")
        Dim atc As String = ""
        If Valor(op, "TaxRegistrationNumber") <> nif Then
            cod = -21 : msg = "O NIF do emitente não é o do utilizador"
        ElseIf num = "" Then
            cod = -22 : msg = "Falta o número do documento"
        ElseIf Valor(op, "MovementStartTime") = "" Then
            cod = -23 : msg = "Falta a data de início do transporte"
        ElseIf Nodo(op, "Line") Is Nothing Then
            cod = -24 : msg = "O documento não tem linhas"
        Else
            docNum += 1
            atc = "<ATDocCodeID>" & docNum.ToString("000000000") & "</ATDocCodeID>"
            msg = "Documento " & num & " comunicado"
        End If
        Return Envelope("<doc:envioDocumentoTransporteResponseElem xmlns:doc=""" & NsDoc & """><ResponseStatus><ReturnCode>" & cod &
                        "</ReturnCode><ReturnMessage>" & Security.SecurityElement.Escape(msg) & "</ReturnMessage></ResponseStatus><DocumentNumber>" &
                        Security.SecurityElement.Escape(num) & "</DocumentNumber>" & atc & "</doc:envioDocumentoTransporteResponseElem>")
    End Function

    Private Shared Function Nodo(ByVal el As XmlNode, ByVal nome As String) As XmlNode
        Return el.SelectSingleNode(".//*[local-name()='" & nome & "']")
    End Function

    Private Shared Function Valor(ByVal el As XmlNode, ByVal nome As String) As String
        Dim n As XmlNode = Nodo(el, nome)
        Return If(n Is Nothing, "", n.InnerText.Trim())
    End Function

    Private Shared Function Falha(ByVal cod As Integer, ByVal msg As String) As String
        Return Envelope("<soap:Fault><faultcode>" & cod & "</faultcode><faultstring>" & Security.SecurityElement.Escape(msg) & "</faultstring></soap:Fault>")
    End Function

    Private Shared Function Envelope(ByVal corpo As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
               corpo & "</soap:Body></soap:Envelope>"
    End Function

End Class

Module Programa

    Sub Main(ByVal args As String())
        If args.Length < 3 Then
            Console.WriteLine("Uso: mono ATServidor.exe <porta> <utilizador NIF/n> <senha>")
            Environment.Exit(2)
        End If
        Dim srv As New Servidor(CInt(args(0)), args(1), args(2))
        srv.Iniciar()
        Console.WriteLine("ATServidor (stand-in) a escutar em http://127.0.0.1:{0}/", args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
