Option Strict On
Option Explicit On


Namespace AT_DocumentosTransporte
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="documentosTransporteSOAP", [Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class documentosTransporte
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' This callback is created on the first asynchronous call and reused for every later one.
        ''' InvokeAsync hands the finished call back through it to
        ''' OnenvioDocumentoTransporteOperationCompleted.
        ''' </summary>
        Private envioDocumentoTransporteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The flag is True once a caller has set UseDefaultCredentials through this class's
        ''' property, or when the constructor found a non-local URL. While it stays False, moving
        ''' Url from a local address to a remote one turns default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' This is the object behind SecurityToken, which the SoapHeader attribute on
        ''' envioDocumentoTransporte names as a string. The protocol finds the header value through
        ''' that member name on each call, so renaming the property breaks the header. When it is
        ''' Nothing, no Security header is written.
        ''' </summary>
        Private _security As Security
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the application settings. Without a configuration override
            ' it is the default declared in MySettings, an HTTPS address on port 401.
            Me.Url = My.MySettings.Default.SigAppFx_AT_DocumentosTransporte
            ' For a localhost URL on port 1024 or above, default Windows credentials are switched
            ' on. The flag is then reset to False on the next line, because setting
            ' UseDefaultCredentials through the shadowing property marks it explicit. That order
            ' lets a later Url change to another host switch the credentials off again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With the flag True from the start, the Url setter never changes
                ' UseDefaultCredentials for this instance, whatever URL is assigned later.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        '''<remarks/>
        Public Property SecurityToken() As Security
            Get
                Return _security
            End Get
            Set
                _security = value
            End Set
        End Property
        
        ''' <summary>
        ''' Url shadows rather than overrides the base Url. The credential rule in the setter
        ''' therefore runs only when the property is set through a reference typed as
        ''' documentosTransporte; setting it through a SoapHttpClientProtocol reference goes
        ''' straight to the base property.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the old URL is local, credentials were never
                ' chosen explicitly, and the new URL is not local. Example: a proxy built on
                ' localhost port 8080 and then given a URL for any other host loses its default
                ' credentials. Given localhost port 9000 instead, it keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' MyBase is set directly so that useDefaultCredentialsSetExplicitly stays
                    ' False and the rule can apply again on a later change.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This also shadows the base property, so the explicit-choice flag is recorded only when
        ''' it is set through this class's type.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once marked, the Url setter no longer changes credentials, whichever host is
                ' assigned afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event envioDocumentoTransporteCompleted As envioDocumentoTransporteCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/envioDocumentoTransporte", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("SecurityToken")>  _
        Public Function envioDocumentoTransporte(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")> ByVal envioDocumentoTransporteRequestElem As ATDocTra) As <System.Xml.Serialization.XmlElementAttribute("envioDocumentoTransporteResponseElem", [Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")> StockMovementResponse
            ' Bare parameter style makes the argument itself the only element in the SOAP Body,
            ' named envioDocumentoTransporteRequestElem in the service namespace, with no wrapper
            ' element for the operation. The ATServidor server chooses the operation by exactly
            ' that local name. Invoke serializes the argument, adds the SecurityToken header,
            ' posts to Url and returns the deserialized response parts.
            Dim results() As Object = Me.Invoke("envioDocumentoTransporte", New Object() {envioDocumentoTransporteRequestElem})
            ' With a single return value, results(0) is the envioDocumentoTransporteResponseElem
            ' body element read as StockMovementResponse. A SOAP fault in the reply, such as the
            ' status-500 faults ATServidor sends, comes out of Invoke as a SoapException, so this
            ' line is not reached.
            Return CType(results(0),StockMovementResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub envioDocumentoTransporteAsync(ByVal envioDocumentoTransporteRequestElem As StockMovement)
            ' This overload starts the call with no user state. The outcome is reported only
            ' through the envioDocumentoTransporteCompleted event, never as a return value.
            Me.envioDocumentoTransporteAsync(envioDocumentoTransporteRequestElem, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub envioDocumentoTransporteAsync(ByVal envioDocumentoTransporteRequestElem As StockMovement, ByVal userState As Object)
            ' The delegate is created lazily and kept in the field, so repeated asynchronous calls
            ' share one callback instance.
            If (Me.envioDocumentoTransporteOperationCompleted Is Nothing) Then
                Me.envioDocumentoTransporteOperationCompleted = AddressOf Me.OnenvioDocumentoTransporteOperationCompleted
            End If
            ' InvokeAsync returns at once. The result, an error or a cancellation arrives later in
            ' the callback, posted to the synchronization context that was current when the call
            ' started.
            Me.InvokeAsync("envioDocumentoTransporte", New Object() {envioDocumentoTransporteRequestElem}, Me.envioDocumentoTransporteOperationCompleted, userState)
        End Sub
        
        Private Sub OnenvioDocumentoTransporteOperationCompleted(ByVal arg As Object)
            ' The event is raised only when a handler is attached; with no handler, the outcome of
            ' the call is not passed anywhere.
            If (Not (Me.envioDocumentoTransporteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results holds the deserialized response in the same order as the synchronous
                ' call's results array, and Error is set instead when the call failed. The
                ' caller's userState is passed through unchanged so handlers can tell concurrent
                ' calls apart.
                RaiseEvent envioDocumentoTransporteCompleted(Me, New envioDocumentoTransporteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' userState must be the same object that was given to envioDocumentoTransporteAsync,
            ' since it is what identifies the pending call to cancel.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A missing URL is reported as not local before any parsing takes place.
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here. The exception surfaces
            ' from the constructor or from the Url setter, whichever called this.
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class StockMovement
        
        ''' <summary>
        ''' StockMovement is one transport document as sent to the service. Every child element is
        ''' written unqualified, so only the enclosing request element carries the service
        ''' namespace. TaxRegistrationNumber is a string but is declared to the serializer with the
        ''' schema type integer.
        ''' </summary>
        Private taxRegistrationNumberField As String
        
        Private companyNameField As String
        
        ''' <summary>
        ''' The four address properties hold AddressStructurePT objects. An address left Nothing is
        ''' omitted from the XML rather than written as an empty element.
        ''' </summary>
        Private companyAddressField As AddressStructurePT
        
        Private documentNumberField As String
        
        Private aTDocCodeIDField As String
        
        ''' <summary>
        ''' N is the enum's first member and so its default value. A document whose status is never
        ''' set is therefore sent as N. Status values are written by member name: N, T or A.
        ''' </summary>
        Private movementStatusField As MovementStatus
        
        ''' <summary>
        ''' The date data type makes the serializer write only the calendar date and drop the time
        ''' of day. A value at 14:30 on some day is sent as just that day.
        ''' </summary>
        Private movementDateField As Date
        
        ''' <summary>
        ''' GR, the first of GR, GT, GA, GC and GD, is the default, so a document whose type is
        ''' never set goes out as GR.
        ''' </summary>
        Private movementTypeField As MovementType
        
        ''' <summary>
        ''' Item is written under one of two element names, CustomerTaxID or SupplierTaxID, chosen
        ''' by ItemElementName.
        ''' </summary>
        Private itemField As String
        
        ''' <summary>
        ''' ItemElementName is never written itself. Its default, CustomerTaxID, applies unless it
        ''' is changed, so a supplier tax number also needs ItemElementName set to SupplierTaxID.
        ''' When reading, the serializer sets both fields from whichever element arrived.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType
        
        Private customerNameField As String
        
        Private customerAddressField As AddressStructurePT
        
        Private addressToField As AddressStructurePT
        
        Private addressFromField As AddressStructurePT
        
        ''' <summary>
        ''' MovementEndTime has no date data type, so it is written as a full date and time.
        ''' </summary>
        Private movementEndTimeField As Date
        
        ''' <summary>
        ''' MovementEndTime is serialized only when this flag is True. The flag starts False, so an
        ''' end time assigned without setting the flag is not sent.
        ''' </summary>
        Private movementEndTimeSpecifiedField As Boolean
        
        ''' <summary>
        ''' MovementStartTime has no matching Specified flag, so it is always written as a full date
        ''' and time. Left unset, it goes out as Date.MinValue rather than being omitted.
        ''' </summary>
        Private movementStartTimeField As Date
        
        Private vehicleIDField As String
        
        ''' <summary>
        ''' Line elements are written directly inside the document, one per array item, with no
        ''' wrapping element. A Nothing array writes none.
        ''' </summary>
        Private lineField As Line()
        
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
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CompanyAddress() As AddressStructurePT
            Get
                Return Me.companyAddressField
            End Get
            Set
                Me.companyAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DocumentNumber() As String
            Get
                Return Me.documentNumberField
            End Get
            Set
                Me.documentNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ATDocCodeID() As String
            Get
                Return Me.aTDocCodeIDField
            End Get
            Set
                Me.aTDocCodeIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MovementStatus() As MovementStatus
            Get
                Return Me.movementStatusField
            End Get
            Set
                Me.movementStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="date")>  _
        Public Property MovementDate() As Date
            Get
                Return Me.movementDateField
            End Get
            Set
                Me.movementDateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MovementType() As MovementType
            Get
                Return Me.movementTypeField
            End Get
            Set
                Me.movementTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CustomerTaxID", GetType(String), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
         System.Xml.Serialization.XmlElementAttribute("SupplierTaxID", GetType(String), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
        Public Property Item() As String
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
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CustomerName() As String
            Get
                Return Me.customerNameField
            End Get
            Set
                Me.customerNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CustomerAddress() As AddressStructurePT
            Get
                Return Me.customerAddressField
            End Get
            Set
                Me.customerAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property AddressTo() As AddressStructurePT
            Get
                Return Me.addressToField
            End Get
            Set
                Me.addressToField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property AddressFrom() As AddressStructurePT
            Get
                Return Me.addressFromField
            End Get
            Set
                Me.addressFromField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MovementEndTime() As Date
            Get
                Return Me.movementEndTimeField
            End Get
            Set
                Me.movementEndTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MovementEndTimeSpecified() As Boolean
            Get
                Return Me.movementEndTimeSpecifiedField
            End Get
            Set
                Me.movementEndTimeSpecifiedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MovementStartTime() As Date
            Get
                Return Me.movementStartTimeField
            End Get
            Set
                Me.movementStartTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property VehicleID() As String
            Get
                Return Me.vehicleIDField
            End Get
            Set
                Me.vehicleIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Line", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Line() As Line()
            Get
                Return Me.lineField
            End Get
            Set
                Me.lineField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class AddressStructurePT
        
        ''' <summary>
        ''' Each part of the address left Nothing is omitted, so an address with only some parts set
        ''' sends only those elements.
        ''' </summary>
        Private addressdetailField As String
        
        Private cityField As String
        
        Private postalCodeField As String
        
        Private countryField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Addressdetail() As String
            Get
                Return Me.addressdetailField
            End Get
            Set
                Me.addressdetailField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PostalCode() As String
            Get
                Return Me.postalCodeField
            End Get
            Set
                Me.postalCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class Line
        
        ''' <summary>
        ''' OrderReferences repeats unwrapped, like Line: each array item becomes one
        ''' OrderReferences element inside the line.
        ''' </summary>
        Private orderReferencesField As OrderReferences()
        
        Private productDescriptionField As String
        
        ''' <summary>
        ''' Quantity and UnitPrice are Decimal value types, so they are always written, as 0 when
        ''' never set. Decimal also keeps values such as 0.1 or 0.05 exact instead of rounding them
        ''' to binary fractions.
        ''' </summary>
        Private quantityField As Decimal
        
        Private unitOfMeasureField As String
        
        Private unitPriceField As Decimal
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("OrderReferences", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property OrderReferences() As OrderReferences()
            Get
                Return Me.orderReferencesField
            End Get
            Set
                Me.orderReferencesField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ProductDescription() As String
            Get
                Return Me.productDescriptionField
            End Get
            Set
                Me.productDescriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Quantity() As Decimal
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property UnitOfMeasure() As String
            Get
                Return Me.unitOfMeasureField
            End Get
            Set
                Me.unitOfMeasureField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property UnitPrice() As Decimal
            Get
                Return Me.unitPriceField
            End Get
            Set
                Me.unitPriceField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class OrderReferences
        
        ''' <summary>
        ''' When OriginatingON is Nothing, its element is omitted, leaving an empty OrderReferences
        ''' element in the XML.
        ''' </summary>
        Private originatingONField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property OriginatingON() As String
            Get
                Return Me.originatingONField
            End Get
            Set
                Me.originatingONField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType
        
        '''<remarks/>
        CustomerTaxID
        
        '''<remarks/>
        SupplierTaxID
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Enum MovementStatus
        
        '''<remarks/>
        N
        
        '''<remarks/>
        T
        
        '''<remarks/>
        A
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Enum MovementType
        
        '''<remarks/>
        GR
        
        '''<remarks/>
        GT
        
        '''<remarks/>
        GA
        
        '''<remarks/>
        GC
        
        '''<remarks/>
        GD
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class StockMovementResponse
        
        ''' <summary>
        ''' StockMovementResponse is read from the reply's envioDocumentoTransporteResponseElem.
        ''' ResponseStatus is an unwrapped array, so each ResponseStatus element in the reply adds
        ''' one entry. Reply elements with no matching property, such as the DocumentNumber that
        ''' ATServidor echoes back, are skipped by the serializer rather than causing an error.
        ''' </summary>
        Private responseStatusField As ResponseStatus()
        
        ''' <summary>
        ''' This is filled only when the reply carries ATDocCodeID. ATServidor includes it only for
        ''' an accepted document, as a counter padded to nine digits, for example 000000001.
        ''' </summary>
        Private aTDocCodeIDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("ResponseStatus", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ResponseStatus() As ResponseStatus()
            Get
                Return Me.responseStatusField
            End Get
            Set
                Me.responseStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ATDocCodeID() As String
            Get
                Return Me.aTDocCodeIDField
            End Get
            Set
                Me.aTDocCodeIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte")>  _
    Public Class ResponseStatus
        
        ''' <summary>
        ''' ReturnCode is an Integer field, so a reply without a ReturnCode element reads as 0.
        ''' ATServidor sends 0 for acceptance and codes from -21 to -24 for rejected documents.
        ''' </summary>
        Private returnCodeField As Integer
        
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
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub envioDocumentoTransporteCompletedEventHandler(ByVal sender As Object, ByVal e As envioDocumentoTransporteCompletedEventArgs)
End Namespace
