' Builds invoice and transport-document objects, sends them to a SOAP web service under a client
' certificate and a WS-Security username token, and keeps the service's answer in public fields. A
' caller first calls CerPrp and AcePrp on an ATSup, because both send methods read the
' certificates, user, password and URL that those calls store. RobCon then hands out an empty
' ATFac or ATDocTra, which the caller fills through its write-only string properties and its
' ...Ins methods. FacEnv or DocTraEnv sends the filled object and returns "OK" or "KO". Each send
' builds a new header in ATSecurity: a random 16-byte nonce serves as the symmetric key for the
' password and creation time, and is itself encrypted with the RSA public key from the AT
' certificate.
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports SigAppFx.AT_Facturas
Imports SigAppFx.AT_DocumentosTransporte

''' <summary>
''' Wraps the transport-document base type so a caller can fill it with plain strings and numbers
''' before passing it to ATSup.DocTraEnv.
''' </summary>
Public Class ATDocTra
Inherits AT_DocumentosTransporte.StockMovement

    Public DbgInf, DbgClsTip, DbgClsIde As String
    Public erCod, erDes As Object
    Private obCbk As Object
    Private vopEveUsa As Integer

    Public WriteOnly Property Nif() As String
        Set(ByVal value As String)
            Me.TaxRegistrationNumber = value
        End Set
    End Property

    Public WriteOnly Property Emp() As String
        Set(ByVal value As String)
            Me.CompanyName = value
        End Set
    End Property

    Public WriteOnly Property Doc() As String
        Set(ByVal value As String)
            Me.DocumentNumber = value
        End Set
    End Property

    Public WriteOnly Property Dta() As String
        Set(ByVal value As String)
            ' CDate parses with the current culture and throws InvalidCastException for text that
            ' is not a date.
            Me.MovementDate = CDate(value)
        End Set
    End Property

    Public WriteOnly Property Tdo() As String
        Set(ByVal value As String)
            ' Matching ignores case, so "gt" gives GT, and any unknown code such as "XX" falls
            ' back to GR. A Nothing value throws on ToUpper.
            Select Case value.ToUpper
                Case "GR"
                    Me.MovementType = MovementType.GR
                Case "GT"
                    Me.MovementType = MovementType.GT
                Case "GA"
                    Me.MovementType = MovementType.GA
                Case "GC"
                    Me.MovementType = MovementType.GC
                Case "GD"
                    Me.MovementType = MovementType.GD
                Case Else
                    Me.MovementType = MovementType.GR
            End Select
        End Set
    End Property

    Public WriteOnly Property Sit() As String
        Set(ByVal value As String)
            ' Matching ignores case, and unrecognised letters fall back to N.
            Select Case value.ToUpper
                Case "N"
                    Me.MovementStatus = MovementStatus.N
                Case "T"
                    Me.MovementStatus = MovementStatus.T
                Case "A"
                    Me.MovementStatus = MovementStatus.A
                Case Else
                    Me.MovementStatus = MovementStatus.N
            End Select
        End Set
    End Property

    Public WriteOnly Property ATCod() As String
        Set(ByVal value As String)
            Me.ATDocCodeID = value
        End Set
    End Property

    Public WriteOnly Property CliNom() As String
        Set(ByVal value As String)
            Me.CustomerName = value
        End Set
    End Property

    Public WriteOnly Property DthIni() As String
        Set(ByVal value As String)
            Me.MovementStartTime = CDate(value)
        End Set
    End Property

    Public WriteOnly Property DthFim() As String
        Set(ByVal value As String)
            ' Text that is not a date leaves the end time and its Specified flag untouched. The
            ' serializer emits MovementEndTime only when that flag is True.
            If IsDate(value) Then
                Me.MovementEndTimeSpecified = True
                Me.MovementEndTime = CDate(value)
            End If
        End Set
    End Property

    Public WriteOnly Property Mat() As String
        Set(ByVal value As String)
            Me.VehicleID = value
        End Set
    End Property

    ''' <summary>
    ''' tip chooses which address slot receives the new structure. An unknown tip builds the address
    ''' and then drops it without an error. The country defaults to "PT".
    ''' </summary>
    Public Sub MorIns(ByVal tip As String, ByVal mor As String, ByVal loc As String, ByVal cpo As String, Optional ByVal pais As String = "PT")

        Dim morada As New AddressStructurePT
        With morada
            .Addressdetail = mor
            .City = loc
            .PostalCode = cpo
            .Country = pais
        End With

        Select Case tip.ToUpper
            Case "EMP"
                Me.CompanyAddress = morada
            Case "CLI"
                Me.CustomerAddress = morada
            Case "ORG"
                Me.AddressFrom = morada
            Case "DST"
                Me.AddressTo = morada
        End Select

    End Sub

    ''' <summary>
    ''' CliIns and ForIns write the same Item field, so whichever runs last decides whether a
    ''' customer or a supplier tax ID is sent. ItemElementName selects the XML element name.
    ''' </summary>
    Public Sub CliIns(ByVal nif As String)

        Me.Item = nif
        Me.ItemElementName = AT_DocumentosTransporte.ItemChoiceType.CustomerTaxID

    End Sub

    Public Sub ForIns(ByVal nif As String)

        Me.Item = nif
        Me.ItemElementName = AT_DocumentosTransporte.ItemChoiceType.SupplierTaxID

    End Sub

    ''' <summary>
    ''' Appends one goods line. An order reference is attached only when ref is non-empty.
    ''' </summary>
    Public Sub LinIns(ByVal des As String, ByVal qua As Double, ByVal uni As String, ByVal prc As Double, Optional ByVal ref As String = "")

        Dim lin As New Line
        Dim xLin As Integer

        With lin
            .ProductDescription = des
            .Quantity = qua
            .UnitOfMeasure = uni
            .UnitPrice = prc
            If ref <> "" Then
                Array.Resize(.OrderReferences, 1)
                .OrderReferences(0) = New OrderReferences
                .OrderReferences(0).OriginatingON = ref
            End If
        End With

        ' A Nothing array counts as zero lines. With two existing lines, xLin is 2, the array
        ' grows to 3 and the new line lands at index 2.
        If Me.Line Is Nothing Then
            xLin = 0
        Else
            xLin = Me.Line.Length
        End If

        Array.Resize(Me.Line, xLin + 1)
        Me.Line(xLin) = lin

    End Sub


End Class

''' <summary>
''' Wraps the invoice registration base type with string setters and line and total helpers, for use
''' with ATSup.FacEnv.
''' </summary>
Public Class ATFac
Inherits AT_Facturas.RegisterInvoiceType

    Public DbgInf, DbgClsTip, DbgClsIde As String
    Public erCod, erDes As Object
    Private obCbk As Object
    Private vopEveUsa As Integer

    Public WriteOnly Property Nif() As String
        Set(ByVal value As String)
            Me.TaxRegistrationNumber = value
        End Set
    End Property

    Public WriteOnly Property Doc() As String
        Set(ByVal value As String)
            Me.InvoiceNo = value
        End Set
    End Property

    Public WriteOnly Property Dta() As String
        Set(ByVal value As String)
            Me.InvoiceDate = CDate(value)
        End Set
    End Property

    Public WriteOnly Property Tdo() As String
        Set(ByVal value As String)
            ' Matching ignores case, and unknown codes fall back to FT.
            Select Case value.ToUpper
                Case "FT"
                    Me.InvoiceType = InvoiceType.FT
                Case "FS"
                    Me.InvoiceType = InvoiceType.FS
                Case "NC"
                    Me.InvoiceType = InvoiceType.NC
                Case "ND"
                    Me.InvoiceType = InvoiceType.ND
                Case Else
                    Me.InvoiceType = InvoiceType.FT
            End Select
        End Set
    End Property

    Public WriteOnly Property Sit() As String
        Set(ByVal value As String)
            ' Only N and A are recognised. Anything else, "T" included, becomes N.
            Select Case value.ToUpper
                Case "N"
                    Me.InvoiceStatus = InvoiceStatus.N
                Case "A"
                    Me.InvoiceStatus = InvoiceStatus.A
                Case Else
                    Me.InvoiceStatus = InvoiceStatus.N
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The comparison with "PT" is case-sensitive, so "pt" goes through the international branch as
    ''' a foreign tax ID.
    ''' </summary>
    Public Sub CliIns(ByVal nif As String, Optional ByVal pais As String = "PT")

        If pais = "PT" Then
            Me.Item = nif
        Else
            Dim nifInt As New InternationalCustomerTaxID
            nifInt.TaxIDNumber = nif
            nifInt.TaxIDCountry = pais
            Me.Item = nifInt
        End If

    End Sub

    ''' <summary>
    ''' tip "C" or "D" picks whether vlr is a credit or a debit amount. Any other tip leaves the
    ''' line's element name at its default. The tax type is always "IVA".
    ''' </summary>
    Public Sub LinIns(ByVal tip As String, ByVal vlr As Double, ByVal tax As Double, Optional ByVal reg As String = "PT", Optional ByVal ise As String = "")

        Dim lin As New RegisterInvoiceTypeLine
        Dim xLin As Integer

        With lin
            Select Case tip.ToUpper
                Case "C"
                    .ItemElementName = AT_Facturas.ItemChoiceType.CreditAmount
                Case "D"
                    .ItemElementName = AT_Facturas.ItemChoiceType.DebitAmount
            End Select

            ' The Double is converted to Decimal before it is stored.
            .Item = CDec(vlr)
            .Tax = New Tax
            .Tax.TaxType = "IVA"
            .Tax.TaxPercentage = tax
            .Tax.TaxCountryRegion = reg

            ' The exemption reason is set only when the rate is exactly zero, so an ise passed
            ' with a non-zero rate is ignored.
            If tax = 0 Then .TaxExemptionReason = ise

        End With

        If Me.Line Is Nothing Then
            xLin = 0
        Else
            xLin = Me.Line.Length
        End If

        Array.Resize(Me.Line, xLin + 1)
        Me.Line(xLin) = lin

    End Sub

    ''' <summary>
    ''' Each call replaces the whole totals object rather than adding to it.
    ''' </summary>
    Public Sub TotIns(ByVal tax As Double, ByVal liq As Double, ByVal tot As Double)

        Me.DocumentTotals = New RegisterInvoiceTypeDocumentTotals
        Me.DocumentTotals.TaxPayable = tax
        Me.DocumentTotals.NetTotal = liq
        Me.DocumentTotals.GrossTotal = tot

    End Sub

End Class

''' <summary>
''' SOAP header type whose single child is the username token. The XML attributes fix its element
''' name and namespace.
''' </summary>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.xmlsoap.org/ws/2002/12/secext", AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://schemas.xmlsoap.org/ws/2002/12/secext", IsNullable:=False)>
Public Class Security
    Inherits System.Web.Services.Protocols.SoapHeader

    Private usernameTokenField As SecurityUsernameToken

    ''' <summary>
    ''' Creates the token at construction, which ATSecurity relies on when it fills UsernameToken
    ''' through a With block.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.usernameTokenField = New SecurityUsernameToken
    End Sub

    ''' <summary>
    ''' The ByRef parameters are only read, never assigned.
    ''' </summary>
    Public Sub New(ByVal utilizador As String, ByVal senha As String, ByRef criacao As String, ByRef nonce As String)
        Me.New()
        Me.usernameTokenField.Username = utilizador
        Me.usernameTokenField.Password = senha
        Me.usernameTokenField.Nonce = nonce
        Me.usernameTokenField.Created = criacao
    End Sub

    <System.Xml.Serialization.XmlElementAttribute([Order]:=0)>
    Public Property UsernameToken() As SecurityUsernameToken
        Get
            Return Me.usernameTokenField
        End Get
        Set(ByVal value As SecurityUsernameToken)
            Me.usernameTokenField = value
        End Set
    End Property

End Class

''' <summary>
''' Holds four strings. The Order values make them serialize as Username, Password, Nonce, Created.
''' </summary>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.xmlsoap.org/ws/2002/12/secext", AnonymousType:=True)>
Public Class SecurityUsernameToken

    Private usernameField As String

    Private passwordField As String

    Private nonceField As String

    Private createdField As String

    <System.Xml.Serialization.XmlElementAttribute([Order]:=0)>
    Public Property Username() As String
        Get
            Return Me.usernameField
        End Get
        Set(ByVal value As String)
            Me.usernameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute([Order]:=1)>
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set(ByVal value As String)
            Me.passwordField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute([Order]:=2)>
    Public Property Nonce() As String
        Get
            Return Me.nonceField
        End Get
        Set(ByVal value As String)
            Me.nonceField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute([Order]:=3)>
    Public Property Created() As String
        Get
            Return Me.createdField
        End Get
        Set(ByVal value As String)
            Me.createdField = value
        End Set
    End Property

End Class

''' <summary>
''' Holds the connection settings and certificates shared by both send methods, and exposes the
''' result of the most recent send.
''' </summary>
Public Class ATSup

    Public DbgInf, DbgClsTip, DbgClsIde As String
    Public erCod, erDes As Object
    Private obCbk As Object
    Private vopEveUsa As Integer
    Private AT_Utz, AT_Pwd, AT_Url As String
    Private AT_ChvPub As X509Certificate2
    Private PrilalioCer As X509Certificate2
    ''' <summary>
    ''' Overwritten by each send. On an exception only AT_ResMsg changes, so AT_ResCod can still
    ''' hold an earlier call's code.
    ''' </summary>
    Public AT_ResCod, AT_ResMsg, AT_DocCodeID As String

    Public Sub CerPrp(ByVal cerPrilalio As String, ByVal cerPrilalioPwd As String, ByVal cerAT As String)

        ' Loads the client certificate and its private key from a password-protected file. Only
        ' the public key of the AT certificate is used later, in ATSecurity.
        PrilalioCer = New X509Certificate2(cerPrilalio, cerPrilalioPwd, X509KeyStorageFlags.DefaultKeySet)
        AT_ChvPub = New X509Certificate2(cerAT)

    End Sub

    ''' <summary>
    ''' Writes year/month/day with literal slashes whatever the culture. Any exception, such as
    ''' CerPrp not having been called, yields two empty strings.
    ''' </summary>
    Public Sub CerPerCon(ByRef pIni As String, ByRef pFim As String)

        Try
            Dim Ini As Date = PrilalioCer.NotBefore
            Dim Fim As Date = PrilalioCer.NotAfter
            pIni = Ini.ToString("yyyy\/MM\/dd")
            pFim = Fim.ToString("yyyy\/MM\/dd")
        Catch ex As Exception
            pIni = ""
            pFim = ""
        End Try

    End Sub

    ''' <summary>
    ''' An empty url keeps the previously stored AT_Url.
    ''' </summary>
    Public Sub AcePrp(ByVal utz As String, ByVal pwd As String, Optional ByVal url As String = "")

        AT_Utz = utz
        AT_Pwd = pwd
        If url <> "" Then AT_Url = url

    End Sub

    ''' <summary>
    ''' Matching ignores case. Any other tip returns Nothing.
    ''' </summary>
    Public Function RobCon(ByVal tip As String) As Object

        Select Case tip.ToUpper
            Case "FAC"
                Return New ATFac
            Case "DOCTRA"
                Return New ATDocTra
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Builds a new proxy and a fresh security header on every call. ATSecurity runs outside the
    ''' Try, so if CerPrp was never called its exception reaches the caller instead of producing
    ''' "KO".
    ''' </summary>
    Public Function FacEnv(ByVal facOb As Object) As String

        Dim fat As New SigAppFx.AT_Facturas.faturas
        With fat
            .ClientCertificates.Add(PrilalioCer)
            .SecurityToken = ATSecurity(AT_Utz, AT_Pwd, AT_ChvPub)
            .Url = AT_Url
            Try
                ' The CType sits inside the Try, so passing anything other than an ATFac returns
                ' "KO" with the cast error in AT_ResMsg.
                Dim Resposta As SigAppFx.AT_Facturas.RegisterInvoiceResponseType = .RegisterInvoice(CType(facOb, ATFac))
                AT_ResCod = Resposta.ReturnCode
                AT_ResMsg = Resposta.ReturnMessage
                ' A code of "0" gives "OK" and any other number gives "KO". A non-numeric code
                ' throws, and the Catch then replaces the service message with the conversion
                ' error.
                If CDbl(AT_ResCod) = 0 Then
                    Return "OK"
                Else
                    Return "KO"
                End If
            Catch ex As Exception
                AT_ResMsg = ex.Message
                Return "KO"
            End Try
        End With

    End Function

    ''' <summary>
    ''' Success here depends on the service returning an ATDocCodeID, not on the return code.
    ''' </summary>
    Public Function DocTraEnv(ByVal docOb As Object) As String

        Dim dot As New SigAppFx.AT_DocumentosTransporte.documentosTransporte
        With dot
            .ClientCertificates.Add(PrilalioCer)
            .SecurityToken = ATSecurity(AT_Utz, AT_Pwd, AT_ChvPub)
            .Url = AT_Url
            Try
                Dim Resposta As SigAppFx.AT_DocumentosTransporte.StockMovementResponse = .envioDocumentoTransporte(CType(docOb, ATDocTra))
                ' Only the first status entry is read. An empty or missing status list throws, and
                ' the call ends in the Catch with "KO".
                AT_ResCod = Resposta.ResponseStatus(0).ReturnCode
                AT_ResMsg = Resposta.ResponseStatus(0).ReturnMessage
                If Not Resposta.ATDocCodeID Is Nothing Then
                    AT_DocCodeID = Resposta.ATDocCodeID
                    Return "OK"
                Else
                    AT_DocCodeID = ""
                    Return "KO"
                End If
            Catch ex As Exception
                AT_ResMsg = ex.Message
                Return "KO"
            End Try
        End With

    End Function

    ''' <summary>
    ''' Returns a header holding the user name in clear, the password and creation time encrypted
    ''' with the nonce as key, and the nonce encrypted with the AT public key. The receiver needs
    ''' the matching private key to recover the nonce and then the other two values.
    ''' </summary>
    Private Function ATSecurity(ByVal username As String, ByVal password As String, ByVal atPubKey As X509Certificate2) As Security

        ' Usa Xml, PublicKey, Cryptography, Convert e Nonce

        Dim rnd As New RNGCryptoServiceProvider()
        ' Sixteen bytes, used as both key and IV of the symmetric algorithm.
        Dim nonce(15) As Byte
        rnd.GetBytes(nonce)

        Dim alg As SymmetricAlgorithm = SymmetricAlgorithm.Create()
        alg.Key = nonce
        alg.IV = nonce
        alg.Mode = CipherMode.ECB
        Dim enc As ICryptoTransform = alg.CreateEncryptor(alg.Key, alg.IV)

        '// Encrypting Password with symetric algorithm   
        Dim passwordEnc As String = EncryptString(password, enc)

        ' The T and Z are literal, giving a UTC timestamp with milliseconds.
        Dim creationDate As String = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ")

        Dim creationDateEnc As String = EncryptString(creationDate, enc)

        ' Copies only the public parameters out of the certificate, since ToXmlString(False) omits
        ' the private part.
        Dim rsacsp As New RSACryptoServiceProvider()

        '// Use the Rsa Public Key to encrypt the symectric key 
        rsacsp.FromXmlString(atPubKey.PublicKey.Key.ToXmlString(False))

        ' False selects PKCS#1 v1.5 padding rather than OAEP.
        Dim nonceEnc As String = Convert.ToBase64String(rsacsp.Encrypt(nonce, False))



        Dim securityHeader As New Security()

        With securityHeader.UsernameToken
            .Username = username
            .Password = passwordEnc
            .Nonce = nonceEnc
            .Created = creationDateEnc
        End With

        Return securityHeader

    End Function

    ''' <summary>
    ''' Writes the text through a StreamWriter, which uses UTF-8 by default, into a CryptoStream
    ''' over a MemoryStream, and returns the ciphertext as Base64.
    ''' </summary>
    Private Function EncryptString(ByVal text As String, ByVal encryptor As ICryptoTransform) As String

        Using ms As New MemoryStream()
            Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                Using sw As New StreamWriter(cs)
                    sw.Write(text)
                End Using
                ' Read only after the writer's Using ends, because closing it flushes and closes
                ' the CryptoStream, which writes the final padded block. ToArray still works on
                ' the closed MemoryStream.
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Using

    End Function

End Class
