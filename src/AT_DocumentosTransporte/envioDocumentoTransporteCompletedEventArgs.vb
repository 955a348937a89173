' Carries the outcome of an asynchronous envioDocumentoTransporte call. The base class keeps the
' error, the cancelled flag and the user state, and Result returns the first element of the
' results array as a StockMovementResponse.
Option Strict On
Option Explicit On


Namespace AT_DocumentosTransporte
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class envioDocumentoTransporteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As StockMovementResponse
            Get
                ' Rethrows the stored error, or throws if the call was cancelled, so a failed call
                ' never yields a response.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),StockMovementResponse)
            End Get
        End Property
    End Class
End Namespace
