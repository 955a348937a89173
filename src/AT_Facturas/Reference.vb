Option Strict On
Option Explicit On


Namespace AT_Facturas
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="faturasSOAP", [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class faturas
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for RegisterInvoiceAsync, created on first use and then shared by
        ''' every later async call on this instance.
        ''' </summary>
        Private RegisterInvoiceOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on by the constructor for a local
        ''' address. That lets the Url setter switch them off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Holds the body of the current call's response when its status was not 200 (OK).
        ''' RegisterInvoice clears it before each call and reads the fault from here.
        ''' </summary>
        Public xmlRes As String
        
        ''' <summary>
        ''' Backing store for SecurityToken. It stays Nothing until a caller assigns it.
        ''' </summary>
        Private _security As Security
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below, so its credential rule
            ' applies to this first address too.
            Me.Url = My.MySettings.Default.SigAppFx_AT_Facturas
            ' Local means host "localhost" on a port of 1024 or above. See
            ' IsLocalFileSystemWebService.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed UseDefaultCredentials setter also sets
                ' useDefaultCredentialsSetExplicitly to True, so the next line must come after it
                ' to mark the choice as implicit. In the other order the flag would stay True, and
                ' a later move to a non-local Url would leave default credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With the flag True from the start, the Url setter never touches credentials for
                ' a client built with a non-local address.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Sent as a SOAP header on RegisterInvoice, as named in its SoapHeader attribute.
        ''' </summary>
        Public Property SecurityToken() As Security
            Get
                Return _security
            End Get
            Set
                _security = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows rather than overrides, so only code that uses the faturas type reaches this
        ''' setter. Code that uses a base-class reference sets the address directly.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Turns default credentials off only if the constructor set them implicitly and
                ' the new address is not local. A value set explicitly is never changed here.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base address is assigned only after the check, because the check reads the
                ' old address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Writes through to the base so the protocol uses the value at once.
                MyBase.UseDefaultCredentials = value
                ' Marks the choice as explicit so later Url changes leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RegisterInvoiceCompleted As RegisterInvoiceCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicos.portaldasfinancas.gov.pt/faturas/RegisterInvoice", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("SecurityToken")>  _
        Public Function RegisterInvoice(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")> ByVal RegisterInvoiceElem As ATFac) As <System.Xml.Serialization.XmlElementAttribute("RegisterInvoiceResponseElem", [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")> RegisterInvoiceResponseType
            Dim res As RegisterInvoiceResponseType
            Dim results() As Object
            Dim faultCode As String
            Dim faultString As String
            Try
                ' The reset keeps a fault body from an earlier call from being parsed when this
                ' call fails with no body of its own.
                xmlRes = Nothing
                ' The returned element is RegisterInvoiceResponseElem in the faturas namespace.
                results = Me.Invoke("RegisterInvoice", New Object() {RegisterInvoiceElem})
                ' The bare, literal binding returns a single element, so results holds one item
                ' and index 0 is the response.
                res = CType(results(0),RegisterInvoiceResponseType)
            Catch ex As System.Exception
                ' On a failure with a fault body captured in GetWebResponse, that body is parsed.
                ' The first faultcode and faultstring become ReturnCode and ReturnMessage. The
                ' faultcode must convert to Integer, and errors while parsing here reach the
                ' caller. A failure with no body (no answer at all) reaches the caller as it is.
                If String.IsNullOrEmpty(xmlRes) Then Throw
                ' The captured body must be well-formed XML, or LoadXml throws out of this catch.
                Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                doc.LoadXml(xmlRes)
                ' GetElementsByTagName matches the name exactly as written, so faultcode and
                ' faultstring must appear without a prefix. If either is absent, index 0 yields
                ' Nothing and reading InnerText throws.
                faultCode = doc.GetElementsByTagName("faultcode")(0).InnerText
                faultString = doc.GetElementsByTagName("faultstring")(0).InnerText
                Dim fault As RegisterInvoiceResponseType = New RegisterInvoiceResponseType
                ' Example: a faultcode of "-3" gives ReturnCode -3. A text code that is not a
                ' number makes CInt throw, and that error reaches the caller.
                fault.ReturnCode = CInt(faultCode)
                fault.ReturnMessage = faultString
                res = fault
            End Try
            ' The caller gets the server's response or one built from the fault, in the same type,
            ' and tells them apart only by their ReturnCode and ReturnMessage values.
            Return res
        End Function
        
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            ' The cast assumes an HTTP or HTTPS address. For an error status the base still
            ' returns the response when the server sent one, which is how a fault body reaches the
            ' check below.
            Dim response As System.Net.HttpWebResponse = CType(MyBase.GetWebResponse(request),System.Net.HttpWebResponse)
            ' The body is captured only when the status is not 200 (OK), so a successful call
            ' leaves xmlRes unchanged.
            If response.StatusCode <> System.Net.HttpStatusCode.OK Then
                ' The whole body is read here, before the response goes back to Invoke, so it is
                ' already in xmlRes when RegisterInvoice's catch runs.
                xmlRes = New System.IO.StreamReader(response.GetResponseStream()).ReadToEnd()
            End If
            Return response
        End Function
        
        '''<remarks/>
        Public Overloads Sub RegisterInvoiceAsync(ByVal RegisterInvoiceElem As RegisterInvoiceType)
            ' Passes Nothing as the user state, so this call cannot be told apart from other such
            ' calls and cannot be cancelled alone by CancelAsync.
            Me.RegisterInvoiceAsync(RegisterInvoiceElem, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RegisterInvoiceAsync(ByVal RegisterInvoiceElem As RegisterInvoiceType, ByVal userState As Object)
            ' The completion delegate is created once and reused by later calls.
            If (Me.RegisterInvoiceOperationCompleted Is Nothing) Then
                ' AddressOf on an instance method binds this client, so the callback raises the
                ' event on the same instance that started the call.
                Me.RegisterInvoiceOperationCompleted = AddressOf Me.OnRegisterInvoiceOperationCompleted
            End If
            ' This path does not convert faults. Errors arrive in the event arguments, and reading
            ' Result rethrows them.
            Me.InvokeAsync("RegisterInvoice", New Object() {RegisterInvoiceElem}, Me.RegisterInvoiceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs on completion of each InvokeAsync started above. arg carries the results, the
        ''' error, the cancellation flag and the user state.
        ''' </summary>
        Private Sub OnRegisterInvoiceOperationCompleted(ByVal arg As Object)
            ' Raised only when at least one handler is attached.
            If (Not (Me.RegisterInvoiceCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes InvokeCompletedEventArgs to its callback, so this cast holds
                ' for calls started by RegisterInvoiceAsync.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is passed on unread, so nothing is cast until a handler reads
                ' Result.
                RaiseEvent RegisterInvoiceCompleted(Me, New RegisterInvoiceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending async call started with the same userState object.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or badly formed address makes the Uri constructor throw. The constructor
            ' and the Url setter both call here, so they throw too.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class RegisterInvoiceType
        
        ''' <summary>
        ''' Kept as a String but written with the schema type integer, so the digits are sent as
        ''' given and no numeric conversion applies.
        ''' </summary>
        Private taxRegistrationNumberField As String
        
        Private invoiceNoField As String
        
        ''' <summary>
        ''' With DataType date only the date part is written. A value of 5 March at 14:30 goes out
        ''' as that day alone, and the time is dropped.
        ''' </summary>
        Private invoiceDateField As Date
        
        ''' <summary>
        ''' Enum members are written by name. If the property is never set, it holds the first
        ''' member, FT.
        ''' </summary>
        Private invoiceTypeField As InvoiceType
        
        ''' <summary>
        ''' If never set, the status is the first member, N.
        ''' </summary>
        Private invoiceStatusField As InvoiceStatus
        
        ''' <summary>
        ''' The runtime type picks the element: a String is written as CustomerTaxID, an
        ''' InternationalCustomerTaxID as that element. A value of any other type cannot be
        ''' serialized.
        ''' </summary>
        Private itemField As Object
        
        ''' <summary>
        ''' Each array item becomes its own Line element with no wrapper element. Nothing or an
        ''' empty array writes no Line at all.
        ''' </summary>
        Private lineField() As RegisterInvoiceTypeLine
        
        ''' <summary>
        ''' Written as one DocumentTotals element, or left out when Nothing.
        ''' </summary>
        Private documentTotalsField As RegisterInvoiceTypeDocumentTotals
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>  _
        Public Property TaxRegistrationNumber() As String
            Get
                Return Me.taxRegistrationNumberField
            End Get
            Set
                Me.taxRegistrationNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InvoiceNo() As String
            Get
                Return Me.invoiceNoField
            End Get
            Set
                Me.invoiceNoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property InvoiceDate() As Date
            Get
                Return Me.invoiceDateField
            End Get
            Set
                Me.invoiceDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InvoiceType() As InvoiceType
            Get
                Return Me.invoiceTypeField
            End Get
            Set
                Me.invoiceTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InvoiceStatus() As InvoiceStatus
            Get
                Return Me.invoiceStatusField
            End Get
            Set
                Me.invoiceStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CustomerTaxID", GetType(String), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer"),  _
         System.Xml.Serialization.XmlElementAttribute("InternationalCustomerTaxID", GetType(InternationalCustomerTaxID))>  _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Line", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Line() As RegisterInvoiceTypeLine()
            Get
                Return Me.lineField
            End Get
            Set
                Me.lineField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DocumentTotals() As RegisterInvoiceTypeDocumentTotals
            Get
                Return Me.documentTotalsField
            End Get
            Set
                Me.documentTotalsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class InternationalCustomerTaxID
        
        ''' <summary>
        ''' Written as the TaxIDNumber child, without a namespace prefix, as the Form setting
        ''' requires.
        ''' </summary>
        Private taxIDNumberField As String
        
        Private taxIDCountryField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property TaxIDNumber() As String
            Get
                Return Me.taxIDNumberField
            End Get
            Set
                Me.taxIDNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property TaxIDCountry() As String
            Get
                Return Me.taxIDCountryField
            End Get
            Set
                Me.taxIDCountryField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class RegisterInvoiceResponseType
        
        ''' <summary>
        ''' After a fault is converted in RegisterInvoice, this holds the parsed faultcode rather
        ''' than a code from a normal response.
        ''' </summary>
        Private returnCodeField As Integer
        
        ''' <summary>
        ''' After a fault is converted in RegisterInvoice, this holds the faultstring text.
        ''' </summary>
        Private returnMessageField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ReturnCode() As Integer
            Get
                Return Me.returnCodeField
            End Get
            Set
                Me.returnCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ReturnMessage() As String
            Get
                Return Me.returnMessageField
            End Get
            Set
                Me.returnMessageField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class RegisterInvoiceTypeLine
        
        ''' <summary>
        ''' Only one amount is held per line. ItemElementName decides whether it is written as
        ''' CreditAmount or DebitAmount.
        ''' </summary>
        Private itemField As Decimal
        
        ''' <summary>
        ''' Example: Item 100.00 with ItemElementName DebitAmount is written as a DebitAmount
        ''' element with 100.00. Left unset, the choice is the first member, CreditAmount.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType
        
        ''' <summary>
        ''' Written as a nested Tax element, or left out when Nothing.
        ''' </summary>
        Private taxField As Tax
        
        Private taxExemptionReasonField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CreditAmount", GetType(Decimal)),  _
         System.Xml.Serialization.XmlElementAttribute("DebitAmount", GetType(Decimal)),  _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
        Public Property Item() As Decimal
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ItemElementName() As ItemChoiceType
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Tax() As Tax
            Get
                Return Me.taxField
            End Get
            Set
                Me.taxField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TaxExemptionReason() As String
            Get
                Return Me.taxExemptionReasonField
            End Get
            Set
                Me.taxExemptionReasonField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class Tax
        
        Private taxTypeField As String
        
        Private taxCountryRegionField As String
        
        ''' <summary>
        ''' Kept as a Decimal, so a rate such as 23 or 6.5 is stored without binary rounding.
        ''' </summary>
        Private taxPercentageField As Decimal
        
        '''<remarks/>
        Public Property TaxType() As String
            Get
                Return Me.taxTypeField
            End Get
            Set
                Me.taxTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TaxCountryRegion() As String
            Get
                Return Me.taxCountryRegionField
            End Get
            Set
                Me.taxCountryRegionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TaxPercentage() As Decimal
            Get
                Return Me.taxPercentageField
            End Get
            Set
                Me.taxPercentageField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Class RegisterInvoiceTypeDocumentTotals
        
        ''' <summary>
        ''' These totals are stored as given. Nothing here checks them against the lines or against
        ''' each other.
        ''' </summary>
        Private taxPayableField As Decimal
        
        Private netTotalField As Decimal
        
        Private grossTotalField As Decimal
        
        '''<remarks/>
        Public Property TaxPayable() As Decimal
            Get
                Return Me.taxPayableField
            End Get
            Set
                Me.taxPayableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property NetTotal() As Decimal
            Get
                Return Me.netTotalField
            End Get
            Set
                Me.netTotalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property GrossTotal() As Decimal
            Get
                Return Me.grossTotalField
            End Get
            Set
                Me.grossTotalField = value
            End Set
        End Property
    End Class
    
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Enum InvoiceType
        
        '''<remarks/>
        FT
        
        '''<remarks/>
        FS
        
        '''<remarks/>
        NC
        
        '''<remarks/>
        ND
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/")>  _
    Public Enum InvoiceStatus
        
        '''<remarks/>
        N
        
        '''<remarks/>
        A
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://servicos.portaldasfinancas.gov.pt/faturas/", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType
        
        '''<remarks/>
        CreditAmount
        
        '''<remarks/>
        DebitAmount
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub RegisterInvoiceCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterInvoiceCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterInvoiceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results from InvokeAsync. They are read only through Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly creates these arguments.
        ''' OnRegisterInvoiceOperationCompleted does so.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base keeps the error, the cancellation flag and the user state that
            ' RaiseExceptionIfNecessary checks.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As RegisterInvoiceResponseType
            Get
                ' Rethrows the call's error, or reports cancellation, before results(0) is read.
                Me.RaiseExceptionIfNecessary
                ' Returns the service's response as sent, because the async path never converts
                ' faults into a RegisterInvoiceResponseType.
                Return CType(Me.results(0),RegisterInvoiceResponseType)
            End Get
        End Property
    End Class
End Namespace
