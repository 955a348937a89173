' Checks an XML file against an XSD schema and rebuilds each source line as indented text. It also
' collects numbered error messages and reports progress. XsdVal starts a run, either inline or on
' the thread pool. XmlLerVal then reads the file through a validating reader and fills the line
' array, while ValidationCallBack appends errors. The shared busy flag refuses overlapping runs,
' and XmlValFim stops a scan in progress. Callers read results through ConSit, ConVtx and ConErr,
' and progress goes to the CntExe event and to the callback object set by RegObCbk, at the line
' interval set by RegNciEve.
Imports System.Xml
Imports System.IO
Imports System.Threading
Imports System.Xml.Schema

Public Class XmlFx

    ''' <summary>
    ''' Raised with the current stored line number and the number of errors so far.
    ''' </summary>
    Public Event CntExe(ByVal cnt As Object, ByVal cne As Object)
    '
    Public DbgInf As String
    Public DbgClsTip As String
    Public DbgClsIde As String
    Public erCod As Object
    Public erDes As Object
    '
    Private obCbk As Object
    ''' <summary>
    ''' Progress interval in lines; zero, the default, turns progress reporting off, including the
    ''' final report.
    ''' </summary>
    Private vopEveUsa As Integer
    '
    Private usaInv As Object = False
    ''' <summary>
    ''' Lines subtracted from reader line numbers after multi-line HASH values, so stored lines and
    ''' error numbers shift back by the same amount.
    ''' </summary>
    Private cntInv As Object = 0
    '
    Dim xsdFic As String
    Dim xmlFic As String
    '
    Sub New()
        _XsdValExe = False
        ' An empty array with upper bound -1 until a run fills it.
        ReDim _XsdValErr(-1)
        vopEveUsa = 0
    End Sub

    Function FxIni(Optional ByRef arg As Object = "") As Object
        FxIni = 1
    End Function

    Function FxFim(Optional ByRef arg As Object = "") As Object
        FxFim = 1
    End Function

    Function DbgFx(ByRef arg As Object) As Object
        ' Appends " - " and the current time of day to arg.
        DbgFx = arg & " - " & TimeOfDay
    End Function

    Private _XsdValExe As Boolean
    ReadOnly Property XsdValExe() As Boolean
        Get
            XsdValExe = _XsdValExe
        End Get
    End Property

    Private _Xml() As String
    ReadOnly Property XmlLin() As String()
        Get
            XmlLin = _Xml
        End Get
    End Property

    Private _XsdValErr() As String
    ReadOnly Property XsdValErr() As String()
        Get
            XsdValErr = _XsdValErr
        End Get
    End Property

    Private _XsdValNli As Long
    ReadOnly Property XsdValNli() As Long
        Get
            XsdValNli = _XsdValNli
        End Get
    End Property

    Sub RegObCbk(ByVal cbk As Object)
        On Error Resume Next
        obCbk = Nothing
        obCbk = cbk
    End Sub

    Sub RegNciEve(ByVal vop As Object)
        On Error Resume Next
        vopEveUsa = 0
        ' With On Error Resume Next, a value that cannot convert to Integer leaves the interval at
        ' 0.
        vopEveUsa = vop
    End Sub
    '
    Function ExeVal(ByVal xsd As String, ByVal xml As String) As Object
        ExeVal = 0
        ' Returns 1 whenever the scan ran, even if validation errors were found, so callers must
        ' check NUM.ERR for the outcome.
        If XsdVal(xsd, xml, False) = True Then ExeVal = 1
    End Function

    Sub ConSit(ByVal tpv As Object, ByRef vop As Object)
        Dim tp As String = TxtAjc(tpv)
        Select Case tp
            Case "NUM.LIN"
                vop = XsdValNli

            Case "NUM.ERR"
                ' Index 0 of the error array is never filled, so its upper bound equals the error
                ' count.
                vop = UBound(_XsdValErr)

            Case "SIT.EXE"
                If XsdValExe = True Then vop = 1 Else vop = 0

            Case Else
                vop = 0

        End Select

    End Sub

    Sub ConVtx(ByVal idx As Object, ByRef vop As Object)
        Dim cnt As Integer = 0
        ConSit("NUM.LIN", cnt)
        ' Valid indices run from 1 to the last stored line; any other index yields an empty
        ' string.
        If idx > 0 And idx <= cnt Then
            vop = _Xml(idx)
        Else
            vop = ""
        End If
    End Sub

    Sub ConErr(ByVal idx As Object, ByRef vop As Object)
        Dim cnt As Integer = 0
        ConSit("NUM.ERR", cnt)
        ' Errors are numbered from 1 to the error count.
        If idx > 0 And idx <= cnt Then
            vop = _XsdValErr(idx)
        Else
            vop = ""
        End If
    End Sub

    Function XsdVal(ByVal xsdFic As String, ByVal xmlFic As String, _
                                                Optional ByVal async As Boolean = False) As Boolean
        XsdVal = False
        ' A run already in progress makes the call return False.
        If _XsdValExe = True Then Exit Function

        _XsdValNli = Nothing

        ' A missing file returns False and leaves the previous results untouched.
        If Not File.Exists(xsdFic) Or Not File.Exists(xmlFic) Then Exit Function

        Me.xsdFic = xsdFic
        Me.xmlFic = xmlFic
        ' Busy from here, so a second call before the worker starts is refused.
        _XsdValExe = True
        If async Then
            ' In async mode True comes back at once, and the caller polls SIT.EXE or waits for the
            ' final CntExe event.
            ThreadPool.QueueUserWorkItem(AddressOf XmlLerVal)
        Else
            XmlLerVal()
        End If
        XsdVal = True

    End Function

    Sub XmlValFim()
        ' The read loop tests this flag on each pass, so clearing it stops the scan after the
        ' current node.
        _XsdValExe = False
    End Sub

    Sub XmlFrmVer()
        Dim obj As Object
        obj = CreateObject("BeldeVan.XmlValFrm")
        obj.show()
    End Sub

    ''' <summary>
    ''' Reads the whole file node by node, writing each node's markup into the slot for its line
    ''' number.
    ''' </summary>
    Private Sub XmlLerVal()
        Dim codErv As Object                        'codigo de validacao no registo actual
        Dim sitHsh As Integer                       'situacao do tratamento do hash
        '
        usaInv = False
        cntInv = 0

        Dim cne As Integer = 0                      'contador de linhas guardadas em _Xml

        _XsdValExe = True
        Dim schemas As XmlSchemaCollection = New XmlSchemaCollection()

        'create a validator and turn on validation event handling
        Dim fs As XmlTextReader = New XmlTextReader(Me.xmlFic)
        Dim validator As XmlValidatingReader = New XmlValidatingReader(fs)

        Try

            AddHandler validator.ValidationEventHandler, AddressOf ValidationCallBack
            '
            ReDim _XsdValErr(0)
            'Add schema
            schemas.Add(Nothing, Me.xsdFic)
            validator.Schemas.Add(schemas)

            'rotina de instanciacao do array de linhas do ficheiro
            ReDim _Xml(100000)
            ' And evaluates both sides, so one more node is read after the flag is cleared.
            While validator.Read And _XsdValExe

                _XsdValNli = validator.LineNumber - cntInv
                If _XsdValNli <> cne Then
                    'rotina de definicao do tamanho  do array de linhas do ficheiro
                    cne = _XsdValNli
                    ' Grows the array 100000 slots past the needed line, so resizing stays rare.
                    If cne > UBound(_Xml) Then ReDim Preserve _Xml(cne + 100000)
                    ' A new line starts with three spaces per nesting depth.
                    _Xml(cne) = Space(3 * fs.Depth)
                    '
                    EveExeOk_CntExe(cne, codErv)
                End If

                Select Case validator.NodeType
                    Case XmlNodeType.XmlDeclaration
                        _Xml(cne) &= "<?xml " & validator.Value & "?>"

                    Case XmlNodeType.Element
                        If Trim(UCase(validator.Name)) = "HASH" Then sitHsh = 1
                        _Xml(cne) &= "<" & validator.Name
                        If validator.HasAttributes Then
                            validator.MoveToFirstAttribute()
                            Do
                                _Xml(cne) &= " " & validator.Name & "=""" & validator.Value & """"
                                ' A schemaLocation attribute starting with the SAF-T PT namespace
                                ' turns on the HASH line adjustment.
                                If Left(validator.Name & "=""" & validator.Value, 56) = "xmlns:schemaLocation=""urn:OECD:StandardAuditFile-Tax:PT_" Then
                                    usaInv = True
                                End If

                            Loop While validator.MoveToNextAttribute()
                            validator.MoveToElement()
                        End If
                        _Xml(cne) &= ">"


                    Case XmlNodeType.EndElement
                        If usaInv AndAlso Trim(UCase(validator.Name)) = "HASH" Then
                            If sitHsh = 2 Then cntInv += 2 : cne = cne - 2

                            sitHsh = 0
                        End If

                        _Xml(cne) &= "</" & validator.Name & ">"

                    Case XmlNodeType.Text
                        _Xml(cne) &= fs.Value
                        If sitHsh = 1 And InStr(fs.Value, vbLf) Then sitHsh = 2

                End Select

            End While


        Catch e As Exception
            ' A schema that does not load or a file that is not well-formed ends the scan with its
            ' error, numbered with the line reached.
            ReDim Preserve _XsdValErr(UBound(_XsdValErr) + 1)
            _XsdValErr(UBound(_XsdValErr)) = Right("00000000" & (fs.LineNumber - cntInv), 8) & ": " & e.Message
        Finally
            ' Trims the array to the last stored line; index 0 stays unused.
            ReDim Preserve _Xml(cne)
            validator = Nothing
            fs.Close()
            fs = Nothing
            schemas = Nothing

        End Try

        _XsdValExe = False
        ' The busy flag is cleared before this forced final report, so a handler already sees
        ' SIT.EXE as 0.
        EveExeOk_CntExe(cne, codErv, 1)

    End Sub

    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Dim msg As String = ""
        ' Maps the reader's line to the adjusted numbering used by the line array.
        Dim nli As Object = sender.LineNumber - cntInv
        Dim idx As Long = UBound(_XsdValErr) + 1
        '
        ReDim Preserve _XsdValErr(idx)

        ' Quotes the text rebuilt so far for that line, which may still be partial when the error
        ' fires.
        If Trim(_Xml(nli)) <> "" Then msg = " (" & ControlChars.Quote & "..." & Trim(_Xml(nli)) & "..." & ControlChars.Quote & ")"

        _XsdValErr(idx) = Right("00000000" & nli, 8) & ": " & e.Message & msg

    End Sub

    Function TxtAjc(ByRef vop As Object) As Object
        On Error Resume Next
        Dim txt As String = ""
        ' If conversion fails, the error is skipped and the result stays an empty string.
        txt = UCase(Trim(vop))
        TxtAjc = txt
    End Function

    Private Function EveNciOk(ByVal cnt As Long, ByVal cic As Long, _
                                  Optional ByVal frc As Integer = 0) As Object

        EveNciOk = 1
        Dim rac As Integer = 0
        ' Without a positive interval, no report is made, not even a forced one.
        If cic <= 0 Then
            EveNciOk = 0

        Else
            rac = cnt Mod cic
            If frc = 0 And rac <> 0 Then EveNciOk = 0

        End If

    End Function

    Private Sub EveExeOk_CntExe(ByVal cnt As Long, ByVal cne As Long, Optional ByVal frc As Integer = 0)
        Dim cic As Integer = EveNciOk(cnt, vopEveUsa, frc)
        If cic = 1 Then
            ' The incoming value is replaced with the current error count.
            cne = UBound(_XsdValErr)
            EveExe_CntExe(cnt, cne)
        End If

    End Sub

    Private Sub EveExe_CntExe(ByVal cnt As Long, ByVal cne As Long)
        On Error Resume Next
        Dim nli As Integer = cnt
        Dim ner As Integer = cne
        RaiseEvent CntExe(nli, ner)
        ' On Error Resume Next ignores a missing callback object or a missing method on it.
        obCbk.Cbk_XmlFx_CntExe(nli, ner)

    End Sub

End Class
