Imports SigAppFx.GlbCom

' Windows Forms under Mono crashes when two tests use it at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The GlbCom helpers, as the library's own callers use them (ByRef outputs of their own type).</summary>
Public Class GlbComTests

    ''' <summary>
    ''' TxtSep moves the text before the first separator into vs and leaves the rest in v with ok 1.
    ''' For "a,b,c": vs "a", v "b,c". When the separator is absent, vs gets all of v, v becomes ""
    ''' and ok is 0.
    ''' </summary>
    <Fact>
    Sub J15_TxtSep_e_TxtSep2vG()
        Dim v As Object = "a,b,c", vs As Object = "", ok As Object = 0
        TxtSep(v, ",", vs, ok)
        Assert.Equal("a|b,c|1", vs & "|" & v & "|" & ok)
        TxtSep(v, ";", vs, ok)
        Assert.Equal("b,c||0", vs & "|" & v & "|" & ok)
        Dim n As Object = 0
        ' Given a numeric output, the head is converted: "12;x" yields 12.0.
        v = "12;x" : TxtSep(v, ";", n)
        Assert.Equal(12.0, n)
        Dim v1 As Object = "", v2 As Object = ""
        ' "<" splits at the last separator ("a=b" | "c") and returns 1. ">" splits at the first
        ' one, and mode "S" or order "2/1" puts the parts in reverse order. With no separator, "N"
        ' puts the text in v2 and returns 0, while "P" puts it in v1.
        Assert.Equal(1, TxtSep2vG("<", "P", "1/2", "a=b=c", "=", v1, v2))
        Assert.Equal("a=b|c", v1 & "|" & v2)
        TxtSep2vG(">", "S", "1/2", "a=b=c", "=", v1, v2)
        Assert.Equal("b=c|a", v1 & "|" & v2)
        TxtSep2vG(">", "P", "2/1", "a=b=c", "=", v1, v2)
        Assert.Equal("b=c|a", v1 & "|" & v2)
        Assert.Equal(0, TxtSep2vG(">", "N", "1/2", "abc", "=", v1, v2))
        Assert.Equal("|abc", v1 & "|" & v2)
        TxtSep2vG(">", "P", "1/2", "abc", "=", v1, v2)
        Assert.Equal("abc|", v1 & "|" & v2)
        TxtSepExe("S", "a=b", "=", v1, v2)
        Assert.Equal("b|a", v1 & "|" & v2)
        ' TxtSepPos counts from 1: in "a.b.c", "R" gives the last dot (4) and ">" the first (2).
        Assert.Equal(4, TxtSepPos("R", "a.b.c", "."))
        Assert.Equal(2, TxtSepPos(">", "a.b.c", "."))
        ' A negative count takes characters from the right: -2 on "abcdef" gives "ef" and leaves
        ' "abcd".
        v = "abcdef" : TxtSepDig(v, -2, vs)
        Assert.Equal("ef|abcd", vs & "|" & v)
    End Sub

    <Fact>
    Sub J15_TxtSepGen_modos()
        Dim a1 As Object, a2 As Object = ""
        ' Each row is mode, input, expected a1, expected a2. "<" splits at the last separator, S
        ' swaps the two parts, and an unknown mode "X" acts like a swap. With no separator, "SE"
        ' puts the text in a2 and "PE" in a1. "MT" trims and upper-cases: " a = b " gives "A" and
        ' "B".
        Dim casos As String()() = {
            New String() {"PE", "a=b=c", "a", "b=c"}, New String() {"PE<", "a=b=c", "a=b", "c"},
            New String() {"PS", "a=b=c", "b=c", "a"}, New String() {"PS<", "a=b=c", "c", "a=b"},
            New String() {"SE", "abc", "", "abc"}, New String() {"PE", "abc", "abc", ""},
            New String() {"RS<", "a=b=c", "a=b", "c"}, New String() {"X", "a=b", "b", "a"},
            New String() {"PE MT", " a = b ", "A", "B"}}
        For Each c As String() In casos
            a1 = c(1)
            TxtSepGen(c(0), "=", a1, a2)
            ' The mode is put on both sides so that a failing row names its own case.
            Assert.Equal(c(0) & ":" & c(2) & "|" & c(3), c(0) & ":" & a1 & "|" & a2)
        Next
    End Sub

    <Fact>
    Sub J15_substituicoes_e_eliminacoes()
        ' A trailing separator is dropped ("a|b|" gives "a,b"), but an empty field in the middle
        ' is kept ("a||b" gives "a,,b").
        Assert.Equal("a,b", TxtSbtExe("a|b|", "|", ","))
        Assert.Equal("a,,b", TxtSbtExe("a||b", "|", ","))
        Dim v As String = "a-b-c"
        ' Mode "r" replaces every match and "1" only the first.
        TxtSbtKey("r", v, "-", "+") : Assert.Equal("a+b+c", v)
        v = "a-b-c" : TxtSbtKey("1", v, "-", "+") : Assert.Equal("a+b-c", v)
        v = "a-b" : TxtSbtKey("R", v, "-", "--") : Assert.Equal("a-b", v)
        Assert.Equal("1 234 567", TxtCarSbt("1.234.567", ".", " "))
        ' In TxtCarEli, "0" removes the listed characters anywhere, "<" only on the left, "2" only
        ' on the right, "<>" on both sides, and "9" leaves the text alone. A text made only of
        ' listed characters trims to "".
        Assert.Equal("abc", TxtCarEli("0", "a-b-{c}", "-{}"))
        Assert.Equal("ab  ", TxtCarEli("<", "  ab  ", " "))
        Assert.Equal("  ab", TxtCarEli("2", "  ab  ", " "))
        Assert.Equal("ab", TxtCarEli("<>", "  ab  ", " "))
        Assert.Equal("  ab  ", TxtCarEli("9", "  ab  ", " "))
        Assert.Equal("|", TxtCarEli("<", "   ", " ") & "|" & TxtCarEli(">", "   ", " "))
        Dim a As Object = "", s As Object = "", r As Object = "", n As Object = 0
        ' The pair "<,>" marks an opening and a closing delimiter. "ab<x>cd" splits into before,
        ' inside and after with n 1; without an opening "<", a keeps the whole text and n is 0.
        ' The same character may open and close.
        TxtSbtPrp("ab<x>cd", "<,>", a, s, r, n)
        Assert.Equal("ab|x|cd|1", a & "|" & s & "|" & r & "|" & n)
        TxtSbtPrp("abx>cd", "<,>", a, s, r, n)
        Assert.Equal("abx>cd|||0", a & "|" & s & "|" & r & "|" & n)
        TxtSbtPrp("a""b""c", """,""", a, s, r, n)
        Assert.Equal("a|b|c|1", a & "|" & s & "|" & r & "|" & n)
        ' With "SEP" (any case) the separator is inserted only when the first part does not
        ' already end with it, and is omitted when that part is empty; an empty mode just
        ' concatenates.
        Assert.Equal("C:\dir\f", TxtJun("SEP", "\", "C:\dir\", "f"))
        Assert.Equal("C:\dir\f", TxtJun("sep", "\", "C:\dir", "f"))
        Assert.Equal("f", TxtJun("SEP", "\", "", "f"))
        Assert.Equal("ab", TxtJun("", "\", "a", "b"))
        ' DBNull becomes empty text; TxtAjc trims and upper-cases.
        Assert.Equal("12.5", TxtCv(12.5))
        Assert.Equal("", TxtCv(DBNull.Value))
        Assert.Equal("AB", TxtAjc(" ab "))
    End Sub

    <Fact>
    Sub J15_TxtArrSep_TxtArrJun_TxtSepArr()
        ' The arrays are 1-based, and slot 0 stays Nothing. "a,b,,c" gives 4 items, counting the
        ' empty one. When joined, the empty item is skipped in the text ("a-b-c") but still
        ' counted (ncp 4); mode "LTX" yields a count of 0.
        Dim arr As Object = New Object() {}, n As Object = 0
        TxtArrSep("SEP", ",", "a,b,,c", arr, n)
        Assert.Equal(4, n)
        Assert.Equal(New Object() {Nothing, "a", "b", "", "c"}, arr)
        Dim txt As Object = "", ncp As Object = 0
        TxtArrJun("SEP", "-", arr, txt, ncp)
        Assert.Equal("a-b-c", txt)
        Assert.Equal(4, ncp)
        TxtArrSep("LTX", ",", "a,b", arr, n)
        Assert.Equal(0, n)
        Dim txc As Object = New String() {}
        Assert.Equal(2, TxtSepArr("a;b", ";", txc))
        Assert.Equal(New String() {Nothing, "a", "b"}, txc)
        Assert.Equal(0, TxtSepArr("", ";", txc))
    End Sub

    <Fact>
    Sub J16_grupos_com_etiqueta()
        Dim t1 As String = "", t2 As String = "", t3 As String = "", ok As Integer
        ' Tags are matched without regard to case. t1 gets the text without the found group, t2
        ' its value and t3 whatever follows it, with ok 1. With a missing tag, t1 keeps the whole
        ' text and ok is 0. A bracketed value such as "[x]" is kept whole.
        TxtGrpSep("[A=1][B=x]", "b", t1, t2, t3, ok)
        Assert.Equal("[A=1]|x||1", t1 & "|" & t2 & "|" & t3 & "|" & ok)
        TxtGrpSep("[A=1]", "C", t1, t2, t3, ok)
        Assert.Equal("[A=1]|||0", t1 & "|" & t2 & "|" & t3 & "|" & ok)
        TxtGrpSep("[A=[x]]z", "a", t1, t2, t3, ok)
        Assert.Equal("[x]|z", t2 & "|" & t3)
        Dim g As String = "[A=1][B=2]"
        ' Replacing a value removes the group and appends the new one at the end, which is why A
        ' moves behind B. In TxtGrpAR a value of 0 or a blank removes the group, and any other
        ' value adds it.
        TxtGrpSbt(g, "a", "5") : Assert.Equal("[B=2][A=5]", g)
        TxtGrpAR(g, "B", 0) : Assert.Equal("[A=5]", g)
        TxtGrpAR(g, "C", 2.5) : Assert.Equal("[A=5][C=2.5]", g)
        TxtGrpAR(g, "A", " ") : Assert.Equal("[C=2.5]", g)
        Dim vl As Object = 0
        TxtGrpCon(g, "c", vl) : Assert.Equal(2.5, vl)
        ' Writing "sim" stores the tag upper-cased as "OK=S"; reading it back gives "S" or 1
        ' depending on whether the output variable holds text or a number.
        TxtGrpSN("A", "ok", g, "sim") : Assert.Equal("[C=2.5][OK=S]", g)
        Dim sn As Object = "", sni As Object = 0
        TxtGrpSN("L", "OK", g, sn) : Assert.Equal("S", sn)
        TxtGrpSN("L", "OK", g, sni) : Assert.Equal(1, sni)
        Dim ide As String = "", txi As String = ""
        TxtGrpCmp("[KEY=val]", ide, txi)
        Assert.Equal("KEY|val", ide & "|" & txi)
    End Sub

    <Fact>
    Sub J17_sim_nao()
        ' The output variable's type picks the form: text gets "Sim"/"Não" and a number gets 0/1.
        ' With a third argument of 1, the input 1 gives 0. Unrecognised text counts as no, while
        ' TxtSimNaoOk reports it as -1.
        Dim s As Object = "", n As Object = 0, sn As Object = 0
        TxtSimNao("sim", s) : Assert.Equal("Sim", s)
        TxtSimNao("n", n) : Assert.Equal(0, n)
        TxtSimNao(True, n) : Assert.Equal(1, n)
        TxtSimNao(1, n, 1) : Assert.Equal(0, n)
        TxtSimNao("abc", s) : Assert.Equal("Não", s)
        TxtSimNao("1", n) : Assert.Equal(1, n)
        TxtSimNaoOk("não", sn) : Assert.Equal(0, sn)
        TxtSimNaoOk("S", sn) : Assert.Equal(1, sn)
        TxtSimNaoOk("talvez", sn) : Assert.Equal(-1, sn)
        ' The second argument picks the result form: a letter ("SN"), a word ("tx3"), a Boolean
        ' ("TF"), or the first or second entry of a "VOP:" list for no and yes. Numeric list
        ' entries come back as Double, and with no form the result is 1.
        Assert.Equal("S", TxtSN("si", "SN"))
        Assert.Equal("Não", TxtSN(0, "tx3"))
        Assert.Equal(True, TxtSN("S", "TF"))
        Assert.Equal("On", TxtSN("S", "VOP:Off,On"))
        Assert.Equal(0.0, TxtSN("N", "VOP:0,10"))
        Assert.Equal(1, TxtSN("SIM"))
        VarSaiSN("sim", s) : Assert.Equal("S", s)
        VarSaiSN("sim", n) : Assert.Equal(1, n)
        VarSaiSN("sim", n, "T") : Assert.Equal("S", n)
    End Sub

    <Fact>
    Sub J18_numeros_e_texto()
        ' Only the leading number is read and a comma does not count as a decimal point, so "12,5"
        ' gives 12 and "abc" gives 0.
        Assert.Equal(12.0, NumCv("12,5"))
        Assert.Equal(0.0, NumCv("abc"))
        Dim v As Object = 9, ok As Object = 9
        NumCnv(New Object, v, ok) : Assert.Equal("0|0", v & "|" & ok)
        ' A positive width pads on the left and a negative one on the right ("42000"). A negative
        ' number is padded with spaces rather than the fill character.
        Assert.Equal("00042", NumCnvTxt(42, 5, "0"))
        Assert.Equal("42000", NumCnvTxt(42, -5, "0"))
        Assert.Equal("  -42", NumCnvTxt(-42, 5, "0"))
        Assert.Equal("456", NumTxtGen("<", 123456, 3, "0"))
        ' Arguments that are not numeric are ignored; with no arguments the result is 0.
        Assert.Equal(7.0, NumMax(3, "7", "abc"))
        Assert.Equal(0.0, NumMax())
        Assert.Equal(-1.0, NumMin(3, 7, -1))
        ' In both cases the result lies between the other two arguments: 5 stays 5, and 2 is
        ' raised to 4.
        Assert.Equal(5.0, NumMinVli(5, 3, 7))
        Assert.Equal(4.0, NumMinVli(2, 9, 4))
        Assert.Equal("ABC", TxtBin("65,66", 67))
        Assert.Equal("x A y BC", TxtSbtCodAsc("x chr$(65) y bin$(66,67)"))
        Dim inf As String = ""
        NumArrParInf("2", inf) : Assert.Equal("Simetrico", inf)
    End Sub

    <Fact>
    Sub J18_NumArrPar_tipos()
        ' Each row is value, type, step and expected value. Type 0 rounds down (12.3 to 12.0),
        ' type 1 rounds to the nearest step (10.3, 10.2, 10.8), types 2 and 3 round away from zero
        ' (12.1 to 12.5, -12.3 to -12.5), and type -1 changes nothing. arr receives the original
        ' minus the result.
        Dim casos As Double()() = {
            New Double() {12.3, 0, 0.5, 12.0}, New Double() {10.3, 1, 1, 10.5}, New Double() {10.2, 1, 1, 10.0},
            New Double() {10.8, 1, 1, 11.0}, New Double() {12.3, 2, 0.5, 12.5}, New Double() {-12.3, 2, 0.5, -12.5},
            New Double() {12.1, 3, 0.5, 12.5}, New Double() {12.0, 3, 0.5, 12.0}, New Double() {0.3, 2, 0.1, 0.3},
            New Double() {7.7, -1, 1, 7.7}}
        For Each c As Double() In casos
            Dim vl As Double = c(0), arr As Double = 9
            NumArrPar(vl, CInt(c(1)), c(2), arr)
            Assert.Equal(c(3), vl, 9)
            If c(1) >= 0 Then Assert.Equal(c(0) - c(3), arr, 9) Else Assert.Equal(0.0, arr)
        Next
        ' A step of 0 is replaced by 1 and written back into par, so 7.4 rounds to 7.
        Dim v0 As Double = 7.4, par As Double = 0
        NumArrPar(v0, 2, par)
        Assert.Equal("7|1", v0 & "|" & par)
    End Sub

    <Fact>
    Sub J18_NumArrNdec_e_derivados()
        ' Columns are value, type, decimals and expected value: 0 truncates (2.349 to 2.34), 2
        ' rounds half away from zero (2.345 to 2.35, -2.345 to -2.35), and 3 rounds up (2.341 to
        ' 2.35). par receives 10^-decimals, or 1 when decimals is below 1.
        Dim casos As Double()() = {
            New Double() {2.349, 0, 2, 2.34}, New Double() {2.345, 2, 2, 2.35}, New Double() {2.344, 1, 2, 2.34},
            New Double() {2.341, 3, 2, 2.35}, New Double() {2.34, 3, 2, 2.34}, New Double() {1.996, 2, 2, 2.0},
            New Double() {-2.345, 2, 2, -2.35}, New Double() {0.125, 2, 2, 0.13}, New Double() {9.5, 2, 0, 10.0}}
        For Each c As Double() In casos
            Dim vl As Double = c(0), par As Double
            NumArrNdec(vl, CInt(c(1)), CInt(c(2)), , par)
            Assert.Equal(c(3), vl, 9)
            Assert.Equal(If(c(2) < 1, 1, 10 ^ -c(2)), par, 12)
        Next
        Dim txa As String = ""
        Dim vs As Integer = 1
        ' The digits are read as a fraction, and rounding 996 to two digits carries over, so txa
        ' becomes "00" and vs becomes 1.
        NumArrNdecTx("996000", 2, vs, txa)
        Assert.Equal("00|1", txa & "|" & vs)
        Dim vb As Object = 2.345, va As Object = ""
        ' With three arguments the value is rounded in place; with a fourth, the result goes there
        ' and vb is left unchanged.
        NumArrDec(2, 2, vb) : Assert.Equal(2.35, vb, 9)
        va = "x" : vb = 2.345
        NumArrDec(2, 2, vb, va)
        Assert.Equal(2.35, va, 9) : Assert.Equal(2.345, vb)
        ' NumArrCash returns a Decimal and also accepts text input.
        Assert.Equal(2.35D, NumArrCash(2.345, 2))
        Assert.Equal(2.4D, NumArrCash("2.35", 2, 1))
        Assert.Equal(12.5, NumArr(12.3, 2, 0.5), 9)
        Assert.Equal(2.35, NumArr(2.345, 2, "2D"), 9)
        Assert.Equal(2.35, NumArr(2.345, 2, 2, "S"), 9)
    End Sub

    <Fact>
    Sub J19_variaveis()
        Dim n As Object = 0, s As Object = ""
        ' Without a type argument the output's current type decides the conversion ("12abc" gives
        ' 12.0); "T" forces text and "N" forces a number.
        VarSai("12abc", n) : Assert.Equal(12.0, n)
        VarSai(5, s) : Assert.Equal("5", s)
        VarSai(5, n, "T") : Assert.Equal("5", n)
        VarSai("x", s, "N") : Assert.Equal(0.0, s)
        ' VarTip reports "T" or "N" from the value, unless a second argument "$" or "#" overrides
        ' it.
        Assert.Equal("T|N|T|N", VarTip("x") & "|" & VarTip(1) & "|" & VarTip(1, "$") & "|" & VarTip("x", "#"))
        Dim a As Object = "x", b As Object = 1
        VarLpz(a) : VarLpz(b, "T")
        Assert.Equal("|", a & "|" & b)
        a = "x" : b = 2 : VarSwap(a, b)
        Assert.Equal("2|x", a & "|" & b)
        Dim t As Object = 0
        VarCnvTip("7", t) : Assert.Equal(7.0, t)
        VarSaiUsa(t, "txt", 3, "$") : Assert.Equal("txt", t)
        Dim lva As Object = New Object() {}, nop As Object = 0
        ' The list becomes a 1-based array with slot 0 left Nothing; VarSaiLva skips slot 0 when
        ' joining with commas.
        VarCnvLva("a,b", lva, nop)
        Assert.Equal(New Object() {Nothing, "a", "b"}, lva)
        Assert.Equal(2, nop)
        Dim txt As Object = ""
        VarSaiLva(New Object() {"", "x", "y"}, txt, nop)
        Assert.Equal("x,y|2", txt & "|" & nop)
        VarSaiNum(3.7, t) : Assert.Equal(3.7, t)
    End Sub

    <Fact>
    Sub J19_arrays()
        Dim arr As Object = New Object() {"zero"}
        ' ArrInc appends an element (an empty one when no value is given) and returns the new
        ' upper bound.
        Assert.Equal(1, ArrInc(arr, "um"))
        Assert.Equal(2, ArrInc(arr))
        Assert.Equal(2, ArrDim(arr))
        ' A non-array gives -1 for both the upper bound and the rank.
        Assert.Equal(-1, ArrDim(5))
        Assert.Equal(1, ArrNumDim(arr))
        Assert.Equal(2, ArrNumDim(New Integer(1, 1) {}))
        Assert.Equal(-1, ArrNumDim("x"))
        Dim r As Object = Nothing
        ArrSep("a,b", r)
        Assert.Equal(New Object() {Nothing, "a", "b"}, r)
        ' Text is split into a 1-based array, while an array is passed back unchanged.
        ArrSep(New Object() {"x", "y"}, r)
        Assert.Equal(New Object() {"x", "y"}, r)
        Dim txt As Object = Nothing
        ' Element 0 is skipped when joining.
        ArrCmpJun(New Object() {"ignorado", "a", 2, "c"}, txt, ";")
        Assert.Equal("a;2;c", txt)
        Dim cop As Object = New Object() {}
        Assert.Equal(1, ArrCop(New Object() {1, 2}, cop))
        Assert.Equal(New Object() {1, 2}, cop)
        Dim par As Object = New Object() {}
        ' Nested arrays are flattened. Their element 0 is dropped, like the outer one, so the
        ' result holds "a","b","c","d" from index 1 and the count is 4.
        Assert.Equal(4, ParArrayCnvArr(New Object() {"a", New Object() {"x", "b", "c"}, "d"}, par))
        Assert.Equal(New Object() {Nothing, "a", "b", "c", "d"}, par)
    End Sub

    <Fact>
    Sub J20_MsgSbtSep()
        ' "|" becomes a line break and "»" a tab, and a trailing "|" is dropped.
        Assert.Equal("a" & vbCrLf & "b" & vbTab & "c", MsgSbtSep("a|b»c|"))
        Dim s As Object = ""
        MsgSbtSL("a|b", s) : Assert.Equal("a" & vbCrLf & "b", s)
        MsgSbtTab("a»b", s) : Assert.Equal("a" & vbTab & "b", s)
    End Sub

    ''' <summary>Opens MsgUtz's box and answers it with the named button, from a timer on the same thread.</summary>
    Private Shared Function Responder(ByVal botao As String, ByVal abrir As Action, ByRef botoes As String) As Boolean
        ' A Windows Forms timer ticks on this thread only while the modal box is pumping messages
        ' inside abrir. Each tick records every button caption (without the "&" mnemonic) and
        ' clicks the one named. The timer is stopped before the click so that it cannot click
        ' twice.
        Dim vistos As String = "", feito As Boolean
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     For Each c As Control In Todos(f)
                                         If TypeOf c Is Button Then vistos &= c.Text.Replace("&", "") & " "
                                     Next
                                     For Each c As Control In Todos(f)
                                         If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = botao Then tmr.Stop() : feito = True : CType(c, Button).PerformClick() : Exit Sub
                                     Next
                                 Next
                             End Sub
        tmr.Start()
        abrir()
        tmr.Dispose()
        botoes = vistos.Trim()
        Return feito
    End Function

    ''' <summary>
    ''' The search is recursive and depth-first, so buttons nested inside panels are found too.
    ''' </summary>
    Private Shared Iterator Function Todos(ByVal c As Control) As IEnumerable(Of Control)
        For Each f As Control In c.Controls
            Yield f
            For Each n As Control In Todos(f)
                Yield n
            Next
        Next
    End Function

    <Fact>
    Sub J20_MsgUtz_botoes_e_respostas()
        Dim res As Object = 9, bts As String = ""
        ' "? SNC" shows Yes/No/Cancel and "X SC" shows OK/Cancel. No gives 0 and Cancel gives -1.
        Assert.True(Responder("No", Sub() MsgUtz("? SNC", "Título", "Pergunta", res), bts))
        Assert.Equal("Yes No Cancel", bts)
        Assert.Equal(0, res)
        Assert.True(Responder("Cancel", Sub() MsgUtz("X SC", "Título", "Erro", res), bts))
        Assert.Equal("OK Cancel", bts)
        Assert.Equal(-1, res)
        Assert.True(Responder("OK", Sub() MsgUtzInf("", "Info"), bts))
        Assert.Equal("OK", bts)
        Dim ok As Object = 0
        Assert.True(Responder("Yes", Sub() MsgUtzCnf("", "Apagar", ok), bts))
        Assert.Equal("Yes No", bts)
        Assert.Equal(1, ok)
    End Sub

    <Fact>
    Sub J21_GUID_formas()
        ' GuidGer adds braces and hyphens by default, "T" gives braces without hyphens, and other
        ' modes give the 32 bare digits. GuidOli gives hyphens without braces.
        Assert.Matches("^\{[0-9A-F]{8}(-[0-9A-F]{4}){3}-[0-9A-F]{12}\}$", GuidGer())
        Assert.Matches("^[0-9A-F]{8}(-[0-9A-F]{4}){3}-[0-9A-F]{12}$", GuidOli())
        Assert.Matches("^\{[0-9A-F]{32}\}$", GuidGer("T"))
        Assert.Matches("^[0-9A-F]{32}$", GuidGer("x"))
        Assert.NotEqual(GuidOli(), GuidOli())
        Const g As String = "0123456789ABCDEF0123456789ABCDEF"
        ' "TS" formats 32 bare digits as a braced, hyphenated GUID, an empty mode strips it back,
        ' and malformed input yields "".
        Assert.Equal("{01234567-89AB-CDEF-0123-456789ABCDEF}", GuidAsp("TS", g))
        Assert.Equal(g, GuidAsp("", "{01234567-89AB-CDEF-0123-456789ABCDEF}"))
        Assert.Equal("", GuidAsp("S", "{0123-4567}"))
    End Sub

    ''' <summary>A caller's record object, as RdaDp and RdaCon reach it late-bound.</summary>
    Public Class Registo
        ''' <summary>
        ''' The members are Public so that the late-bound calls from RdaDp and RdaCon can find them.
        ''' </summary>
        Public Function RdaDp(ByVal op As String) As Integer
            Return If(op = "I", 1, 2)
        End Function
        Public Function RdaCon(ByRef cmp As Object, ByRef ncp As Object) As Object
            cmp = "campo " & cmp : ncp = 3
            Return 1
        End Function
    End Class

    <Fact>
    Sub J22_indices_e_registos()
        ' Text such as "true" or "True" counts as True; all-false flags give "D".
        Assert.Equal("P", GdbIdxTip(True, False, False))
        Assert.Equal("P", GdbIdxTip("false", "true", "TRUE"))
        Assert.Equal("U", GdbIdxTip(False, "True", False))
        Assert.Equal("D", GdbIdxTip(False, False, False))
        Assert.Equal("-+", GdbIdxOrdTip("2") & GdbIdxOrdTip(1))
        Dim idc As String = "", tpo As String = ""
        ' The name is trimmed and a trailing sign is split off as the order; without one the order
        ' is "+".
        GdbSepCmpNomOrd(" NOME -", idc, tpo) : Assert.Equal("NOME|-", idc & "|" & tpo)
        GdbSepCmpNomOrd("NOME", idc, tpo) : Assert.Equal("NOME|+", idc & "|" & tpo)
        Assert.Equal("1|0|1|0|3", GdbNrg("U", 1) & "|" & GdbNrg("1", 2) & "|" & GdbNrg(">0", 3) & "|" & GdbNrg("EXI", 0) & "|" & GdbNrg("", "3"))
        Dim ob As New Registo, exi As Object = 0
        ' The operation letter is matched without regard to case ("i"), and an unknown one gives
        ' -1.
        RdaDp("i", ob, exi) : Assert.Equal(1, exi)
        RdaDp("S", ob, exi) : Assert.Equal(2, exi)
        RdaDp("?", ob, exi) : Assert.Equal(-1, exi)
        Dim cmp As Object = "x", ncp As Object = 0
        ' The ByRef arguments pass through the late-bound call, so the object's changes to both
        ' come back here.
        RdaCon(ob, cmp, ncp)
        Assert.Equal("campo x|3", cmp & "|" & ncp)
    End Sub

    <Fact>
    Sub J23_ciclo_de_vida_dos_objetos()
        Dim rob As Object = Nothing, ok As Object = 0
        ' The object goes through register, start, end, copy and destroy in turn. The copy is the
        ' same reference, and destroy leaves the variable Nothing.
        RobObReg(rob, New GlbFic_Sup, ok) : Assert.Equal(1, ok)
        RobObIni(rob, ok) : Assert.Equal(1, ok)
        RobObTer(rob, ok) : Assert.Equal(1, ok)
        Dim cop As Object = Nothing
        RobObCop(rob, cop, ok) : Assert.Same(rob, cop)
        RobObDes(rob, ok) : Assert.Equal(1, ok) : Assert.Null(rob)
        Dim x As Object = New XmlFx
        RobObIni(x, ok) : Assert.Equal(1, ok)
        RobObTer(x, ok) : Assert.Equal(1, ok)
        RobObLib(x, ok) : Assert.Null(x)
        Dim semFx As Object = New Registo
        ' An object without the lifecycle members gets ok 0 instead of an exception.
        RobObIni(semFx, ok) : Assert.Equal(0, ok)
        RobObTer(semFx, ok) : Assert.Equal(0, ok)
        Assert.StartsWith("abc - ", New GlbFic_Sup().DbgFx("abc"))
    End Sub

    <Fact>
    Sub J24_esperas_cursor_e_maquina()
        ' A wait of 80 ms must take at least about that long. EspSeg(0.4) and a negative EspMs
        ' together must finish within 300 ms.
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        EspMs(80, 1)
        Assert.InRange(sw.ElapsedMilliseconds, 75L, 5000L)
        sw.Restart() : EspSeg(0.4) : EspMs(-5)
        Assert.InRange(sw.ElapsedMilliseconds, 0L, 300L)
        ' CurAsp maps "e" to the wait cursor and 3 to the I-beam, and any unknown code to the
        ' default cursor.
        CurAsp("e") : Assert.Equal(Cursors.WaitCursor, Cursor.Current)
        CurAsp(3) : Assert.Equal(Cursors.IBeam, Cursor.Current)
        CurAsp(99) : Assert.Equal(Cursors.Default, Cursor.Current)
        ' Both names are returned upper-cased.
        Assert.Equal(Environment.MachineName.ToUpper(), WinMaqNom())
        Assert.Equal(Environment.UserName.ToUpper(), WinUtzNom())
    End Sub

End Class
