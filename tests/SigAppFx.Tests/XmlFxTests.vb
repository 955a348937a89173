Imports System.Threading

Public Class XmlFxTests

    ''' <summary>
    ''' Temp folder shared by every fact in this class, so each fact passes a distinct base name to
    ''' Ficheiros.
    ''' </summary>
    Private Shared ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "SigAppFx.XmlFxTests")
    ''' <summary>
    ''' Schema for a Lista holding one or more Item elements, each with a single Qtd that must be an
    ''' xs:int.
    ''' </summary>
    Private Const XsdNs As String = "<?xml version=""1.0""?>" & vbLf &
        "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""urn:teste"" xmlns=""urn:teste"" elementFormDefault=""qualified"">" &
        "<xs:element name=""Lista""><xs:complexType><xs:sequence><xs:element name=""Item"" maxOccurs=""unbounded""><xs:complexType><xs:sequence>" &
        "<xs:element name=""Qtd"" type=""xs:int""/></xs:sequence></xs:complexType></xs:element></xs:sequence></xs:complexType></xs:element></xs:schema>"

    ''' <summary>Writes the schema (in urn:teste, or in no namespace) and an XML file of n items.</summary>
    Private Shared Function Ficheiros(ByVal nome As String, ByVal n As Integer, Optional ByVal qtd As String = "1", Optional ByVal ns As Boolean = True) As String()
        Directory.CreateDirectory(Pasta)
        Dim xsd As String = Path.Combine(Pasta, nome & ".xsd"), xml As String = Path.Combine(Pasta, nome & ".xml")
        ' Removing these two attributes gives the same schema with no target namespace, to match
        ' the XML written without xmlns.
        File.WriteAllText(xsd, If(ns, XsdNs, XsdNs.Replace(" targetNamespace=""urn:teste"" xmlns=""urn:teste""", "")))
        Dim sb As New Text.StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & If(ns, "<Lista xmlns=""urn:teste"">", "<Lista>") & vbLf)
        For i As Integer = 1 To n
            ' Only the last item takes qtd, so a bad value is always in the final item.
            sb.Append("<Item>" & vbLf & "<Qtd>" & If(i = n, qtd, "1") & "</Qtd>" & vbLf & "</Item>" & vbLf)
        Next
        File.WriteAllText(xml, sb.Append("</Lista>" & vbLf).ToString())
        Return {xsd, xml}
    End Function

    ''' <summary>
    ''' Reads one state value through late-bound ConSit and converts it to Integer.
    ''' </summary>
    Private Shared Function Sit(ByVal x As Object, ByVal tp As String) As Integer
        Dim v As Object = 0
        x.ConSit(tp, v)
        Return v
    End Function

    ''' <summary>A caller's callback object: records each call, and may stop the run.</summary>
    Public Class Cbk
        Public Xml As Object
        Public Parar As Integer
        Public ReadOnly Chamadas As New List(Of String)
        Public ReadOnly Fim As New ManualResetEvent(False)

        ''' <summary>
        ''' Records "line/errors/state" on each call; once Parar is positive and reached it asks the
        ''' run to stop, and when the state is 0 it signals Fim so an asynchronous fact can wait for
        ''' the end.
        ''' </summary>
        Public Sub Cbk_XmlFx_CntExe(ByVal lin As Object, ByVal err As Object)
            Dim exe As Integer = Sit(Xml, "SIT.EXE")
            Chamadas.Add(lin & "/" & err & "/" & exe)
            If lin >= Parar And Parar > 0 Then Xml.XmlValFim()
            If exe = 0 Then Fim.Set()
        End Sub
    End Class

    <Fact>
    Sub J9_ficheiro_valido_sem_erros_e_linhas_indentadas()
        Dim f As String() = Ficheiros("valido", 2)
        ' Created by ProgID, so every member call here is late-bound.
        Dim x As Object = CreateObject("SigAppFx.XmlFx")
        Assert.Equal(1, x.ExeVal(f(0), f(1)))
        ' The state key is accepted in lower case and with a trailing space.
        Assert.Equal(9, Sit(x, "num.lin "))
        Assert.Equal(0, Sit(x, "NUM.ERR"))
        Dim v As Object = ""
        ' Lines come back indented by three spaces per nesting level, with the declaration and
        ' root unindented; a number past the last line gives "".
        x.ConVtx(1, v) : Assert.Equal("<?xml version=""1.0"" encoding=""utf-8""?>", v)
        x.ConVtx(2, v) : Assert.Equal("<Lista xmlns=""urn:teste"">", v)
        x.ConVtx(4, v) : Assert.Equal("      <Qtd>1</Qtd>", v)
        x.ConVtx(5, v) : Assert.Equal("   </Item>", v)
        x.ConVtx(10, v) : Assert.Equal("", v)
    End Sub

    <Fact>
    Sub J9_valor_invalido_da_so_o_seu_erro()
        ' Runs once with the namespace and once without, expecting the same error both ways.
        For Each ns As Boolean In {True, False}
            Dim f As String() = Ficheiros("invalido" & ns, 3, "dois", ns)
            Dim x As Object = CreateObject("SigAppFx.XmlFx")
            ' XsdVal returns True even when the file fails validation; errors are read through
            ' NUM.ERR and ConErr.
            Assert.True(x.XsdVal(f(0), f(1)))
            Assert.Equal(1, Sit(x, "NUM.ERR"))
            Dim e As Object = ""
            x.ConErr(1, e)
            ' The error starts with the line number padded to eight digits and ends with a snippet
            ' of the offending text.
            Assert.StartsWith("00000010: ", e)
            Assert.Contains("dois", e)
            Assert.EndsWith("(""...<Qtd>dois..."")", e)
            x.ConErr(2, e) : Assert.Equal("", e)
        Next
    End Sub

    <Fact>
    Sub J9_ficheiro_em_falta_da_False()
        Dim f As String() = Ficheiros("falta", 1)
        Dim x As Object = CreateObject("SigAppFx.XmlFx")
        Dim c As New Cbk With {.Xml = x}
        ' Asks for a callback on every line, yet none arrives because a missing file stops the run
        ' before it reads anything.
        x.RegObCbk(c) : x.RegNciEve(1)
        Assert.False(x.XsdVal(f(0), f(1) & ".nao"))
        Assert.Equal(0, x.ExeVal(f(0) & ".nao", f(1)))
        Assert.Empty(c.Chamadas)
        Assert.Equal(0, Sit(x, "NUM.LIN"))
    End Sub

    <Fact>
    Sub J9_xml_mal_formado_e_xsd_que_nao_carrega_dao_erro()
        Dim f As String() = Ficheiros("malformado", 2)
        File.WriteAllText(f(1), File.ReadAllText(f(1)).Replace("</Lista>", "</List>"))
        Dim x As Object = CreateObject("SigAppFx.XmlFx")
        Assert.True(x.XsdVal(f(0), f(1)))
        Assert.Equal(1, Sit(x, "NUM.ERR"))
        Dim e As Object = ""
        x.ConErr(1, e) : Assert.StartsWith("00000009: ", e)
        ' A truncated schema cannot load; XsdVal still returns True with one error, and a
        ' synchronous run ends with state 0.
        File.WriteAllText(f(0), "<xs:schema")
        Assert.True(x.XsdVal(f(0), f(1)))
        Assert.Equal(1, Sit(x, "NUM.ERR"))
        Assert.Equal(0, Sit(x, "SIT.EXE"))
    End Sub

    <Fact>
    Sub J10_callback_e_evento_a_cada_n_linhas_e_no_fim()
        Dim f As String() = Ficheiros("nci", 4)
        ' Created with New so that AddHandler can attach to the CntExe event, which a late-bound
        ' Object cannot.
        Dim x As New XmlFx
        Dim c As New Cbk With {.Xml = x}
        Dim eventos As New List(Of String)
        AddHandler x.CntExe, Sub(lin, err) eventos.Add(lin & "/" & err & "/" & Sit(x, "SIT.EXE"))
        x.RegObCbk(c) : x.RegNciEve(5)
        x.XsdVal(f(0), f(1))
        ' Four items give 15 lines: a call every 5 lines with state 1, then a final call at the
        ' end with state 0.
        Assert.Equal({"5/0/1", "10/0/1", "15/0/1", "15/0/0"}, c.Chamadas)
        Assert.Equal(c.Chamadas, eventos)
    End Sub

    <Fact>
    Sub J10_assincrono_corre_no_pool_e_XmlValFim_para()
        ' Two hundred items with an invalid last Qtd, so only a full run finds an error.
        Dim f As String() = Ficheiros("async", 200, "x")
        Dim x As Object = CreateObject("SigAppFx.XmlFx")
        Dim c As New Cbk With {.Xml = x, .Parar = 20}
        x.RegObCbk(c) : x.RegNciEve(10)
        ' The third argument starts the run in the background and returns at once; a second start
        ' while it runs returns False.
        Assert.True(x.XsdVal(f(0), f(1), True))
        Assert.False(x.XsdVal(f(0), f(1), True))
        Assert.True(c.Fim.WaitOne(30000))
        Assert.Equal({"10/0/1", "20/0/1", "20/0/0"}, c.Chamadas)
        Assert.Equal(20, Sit(x, "NUM.LIN"))
        Assert.Equal(0, Sit(x, "NUM.ERR"))
        ' A stopped run leaves the next one free to start.
        c.Parar = 0
        ' With no stop requested, the synchronous run reaches the last item and finds its error.
        Assert.Equal(1, x.ExeVal(f(0), f(1)))
        Assert.Equal(1, Sit(x, "NUM.ERR"))
    End Sub

    <Fact>
    Sub J11_XmlFrmVer_abre_o_formulario()
        Dim x As New XmlFx
        x.XmlFrmVer()
        ' Single fails the fact unless exactly one form of that type is open.
        Dim frm As Form = Application.OpenForms.Cast(Of Form).Single(Function(o) o.GetType().FullName = "BeldeVan.XmlValFrm")
        Assert.True(frm.Visible)
        frm.Close()
    End Sub

End Class
