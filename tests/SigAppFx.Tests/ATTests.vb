Imports System.Threading
Imports System.Xml

''' <summary>
''' Starts the authority's stand-in (stubs/ATServidor) on a free local port for the AT tests.
''' </summary>
Public Class ServidorAT
    Implements IDisposable

    Public Const Utz As String = "999999990/1"
    Public Const Pwd As String = "segredo"
    Public ReadOnly Url As String
    Public ReadOnly Srv As ATServidor.Servidor

    Public Sub New()
        ' Port 0 makes the OS pick a free loopback port; the listener is stopped at once only so
        ' the server can bind that same port number.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim porta As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' The trailing slash matters: Sup passes this address to AcePrp, and J4, J7 and J8 set it
        ' as the Url of the service proxies.
        Url = "http://127.0.0.1:" & porta & "/"
        Srv = New ATServidor.Servidor(porta, Utz, Pwd)
        Srv.Iniciar()
    End Sub

    ''' <summary>
    ''' xUnit builds one ServidorAT for the whole ATTests class and disposes it after the last test,
    ''' so every test talks to the same running server.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Srv.Parar()
    End Sub

End Class

''' <summary>
''' The server is shared and remembers what it has received, so a repeated document number is
''' refused; the tests therefore get their numbers from NovoNum and only reuse one on purpose.
''' </summary>
Public Class ATTests
    Implements IClassFixture(Of ServidorAT)

    Private ReadOnly srv As ServidorAT
    ''' <summary>
    ''' xUnit creates a new ATTests instance for each test, so the counter must be Shared to stay
    ''' unique across the run; Interlocked keeps it correct if calls overlap.
    ''' </summary>
    Private Shared num As Integer
    ''' <summary>
    ''' The certificate files are looked up in the test output directory, not the working directory.
    ''' </summary>
    Private Shared ReadOnly Cli As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cliente.pfx")
    Private Shared ReadOnly AtCer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "at.cer")

    Public Sub New(ByVal s As ServidorAT)
        srv = s
    End Sub

    ''' <summary>An ATSup as a caller prepares it: certificates, then access.</summary>
    Private Function Sup() As Object
        ' The object is created by ProgID and every member call on it is resolved late-bound at
        ' run time, so a misspelt member only fails when the line runs.
        Dim at As Object = CreateObject("SigAppFx.ATSup")
        at.CerPrp(Cli, "cliente", AtCer)
        at.AcePrp(ServidorAT.Utz, ServidorAT.Pwd, srv.Url)
        Return at
    End Function

    ''' <summary>
    ''' Interlocked.Increment returns the new value, so the first call with "FT" gives "FT T/1", the
    ''' next "FT T/2", and so on.
    ''' </summary>
    Private Shared Function NovoNum(ByVal pre As String) As String
        Return pre & " T/" & Interlocked.Increment(num)
    End Function

    ''' <summary>
    ''' The totals agree with the single line: a base of 100 at 23% gives tax 23, net 100 and gross
    ''' 123, the three values passed to TotIns.
    ''' </summary>
    Private Shared Function Fatura(ByVal at As Object, Optional ByVal doc As String = "") As Object
        Dim fac As Object = at.RobCon("FAC")
        fac.Nif = "999999990" : fac.Doc = If(doc = "", NovoNum("FT"), doc) : fac.Dta = "2026-12-01" : fac.Tdo = "FS" : fac.Sit = "A"
        fac.CliIns("123456789")
        fac.LinIns("C", 100, 23)
        fac.TotIns(23, 100, 123)
        Return fac
    End Function

    ''' <summary>
    ''' The start time is set one hour after Now, so it always lies in the future when the document
    ''' is sent.
    ''' </summary>
    Private Shared Function Documento(ByVal at As Object) As Object
        Dim doc As Object = at.RobCon("DOCTRA")
        doc.Nif = "999999990" : doc.Emp = "Empresa" : doc.Doc = NovoNum("GT") : doc.Dta = "2026-12-01"
        doc.Tdo = "GA" : doc.Sit = "T" : doc.DthIni = Now.AddHours(1).ToString()
        doc.LinIns("Parafusos", 10, "UN", 0.5)
        Return doc
    End Function

    ''' <summary>
    ''' Only the server's most recent request is kept, so this must be read right after the send it
    ''' checks.
    ''' </summary>
    Private Function Pedido() As XmlDocument
        Dim x As New XmlDocument
        x.LoadXml(srv.Srv.UltimoPedido)
        Return x
    End Function

    ''' <summary>
    ''' Returning Nothing for a path that matches no node lets the tests tell an absent element
    ''' (Assert.Null) apart from an empty one ("").
    ''' </summary>
    Private Shared Function Txt(ByVal x As XmlNode, ByVal caminho As String) As String
        Dim n As XmlNode = x.SelectSingleNode(caminho)
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    <Fact>
    Sub J1_CerPerCon_da_a_validade_do_certificado_do_cliente()
        Dim at As Object = CreateObject("SigAppFx.ATSup")
        Dim ini As String = "x", fim As String = "x"
        ' The "x" seeds show that, before any certificate is loaded, CerPerCon overwrites both
        ' outputs with empty text.
        at.CerPerCon(ini, fim)
        Assert.Equal("", ini & fim)
        at.CerPrp(Cli, "cliente", AtCer)
        at.CerPerCon(ini, fim)
        Assert.Equal("2026/03/01", ini)
        Assert.Equal("2031/02/28", fim)
    End Sub

    <Fact>
    Sub J2_RobCon_da_os_dois_tipos_e_Nothing()
        Dim at As Object = CreateObject("SigAppFx.ATSup")
        ' The kind names are matched without regard to case ("fac", "DocTra"), and an unknown kind
        ' gives Nothing rather than an error.
        Assert.IsType(Of ATFac)(at.RobCon("fac"))
        Assert.IsType(Of ATDocTra)(at.RobCon("DocTra"))
        Assert.Null(at.RobCon("GUIA"))
    End Sub

    <Fact>
    Sub J3_J4_fatura_chega_ao_servidor_e_da_OK()
        Dim at As Object = Sup()
        Dim fac As Object = at.RobCon("FAC")
        ' The lower-case type "nc" and the status "X" reach the request as "NC" and "N", as the
        ' assertions below check.
        fac.Nif = "999999990" : fac.Doc = NovoNum("NC") : fac.Dta = "2026-12-01" : fac.Tdo = "nc" : fac.Sit = "X"
        ' Giving a country with the customer makes the request carry an InternationalCustomerTaxID
        ' block, with ES as TaxIDCountry.
        fac.CliIns("B12345678", "ES")
        ' Line kind "C" becomes CreditAmount and "d" becomes DebitAmount. Only the second line
        ' gets an exemption reason and region. The totals are net 87.5 = 100 − 12.5 and gross
        ' 110.5 = 87.5 + 23.
        fac.LinIns("C", 100, 23)
        fac.LinIns("d", 12.5, 0, "PT-AC", "M07")
        fac.TotIns(23, 87.5, 110.5)
        Assert.Equal("OK", at.FacEnv(fac))
        Assert.Equal("0", at.AT_ResCod)
        ' The local-name() tests make the XPath match these elements whatever namespace they are
        ' in.
        Dim x As XmlNode = Pedido().SelectSingleNode("//*[local-name()='RegisterInvoiceElem']")
        Assert.Equal("NC", Txt(x, "*[local-name()='InvoiceType']"))
        Assert.Equal("N", Txt(x, "*[local-name()='InvoiceStatus']"))
        Assert.Equal("ES", Txt(x, "*[local-name()='InternationalCustomerTaxID']/*[local-name()='TaxIDCountry']"))
        Assert.Equal("100", Txt(x, "*[local-name()='Line'][1]/*[local-name()='CreditAmount']"))
        Assert.Null(Txt(x, "*[local-name()='Line'][1]/*[local-name()='TaxExemptionReason']"))
        Assert.Equal("12.5", Txt(x, "*[local-name()='Line'][2]/*[local-name()='DebitAmount']"))
        Assert.Equal("M07", Txt(x, "*[local-name()='Line'][2]/*[local-name()='TaxExemptionReason']"))
        Assert.Equal("PT-AC", Txt(x, "*[local-name()='Line'][2]//*[local-name()='TaxCountryRegion']"))
        Assert.Equal("110.5", Txt(x, "*[local-name()='DocumentTotals']/*[local-name()='GrossTotal']"))
    End Sub

    <Fact>
    Sub J4_FacEnv_KO_com_senha_errada_e_numero_repetido()
        Dim at As Object = Sup()
        Dim doc As String = NovoNum("FT")
        Assert.Equal("OK", at.FacEnv(Fatura(at, doc)))
        ' The second send reuses the number from the first, so the server refuses it with code -14
        ' and its "already registered" message.
        Assert.Equal("KO", at.FacEnv(Fatura(at, doc)))
        Assert.Equal("-14", at.AT_ResCod)
        Assert.Contains("já foi registada", at.AT_ResMsg)
        ' No url: the address given before stays.
        at.AcePrp(ServidorAT.Utz, "errada")
        Assert.Equal("KO", at.FacEnv(Fatura(at)))
        Assert.Equal("-3", at.AT_ResCod)
        Assert.Equal("Utilizador ou senha inválidos", at.AT_ResMsg)
        ' A fault answers its own call only: a later call with no answer fails.
        Dim fat As New AT_Facturas.faturas With {.Url = srv.Url}
        Assert.Contains("Falta o cabeçalho", fat.RegisterInvoice(Fatura(at)).ReturnMessage)
        fat.Url = "http://127.0.0.1:1/"
        Assert.ThrowsAny(Of Exception)(Function() fat.RegisterInvoice(Fatura(at)))
    End Sub

    <Fact>
    Sub J5_J6_documento_chega_ao_servidor_e_recebe_codigo()
        Dim at As Object = Sup()
        Dim doc As Object = Documento(at)
        ' A DthFim that is not a date leaves MovementEndTime out of the request (checked below).
        doc.CliNom = "Cliente" : doc.Mat = "00-AA-00" : doc.DthFim = "não é data" : doc.ATCod = "ABC"
        ' The address kinds are matched without regard to case ("cli"), and an address given
        ' without a country is sent with PT (checked on CompanyAddress).
        doc.MorIns("EMP", "Rua A", "Lisboa", "1000-001")
        doc.MorIns("cli", "Rua B", "Porto", "4000-001")
        doc.MorIns("ORG", "Rua C", "Faro", "8000-001")
        doc.MorIns("DST", "Calle D", "Vigo", "36201", "ES")
        ' With both a customer and a supplier number set, the request carries only SupplierTaxID
        ' and has no CustomerTaxID.
        doc.CliIns("123456789")
        doc.ForIns("500000000")
        ' Only this second line has an order reference; the line added in Documento must produce
        ' no OrderReferences element.
        doc.LinIns("Porcas", 5, "CX", 2.25, "EC 7")
        Assert.Equal("OK", at.DocTraEnv(doc))
        Dim cod As String = at.AT_DocCodeID
        Assert.NotEqual("", cod)
        Dim x As XmlNode = Pedido().SelectSingleNode("//*[local-name()='envioDocumentoTransporteRequestElem']")
        ' These paths use plain element names, unlike the invoice checks, so they only match
        ' children that are in no namespace.
        Assert.Equal("GA", Txt(x, "MovementType"))
        Assert.Equal("T", Txt(x, "MovementStatus"))
        Assert.Equal("2026-12-01", Txt(x, "MovementDate"))
        Assert.Equal("500000000", Txt(x, "SupplierTaxID"))
        Assert.Null(Txt(x, "CustomerTaxID"))
        Assert.Null(Txt(x, "MovementEndTime"))
        Assert.Equal("Porto", Txt(x, "CustomerAddress/City"))
        Assert.Equal("Faro", Txt(x, "AddressFrom/City"))
        Assert.Equal("ES", Txt(x, "AddressTo/Country"))
        Assert.Equal("PT", Txt(x, "CompanyAddress/Country"))
        Assert.Null(Txt(x, "Line[1]/OrderReferences"))
        Assert.Equal("EC 7", Txt(x, "Line[2]/OrderReferences/OriginatingON"))
        Assert.Equal("2.25", Txt(x, "Line[2]/UnitPrice"))
        ' A second document with a fresh number must get a different code from the first.
        Assert.Equal("OK", at.DocTraEnv(Documento(at)))
        Assert.NotEqual(cod, at.AT_DocCodeID)
    End Sub

    <Fact>
    Sub J6_DocTraEnv_KO_sem_codigo()
        Dim at As Object = Sup()
        Dim doc As Object = Documento(at)
        ' With this Nif the server answers code -21 and no document code, and AT_DocCodeID must be
        ' left empty rather than keep an earlier value.
        doc.Nif = "500000000"
        Assert.Equal("KO", at.DocTraEnv(doc))
        Assert.Equal("-21", at.AT_ResCod)
        Assert.Equal("", at.AT_DocCodeID)
    End Sub

    <Fact>
    Sub J7_RegisterInvoiceAsync_da_a_resposta_no_evento()
        ' The Completed event fires from another thread; the ManualResetEvent waits up to 30
        ' seconds for it, and the fault arrives in args.Error.
        Dim fat As New AT_Facturas.faturas With {.Url = srv.Url}
        Dim feito As New ManualResetEvent(False)
        Dim args As AT_Facturas.RegisterInvoiceCompletedEventArgs = Nothing
        AddHandler fat.RegisterInvoiceCompleted, Sub(s, e)
                                                     args = e
                                                     feito.Set()
                                                 End Sub
        ' Sup() is used here only to build the invoice; the proxy itself sends no header, so the
        ' server answers with a fault.
        fat.RegisterInvoiceAsync(Fatura(Sup()))
        Assert.True(feito.WaitOne(30000))
        Assert.Contains("Falta o cabeçalho", args.Error.Message)
    End Sub

    <Fact>
    Sub J8_envioDocumentoTransporteAsync_da_a_resposta_no_evento()
        Dim dot As New AT_DocumentosTransporte.documentosTransporte With {.Url = srv.Url}
        Dim feito As New ManualResetEvent(False)
        Dim args As AT_DocumentosTransporte.envioDocumentoTransporteCompletedEventArgs = Nothing
        AddHandler dot.envioDocumentoTransporteCompleted, Sub(s, e)
                                                              args = e
                                                              feito.Set()
                                                          End Sub
        ' The user state passed here comes back unchanged in the event args. Reading Result
        ' rethrows the stored error wrapped in another exception, so the fault text is on
        ' InnerException.
        dot.envioDocumentoTransporteAsync(Documento(Sup()), "estado")
        Assert.True(feito.WaitOne(30000))
        Assert.Equal("estado", args.UserState)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() args.Result)
        Assert.Contains("Falta o cabeçalho", ex.InnerException.Message)
    End Sub

End Class
