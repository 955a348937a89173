' Shared, loosely typed helpers for splitting and joining text, bracketed "[ID=value]" groups
' inside a text, yes/no flags, number rounding and padding, 1-based arrays, message boxes, waits,
' cursors and GUID strings. Most routines take untyped ByRef arguments and return results through
' VarSai, which converts the value to the type the caller's destination already holds: a String
' destination gets text, any other gets a number. TxtCnv and NumCnv yield "" or 0 rather than
' raising on unusable input. Mode codes are normalised by TxtAjc, so case and surrounding spaces
' are ignored. Split results usually start at index 1, so the upper bound equals the count.
Imports System
Imports System.Threading
Imports System.Math

Module GlbCom

#Region "Tratamento de Strings"

    ''' <summary>
    ''' Normalises a mode or code by trimming and upper-casing it, so every Select Case on its
    ''' result ignores case and surrounding spaces. If the conversion raises, On Error Resume Next
    ''' leaves txa as "" and that empty string is returned.
    ''' </summary>
    Public Function TxtAjc(ByRef vop) As Object
        On Error Resume Next
        Dim txa As String = ""
        txa = UCase(Trim(vop))
        TxtAjc = txa
    End Function

    ''' <summary>
    ''' Parses vtx with NumCv, so text goes through Val: "12abc" gives 12 and non-numeric text gives
    ''' 0. The number is returned and also written to sai through VarSai, so a String sai receives
    ''' it as text.
    ''' </summary>
    Public Function TxtFrmNum(ByVal vtx, Optional ByRef sai = 0) As Object
        Dim num As Double = NumCv(vtx)
        VarSai(num, sai)
        TxtFrmNum = num
    End Function

    ''' <summary>
    ''' Splits vtx on sep into txa from index 1 upward; element 0 is left empty and ncp gets the
    ''' count. Example: "a;b;c" with ";" gives txa(1)="a", txa(2)="b", txa(3)="c" and ncp=3. A
    ''' trailing separator adds no empty element, because TxtSep leaves an empty remainder and the
    ''' loop stops. Only mode "SEP" fills the array; any other mode returns a single empty element
    ''' and a count of 0.
    ''' </summary>
    Public Sub TxtArrSep(ByVal mo, ByVal sep, ByVal vtx, ByRef txa, Optional ByRef ncp = 0)
        Dim ls, ns, n As Integer
        Dim md, se, sy, txr As String
        Dim vs As String = ""
        Dim tv As Integer = VarType(txa)
        ns = UBound(txa)
        n = 0
        ' The caller's array is discarded here, whatever it held, before any piece is stored.
        ReDim txa(n)
        se = TxtCv(sep)
        md = TxtAjc(mo)
        Select Case md
            Case "LTX"
            Case "SEP"
                sy = se
                txr = TxtCv(vtx)
                ' Each pass lets TxtSep cut off the text before the first separator and drop the
                ' separator itself, so txr shrinks until it is empty.
                While txr <> ""
                    Call TxtSep(txr, sy, vs, ls)
                    n = n + 1
                    ReDim Preserve txa(n)
                    txa(n) = vs
                End While
        End Select
        VarSai(n, ncp)
    End Sub

    ''' <summary>
    ''' Joins txa(1) to txa(UBound) with sep into vtx; element 0 is ignored, matching the layout
    ''' TxtArrSep produces. TxtSepJun skips empty elements, so "a","","b" with "," gives "a,b",
    ''' while ncp still receives the upper bound, 3. In any mode other than "SEP", vtx receives an
    ''' empty result ("" or 0, by its type).
    ''' </summary>
    Public Sub TxtArrJun(ByVal mo, ByVal sep, ByVal txa, ByRef vtx, Optional ByRef ncp = 0)
        Dim i, ns As Integer
        Dim md As String
        Dim vs As String = ""
        ns = UBound(txa)
        md = TxtAjc(mo)
        Select Case md
            Case "LTX"
            Case "SEP"
                For i = 1 To ns
                    Call TxtSepJun(vs, sep, txa(i))
                Next
        End Select
        Call VarSai(vs, vtx)
        Call VarSai(ns, ncp)
    End Sub


    ''' <summary>
    ''' Overwrites one character at each match of txe with the first character of txs, so the length
    ''' of the text never changes. Example: "a.b.c" with "." and "," gives "a,b,c". The search
    ''' resumes one position after each match, and the result is returned and also left in vls.
    ''' </summary>
    Public Function TxtCarSbt(ByRef vtx, ByRef txe, ByRef txs, Optional ByRef vls = "") As Object
        Dim pos As Integer

        vls = vtx
        pos = InStr(vls, txe)
        While pos > 0
            Mid(vls, pos, 1) = txs
            pos = InStr(pos + 1, vls, txe)
        End While
        TxtCarSbt = vls
    End Function


    ''' <summary>
    ''' Removes the characters of the set txe from vtx. Mode 0 or "*" removes them everywhere, 1 or
    ''' "&lt;" only from the start, 2 or "&gt;" only from the end, and 3 or "&lt;&gt;" from both
    ''' ends, trailing first. Example with "--ab-c--" and "-": "*" gives "abc", "&lt;" gives
    ''' "ab-c--", "&gt;" gives "--ab-c" and "&lt;&gt;" gives "ab-c". An unknown mode returns vtx
    ''' unchanged, as text.
    ''' </summary>
    Public Function TxtCarEli(ByVal mo, ByVal vtx, ByVal txe, _
                              Optional ByRef sai = "") As Object
        Dim tx1, md As String
        Dim vs As String = ""
        md = TxtAjc(mo)
        Select Case md
            Case "0", "*"
                vs = TxtCarEliExe("*", vtx, txe)
            Case "1", "<"
                vs = TxtCarEliExe("<", vtx, txe)
            Case "2", ">"
                vs = TxtCarEliExe(">", vtx, txe)
            Case "3", "<>"
                tx1 = TxtCarEliExe(">", vtx, txe)
                vs = TxtCarEliExe("<", tx1, txe)
            Case Else
                vs = TxtCv(vtx)
        End Select
        Call VarSai(vs, sai)
        TxtCarEli = vs
    End Function

    ''' <summary>
    ''' Performs one trimming pass of TxtCarEli. txe is a set of characters, not a substring: a
    ''' character is kept or cut when InStr finds it anywhere in txe. When every character of vtx is
    ''' in the set, both "&lt;" and "&gt;" return "".
    ''' </summary>
    Public Function TxtCarEliExe(ByVal mo, ByVal vtx, ByVal txe, _
                                 Optional ByRef sai = "") As Object
        Dim md, ch As String
        Dim ntx, cvt, ipa As Integer
        Dim vs As String = ""
        vtx = TxtCv(vtx) : txe = TxtCv(txe)
        ntx = Len(vtx)
        cvt = 0
        vs = ""
        md = TxtAjc(mo)
        Select Case md
            Case "*"
                For cvt = 1 To ntx
                    ch = Mid(vtx, cvt, 1)
                    If InStr(txe, ch) = 0 Then vs = vs + ch
                Next
            Case "<"
                ' ipa starts past the end, so when no character outside the set is found, Mid
                ' returns "".
                ipa = ntx + 1
                For cvt = 1 To ntx
                    ch = Mid(vtx, cvt, 1)
                    ' The first character that is not in the set marks where the kept text begins.
                    If InStr(txe, ch) = 0 Then ipa = cvt : Exit For
                Next
                vs = Mid(vtx, ipa)
            Case ">"
                vs = ""
                For cvt = ntx To 1 Step -1
                    ch = Mid(vtx, cvt, 1)
                    ' Scanning backwards, the last character not in the set marks where the kept
                    ' text ends.
                    If InStr(txe, ch) = 0 Then ipa = cvt : vs = Left(vtx, ipa) : Exit For
                Next
            Case Else
                vs = vtx
        End Select

        Call VarSai(vs, sai)
        TxtCarEliExe = vs
    End Function

    Public Function TxtCv(ByRef vop) As Object
        Dim vs As Object = ""
        TxtCnv(vop, vs)
        TxtCv = vs
    End Function

    ''' <summary>
    ''' Converts any value to text without raising. Strings pass through untouched and are not
    ''' trimmed. Other values go through Str, which writes "." as the decimal separator whatever the
    ''' culture and puts a leading space before non-negative numbers; Trim removes that space.
    ''' NumArrNdec relies on that fixed "." when it splits a number into digits.
    ''' </summary>
    Public Sub TxtCnv(ByRef org, ByRef vtx)

        On Error GoTo FimErr

        If VarType(org) = vbString Then
            vtx = org
            Exit Sub
        End If
        ' Str runs before the DBNull test; if Str raises for a value, FimErr still yields "", so
        ' both paths end with empty text for a database null.
        vtx = Trim(Str(org))

        If IsDBNull(org) Then
            vtx = ""
        End If

        Exit Sub

FimErr:

        vtx = ""
    End Sub

    ''' <summary>
    ''' sep is split at its first comma: the start delimiter cannot contain a comma, while the end
    ''' delimiter may. Example: txb="x(ab)y" with sep="(,)" gives txa="x", txs="ab", txr="y" and
    ''' nds=2. If either delimiter is missing, the whole text goes to txa and the other outputs are
    ''' emptied.
    ''' </summary>
    Public Sub TxtSbtPrp(ByRef txb, ByRef sep, ByRef txa, ByRef txs, _
                          ByRef txr, Optional ByRef nds = 0)
        Dim sey, tx1 As String
        Dim ls, nd, ipa, ipb, ipc, ncd As Integer
        Dim ok As Integer
        '       Separa um texto em tres partes, entre dois delimitadores.
        '
        '       Parametros:
        '       txb     - Texto original
        '       sep     - Delimitadores, no formato "inicio,fim"
        '       txa     - Texto Anterior ao delimitador inicial
        '       txs     - Texto entre os delimitadores
        '       txr     - Texto Restante, depois do delimitador final
        '       nds     - Numero de caracteres de txs
        sey = sep
        tx1 = ""
        ' TxtSep removes the start delimiter from sey, leaving only the end delimiter in it.
        Call TxtSep(sey, ",", tx1)
        ls = Len(tx1) : nd = Len(sey)
        'Pesquisa a posicao dos separadores
        ipa = InStr(txb, tx1)
        If ipa > 0 Then
            ' The end delimiter is searched only after the start delimiter, so an identical pair
            ' such as "|,|" finds two different occurrences.
            ipb = InStr(ipa + ls, txb, sey)
        Else
            ok = 0
        End If
        If ipa = 0 Or ipb = 0 Then
            txa = txb : txs = "" : txr = "" : nds = 0
        Else
            ipc = ipa + ls : ncd = ipb - ipa - ls : nds = ncd
            txa = Left(txb, ipa - 1) : txs = Mid(txb, ipc, ncd) : txr = Mid(txb, ipb + nd)
        End If

    End Sub

    ''' <summary>
    ''' Replaces every occurrence of txs in vtx with txn by splitting the text with TxtArrSep and
    ''' rejoining the pieces. Leading and doubled separators are kept, since they produce empty
    ''' pieces, but a trailing one is dropped: "a|b|" with "|" becomes "a" &amp; txn &amp; "b".
    ''' Empty input returns vtx unchanged. MsgSbtSL and MsgSbtTab use this for message formatting.
    ''' </summary>
    Public Function TxtSbtExe(ByVal vtx, ByVal txs, ByVal txn)
        Dim vs As String = ""
        Dim vsa() As Object
        Dim nda, ind As Integer
        vs = vtx
        ReDim vsa(0)
        Call TxtArrSep("SEP", txs, vtx, vsa, nda)
        If nda > 0 Then
            vs = vsa(1)
            For ind = 2 To nda
                vs = vs + txn + vsa(ind)
            Next
        End If
        TxtSbtExe = vs
    End Function

    ''' <summary>
    ''' Replaces txk with txs in vtx, only the first occurrence unless mode is "R", in which case
    ''' the search restarts from the beginning after each replacement until no occurrence remains.
    ''' </summary>
    Public Sub TxtSbtKey(ByVal mo As Object, ByRef vtx As String, ByRef txk As String, _
                         ByRef txs As String)
        Dim nk, ipa As Integer
        Dim md As String
        Dim tx1, tx2 As String
        ' If the replacement contains the key, mode "R" would recreate the key on every pass and
        ' never finish, so nothing is replaced at all.
        If InStr(txs, txk) Then Exit Sub
        md = TxtAjc(mo)
        nk = Len(txk)
        Do
            ipa = InStr(vtx, txk)
            If ipa = 0 Then Exit Sub
            If ipa = 1 Then tx2 = "" Else tx2 = Left(vtx, ipa - 1)
            tx1 = Mid(vtx, ipa + nk)
            vtx = tx2 + txs + tx1
        Loop Until Not (md = "R")
    End Sub

    ''' <summary>
    ''' Expands embedded "chr$(...)" or "bin$(...)" code lists into the characters they name. Each
    ''' "chr$(" is first rewritten as "bin$(", then the loop copies the text before each "bin$(" and
    ''' hands the list up to the next ")" to TxtBin. Example: "A bin$(66,67) D" gives "A BC D". The
    ''' expanded text is returned and also written back into vtx.
    ''' </summary>
    Public Function TxtSbtCodAsc(ByRef vtx, Optional ByRef sai = "") As Object
        Dim cvt As Integer
        Dim vds, vef, ch As String
        Dim tca, vs As String
        vs = "" : vds = ""
        vef = ""
        tca = TxtCv(vtx)
        Call TxtSbtKey("R", tca, "chr$(", "bin$(")
        Do While tca <> ""
            Call TxtSepKey(tca, "bin$(", vds)
            If tca <> "" Then
                Call TxtSep(tca, ")", vs, cvt)
                ch = TxtBin(vs)
                vef = vef + vds + ch
            Else
                vef = vef + vds
            End If
        Loop
        Call VarSai(vef, vtx)
        TxtSbtCodAsc = vef
    End Function

    ''' <summary>
    ''' Consumes vtx from the front. The text before the first sep goes to vs, vtx keeps the
    ''' remainder after the separator, and ok is 1. Without a match, the whole text goes to vs, vtx
    ''' becomes "" and ok is 0, which ends every While vtx &lt;&gt; "" loop built on this routine.
    ''' Example: "a,b,c" with "," gives vs="a" and leaves vtx="b,c". A numeric vs receives the piece
    ''' parsed by Val, which TxtBin relies on.
    ''' </summary>
    Public Sub TxtSep(ByRef vtx, ByRef sep, ByRef vs, Optional ByRef ok = 0)
        Dim ls, ipa As Integer
        Dim vsa As String
        ls = Len(sep)
        ipa = InStr(vtx, sep)
        If ipa Then
            vsa = Left(vtx, ipa - 1)
            vtx = Mid(vtx, ipa + ls)
            ok = 1
        Else
            vsa = vtx : vtx = "" : ok = 0
        End If
        Call VarSai(vsa, vs)
    End Sub

    ''' <summary>
    ''' Works like TxtSep but parses the cut piece with Val. Example: "3.5;x" with ";" returns 3.5
    ''' and leaves vtx="x". Val accepts only "." as the decimal point, so "3,5" gives 3.
    ''' </summary>
    Public Function TxtSepNum(ByRef vtx, ByRef sep, Optional ByRef num = 0)
        Dim vsa As String = ""
        Dim vnm As Double
        TxtSep(vtx, sep, vsa)
        NumCnv(vsa, vnm)
        VarSai(vnm, num)
        TxtSepNum = vnm
    End Function

    ''' <summary>
    ''' Cuts a fixed number of characters. A positive nds takes the first nds characters and a
    ''' negative one takes the last |nds|; the rest stays in vtx. Example: "ABCDEF" with 2 gives
    ''' "AB" and leaves "CDEF", and with -2 gives "EF" and leaves "ABCD". If |nds| is larger than
    ''' the text, everything goes to vs and vtx becomes "" (ind is clamped at 0); nds=0 moves
    ''' nothing.
    ''' </summary>
    Public Function TxtSepDig(ByRef vtx, ByVal nds, Optional ByRef vs = 0) As Object
        Dim txa, vsa As String
        Dim lsa, nda, ind As Integer

        txa = TxtCv(vtx)
        vsa = ""
        lsa = NumCv(nds)
        nda = Math.Abs(lsa)
        If lsa < 0 Then 'Separacao no final. Os ultimos nda em vs e o restante em vtx
            vsa = Right(txa, nda)
            ind = Len(txa) - nda
            If ind < 0 Then ind = 0
            txa = Left(txa, ind)
        Else 'Separacao no inicio. Os primeiros nda em vs e o restante em vtx
            vsa = Left(txa, nda)
            txa = Mid(txa, nda + 1)
        End If
        Call VarSai(txa, vtx)
        Call VarSai(vsa, vs)
        TxtSepDig = vsa
    End Function

    ''' <summary>
    ''' Decodes an option string such as "S,&lt;,2/1" with TxtSepOpc into search direction, part
    ''' order and output order, then splits through TxtSep2vG. Returns 1 if the separator was found,
    ''' otherwise 0.
    ''' </summary>
    Public Function TxtSepExe(ByVal mo, ByVal vtx, ByVal sep, ByRef vs1, ByRef vs2)
        Dim txa, txc, txp, adi As String
        Dim inx As Integer
        txa = "" : txc = "" : txp = "" : adi = ""
        Call TxtSepOpc(mo, txa, txc, txp, adi)
        inx = TxtSep2vG(txa, txc, txp, vtx, sep, vs1, vs2)
        TxtSepExe = inx
    End Function

    ''' <summary>
    ''' Returns 1 when the separator was found, otherwise 0. With "&lt;", TxtSepPos picks the last
    ''' character of vtx that occurs anywhere in sep, while "&gt;" looks for the whole sep. Example:
    ''' "a/b/c", sep "/", "&lt;", "P" gives tx1="a/b" and tx2="c"; with msa "2/1" the two are
    ''' delivered swapped. msa is compared exactly, without TxtAjc.
    ''' </summary>
    Public Function TxtSep2vG(ByVal mps, ByVal mse, ByVal msa, ByVal vtx, ByVal sep, _
                              ByRef vs1, ByRef vs2)
        '       Separa um texto em duas partes, num separador.
        '
        '       Parametros:
        '       mps  - Modulo de separacao
        '               >    Procura a partir do Inicio
        '               <    Procura a partir do Final
        '
        '       mse  - Sentido da extracao das partes
        '               P    vs1 e a Parte Anterior ao Separador e
        '                    vs2 a Parte Posterior
        '               S    vs1 e a Parte Posterior ao Separador  e
        '                    vs2 a Parte Anterior
        '               Outro vs1 e a Parte Anterior ao Separador e
        '                    vs2 a Parte Posterior; sem separador
        '                    vs1 fica vazio e vs2 recebe o texto
        '       msa  - Modulo de saida
        '                1/2  ordem normal das partes
        '                2/1  ordem invertida das partes
        '
        '       vtx  - String a ser fragmentada
        '       sep  - Separador
        '       vs1  - Parte 1
        '       vs2  - Parte 2
        Dim lns, ipa, pts As Integer
        Dim tx1, tx2 As String
        'Separacao num unico separador
        tx1 = "" : tx2 = ""
        lns = Len(sep)
        ipa = 0
        ' TxtSepPos writes the match position into ipa; 0 means no separator.
        TxtSepPos(mps, vtx, sep, ipa)
        If ipa = 0 Then pts = 0 Else pts = 1

        Select Case TxtAjc(mse)
            Case "P"   'Separa em Partes Anterior e Posterior do Separador
                If ipa = 0 Then tx1 = vtx : tx2 = "" Else _
                tx1 = Left(vtx, ipa - 1) : tx2 = Mid(vtx, ipa + lns)
            Case "S"    'Separa em Partes Posterior e Anterior do Separador
                If ipa = 0 Then tx1 = vtx : tx2 = "" Else _
                tx1 = Mid(vtx, ipa + lns) : tx2 = Left(vtx, ipa - 1)
            Case Else      'Separa em Partes Esquerda e Direita do Separador
                If ipa = 0 Then tx1 = "" : tx2 = vtx Else _
                tx1 = Left(vtx, ipa - 1) : tx2 = Mid(vtx, ipa + lns)
        End Select

        '   Modulos de saida
        If msa = "2/1" Then 'Inverte a ordem das partes
            Call VarSai(tx2, vs1)
            Call VarSai(tx1, vs2)
        Else
            Call VarSai(tx1, vs1)
            Call VarSai(tx2, vs2)
        End If
        TxtSep2vG = pts
    End Function

    ''' <summary>
    ''' Calls TxtSep2vG with sense "N", which falls into its Case Else. Example: "k=v" with "="
    ''' gives vs1="k" and vs2="v". Returns 1 when the separator is found.
    ''' </summary>
    Public Function TxtSep2vN(ByVal mo, ByVal vtx, ByVal sep, ByRef vs1, ByRef vs2)
        '   Separa o conteudo da variavel vtx, com o separador sep.
        '
        '       Parametros:
        '       mo   - ">" procura a partir do inicio, "<" a partir do final
        '       vtx  - Variavel a ser fragmentada
        '       sep  - Separador
        '       vs1  - Parte Anterior ao Separador (vazia se nao houver separador)
        '       vs2  - Parte Posterior ao Separador
        Dim mps As String = "1/2"
        Dim pts As Integer
        pts = TxtSep2vG(mo, "N", mps, vtx, sep, vs1, vs2)
        TxtSep2vN = pts
    End Function

    ''' <summary>
    ''' Unlike TxtSep2vN, a missing separator puts the whole text in pre and leaves vls empty.
    ''' Example: "&gt;" on "a.b.c" with "." gives pre="a" and vls="b.c". Returns 1 when the
    ''' separator is found.
    ''' </summary>
    Public Function TxtSep2vP(ByVal mo, ByVal vtx, ByVal sep, ByRef pre, ByRef vls)
        '       Separa um texto em duas partes, a partir do inicio ou do final,
        '       ate a primeira ocorrencia do separador
        '       As Partes  Anterior  e  Posterior  ao  Separador  sao colocadas,
        '       respectivamente,  nas   variaveis   pre e vls
        '
        '       Parametros:
        '       mo   - ">" procura a partir do inicio, "<" a partir do final
        '       vtx  - Variavel a ser fragmentada
        '       sep  - Separador
        '       pre  - Prefixo
        '       vls  - Sufixo
        Dim mps As String = "1/2"
        Dim pts As Integer
        pts = TxtSep2vG(mo, "P", mps, vtx, sep, pre, vls)
        TxtSep2vP = pts
    End Function

    ''' <summary>
    ''' Example: "&lt;" on "a.b.c" with "." gives suf="c" and vls="a.b". Without a separator, suf
    ''' receives the whole text and vls is emptied.
    ''' </summary>
    Public Function TxtSep2vS(ByVal mo, ByVal vtx, ByVal sep, ByRef suf, ByRef vls)
        'suf recebe a parte posterior e vls a parte anterior ao separador
        Dim mps As String = "1/2"
        Dim pts As Integer
        pts = TxtSep2vG(mo, "S", mps, vtx, sep, suf, vls)
        TxtSep2vS = pts
    End Function

    Public Sub TxtSepJun(ByRef vtx, ByRef sep, ByRef jun)
        '       Concatena vtx, sep, jun
        '       Se jun='' nao altera vtx
        '       Se vtx='' nao concatena sep
        '
        '       Parametros:
        '       vtx  - Variavel a ser atualizada (Output)
        '       sep  - Separador
        '       jun  - Texto a ser concatenado
        Dim txj, vs, tx As String
        vs = "" : tx = "" : txj = ""
        ' All three arguments go through TxtCnv, so numbers may be appended; the result is written
        ' back to vtx through VarSai.
        TxtCnv(vtx, vs) : TxtCnv(sep, tx) : TxtCnv(jun, txj)
        If txj <> "" Then
            If vs <> "" Then vs = vs + tx
            vs = vs + txj
        End If
        Call VarSai(vs, vtx)
    End Sub

    ''' <summary>
    ''' Modes "R" and "&lt;" search from the end, checking each character of vtx against the
    ''' characters of sep; any other mode returns the InStr position of the whole sep from the
    ''' start. Example: "1.2.3" with "." gives 4 with "&lt;" and 2 with "&gt;". The backward scan
    ''' runs only when sep occurs somewhere in vtx; otherwise the result is 0.
    ''' </summary>
    Public Function TxtSepPos(ByRef mo, ByRef vtx, ByRef sep, Optional ByRef pse = 0) As Object
        Dim md, tx1 As String
        Dim ntx, pos, cvt, ipa As Integer
        Dim ok As String = ""
        ntx = Len(vtx) : ipa = InStr(vtx, sep)
        pos = 0
        md = TxtAjc(mo)
        Select Case md
            Case "R", "<" 'procura a partir do final
                If ipa = 0 Then
                    pse = 0
                Else
                    For pos = ntx To 1 Step -1
                        tx1 = Mid(vtx, pos, 1)
                        cvt = InStr(sep, tx1)
                        If cvt > 0 Then pse = pos : GoTo Fim
                    Next
                    pse = 0
                End If
            Case Else 'procura a partir do inicio
                pse = ipa
        End Select
Fim:    TxtSepPos = pse
    End Function

    ''' <summary>
    ''' Works like TxtSep but without an ok flag, and an empty sep counts as not found. InStr
    ''' reports an empty search string at position 1, which would otherwise return "" and never
    ''' consume vtx.
    ''' </summary>
    Public Sub TxtSepKey(ByRef vtx, ByRef sep, ByRef txs)
        Dim nse, ipa As Integer
        ipa = InStr(vtx, sep) : If sep = "" Then ipa = 0
        If ipa = 0 Then txs = vtx : vtx = "" : Exit Sub
        nse = Len(sep)
        txs = Left(vtx, ipa - 1) : vtx = Mid(vtx, ipa + nse)
    End Sub

    ''' <summary>
    ''' The first word of mo, uppercased, is compared exactly against the mode list; option letters
    ''' M and T may appear anywhere in the rest. arg1 is read first and then overwritten. Example:
    ''' mode "PE M" on "k=v" with "=" gives arg1="K" and arg2="V". Returns 1 when the separator was
    ''' found.
    ''' </summary>
    Public Function TxtSepGen(ByVal mo, ByVal sep, ByRef arg1, ByRef arg2)
        ' Separa um texto em duas partes, segundo a opcao.
        '
        ' Parametros:
        ' mo    - Modo, seguido opcionalmente de opcoes adicionais:
        '         M (maiusculas) e T (retira espacos)
        ' sep   - Separador
        ' arg1  - Texto a separar; recebe o primeiro resultado
        ' arg2  - Recebe o segundo resultado
        '
        ' Modos:
        ' PE / PE<      - arg1 recebe a parte anterior e arg2 a posterior
        '                 ao separador (procura a partir do inicio / final)
        ' PS / PS<      - arg1 recebe a parte posterior e arg2 a anterior
        ' SE, RS / SE<, RS<, SS<, RE<
        '               - como PE, mas sem separador arg1 fica vazio
        '                 e arg2 recebe o texto
        ' Outros        - como SE, com as partes trocadas

        Dim vs As String = TxtCv(arg1)
        Dim tx1, tx2 As String
        Dim ok As Integer
        Dim a1, a2 As String
        Dim s1, s2 As String : s1 = "" : s2 = ""
        tx1 = "" : tx2 = ""
        ' TxtSepUso splits mo at the first space: tx1 receives the uppercased mode word and tx2
        ' the remaining options.
        Call TxtSepUso(mo, tx1, tx2)
        Select Case tx1
            Case "PS"
                ok = TxtSep2vP(">", vs, sep, s1, s2)
                a2 = s2 : a1 = s1
            Case "PS<"
                ok = TxtSep2vP("<", vs, sep, s1, s2)
                a2 = s2 : a1 = s1
            Case "PE"
                ok = TxtSep2vP(">", vs, sep, s1, s2)
                a2 = s1 : a1 = s2
            Case "PE<"
                ok = TxtSep2vP("<", vs, sep, s1, s2)
                a2 = s1 : a1 = s2
            Case "SE", "RS"
                ok = TxtSep2vN(">", vs, sep, s1, s2)
                a2 = s1 : a1 = s2
            Case "SE<", "RS<"
                ok = TxtSep2vN("<", vs, sep, s1, s2)
                a2 = s1 : a1 = s2
            Case "SS<", "RE<"
                ok = TxtSep2vN("<", vs, sep, s1, s2)
                a2 = s1 : a1 = s2
            Case Else
                ok = TxtSep2vN(">", vs, sep, s1, s2)
                a2 = s2 : a1 = s1
        End Select

        If InStr(tx2, "M") <> 0 Then
            a2 = UCase(a2)
            a1 = UCase(a1)
        End If

        If InStr(tx2, "T") <> 0 Then
            a2 = Trim(a2)
            a1 = Trim(a1)
        End If

        Call VarSai(a2, arg1)
        Call VarSai(a1, arg2)
        TxtSepGen = ok
    End Function

    ''' <summary>
    ''' mo has the form "sense,search,output" optionally followed by a space and further text.
    ''' Either of the last two fields may hold "&lt;" (search from the end) or "2/1" (swap the
    ''' outputs). Example: "S,&lt;,2/1" gives mps="&lt;", mse="S", msa="2/1". An unrecognised sense
    ''' resets everything to "&gt;", "N", "1/2", discarding any direction or swap already read. adi
    ''' receives the trimmed text after the first space, or "" if there is none.
    ''' </summary>
    Private Sub TxtSepOpc(ByVal mo As Object, ByRef mps As String, ByRef mse As _
    String, ByRef msa As String, ByRef adi As String)
        Dim ipa As Integer

        '   Rotina que PRE-PROCESSA as diferentes opcoes
        Dim mdz, md1, md2, md3 As String
        Dim mdp As String = ""
        mdz = TxtCv(mo)
        md1 = "" : md2 = "" : md3 = ""
        Call TxtSep(mdz, " ", mdp, ipa)
        Call TxtSep(mdp, ",", md1)
        Call TxtSep(mdp, ",", md2)
        Call TxtSep(mdp, ",", md3)
        mps = ">"       'Default
        msa = "1/2"     'Default
        '----------------------------------------- ------------ Modulo de separacao
        If md2 = "<" Or md3 = "<" Then mps = "<"
        '----------------------------------------- ------------ Modulo de saida
        If md2 = "2/1" Or md3 = "2/1" Then msa = "2/1"
        '------------------------------------------ Modulo sentido das partes
        md1 = TxtAjc(md1)
        Select Case md1
            Case "P"     'Separa em Partes Anterior e Posterior ao Separador
                mse = "P"
            Case "S"     'Separa em Partes Posterior e Anterior ao Separador
                mse = "S"
            Case "N"     'Separa na primeira string contendo digitos
                mse = "N"
            Case Else
                mps = ">" : mse = "N" : msa = "1/2"
        End Select

        adi = Trim(mdz)
    End Sub

    ''' <summary>
    ''' Without a space in mo, TxtSep2vP puts all of it in the mode and adi is "". The mode is
    ''' returned as well as written to mse.
    ''' </summary>
    Private Function TxtSepUso(ByVal mo As Object, Optional ByRef mse As String = "", _
                                        Optional ByRef adi As String = "") As Object
        Dim tx1 As String = ""
        Dim txr As String = ""
        Dim mdz As String = TxtCv(mo)
        Call TxtSep2vP(">", mdz, " ", tx1, txr)
        mse = TxtAjc(tx1)
        adi = Trim(txr)
        TxtSepUso = mse
    End Function

#End Region 'Tratamento de Strings

#Region "Tratamento de Arrays"

    ''' <summary>
    ''' Splits vtx into txc from index 1, with element 0 unused, and returns the count, also written
    ''' to ncp. The array grows one slot at a time through ArrRes, so existing elements are kept,
    ''' and is finally resized so its upper bound equals the count. Empty text leaves a single
    ''' element and returns 0. A trailing separator adds no element.
    ''' </summary>
    Public Function TxtSepArr(ByVal vtx, ByVal sep, ByRef txc, _
                                       Optional ByRef ncp = 0)
        Dim n, inx, nda, ire, ls As Integer
        Dim ch, vs As String
        Dim txv As String = TxtCv(vtx)
        vs = ""
        Dim sps As String = TxtCv(sep)
        inx = 1 : n = 0 : nda = inx
        ire = ArrRes(txc, nda)
        ch = txv
        While ch <> ""
            Call TxtSep(ch, sps, vs, ls)
            n = n + 1 'Contador de Elementos
            ' The array already has room for index nda; it is enlarged only when the next piece
            ' would fall beyond it.
            If n > nda Then
                nda = nda + inx
                ire = ArrRes(txc, nda)
            End If
            txc(n) = vs
        End While
        'Redimensiona o Array para o Num.de Elementos
        If n <> nda Then ire = ArrRes(txc, n)
        Call VarSai(n, ncp)
        TxtSepArr = n
    End Function

    ''' <summary>
    ''' Mode "SEP" joins v1 and v2 with sep unless v1 already ends with it. Example: "C:\d", "\",
    ''' "f" and "C:\d\", "\", "f" both give "C:\d\f". Only the last character of v1 is compared with
    ''' the whole sep, so the skip works only for one-character separators. Through TxtSepJun, an
    ''' empty v2 returns v1 and an empty v1 gives v2 without the separator. Other modes simply
    ''' concatenate.
    ''' </summary>
    Public Function TxtJun(ByRef mo, ByRef sep, ByRef v1, ByRef v2)
        Dim v1s, v2s, sps As String
        Dim acs, vjn, ch As String
        v1s = TxtCv(v1) : v2s = TxtCv(v2) : sps = TxtCv(sep)
        acs = TxtAjc(mo)
        Select Case acs
            Case "SEP"
                ch = Right(v1s, 1)
                If ch = sps Then
                    vjn = v1s & v2s
                Else
                    vjn = v1s
                    Call TxtSepJun(vjn, sps, v2s)
                End If
            Case Else
                vjn = v1s & v2s
        End Select
        TxtJun = vjn
    End Function

#End Region 'Tratamento de Arrays

#Region "Tratamento de Variaveis; aceita 10, ok; True, T, S; varios"

    ''' <summary>
    ''' Reduces ve to a yes/no flag. The start value is ve's number (strings through Val). For
    ''' strings, "S", "SI" and "SIM" in any case also mean yes; a Boolean maps True to 1; for other
    ''' types only a value of exactly 1 counts as yes. inv=1 flips the result. A String vs receives
    ''' "Sim" or "Não", any other vs the flag. Example: "sim" into "" gives "Sim", True into 0 gives
    ''' 1, and 5 into an Integer gives 0.
    ''' </summary>
    Public Sub TxtSimNao(ByRef ve, ByRef vs, Optional ByRef inv = 0)
        Dim tv, snc As Integer
        Dim vz As String
        Call NumCnv(ve, snc)
        tv = VarType(ve)
        Select Case tv
            Case vbString
                vz = ve
                vz = TxtAjc(vz)
                If vz = "S" Then snc = 1
                If vz = "SI" Then snc = 1
                If vz = "SIM" Then snc = 1
            Case vbBoolean
                If ve = True Then snc = 1 Else snc = 0
            Case Else
                If snc <> 1 Then snc = 0
        End Select
        If inv = 1 Then 'Inverte o valor
            If snc = 1 Then snc = 0 Else snc = 1
        End If
        If VarType(vs) = vbString Then
            If snc = 1 Then vs = "Sim" Else vs = "Não"
        Else
            vs = snc
        End If
    End Sub

    ''' <summary>
    ''' Unlike TxtSimNao, this reports a third state: 1 for yes words, 0 for the no words (with or
    ''' without the tilde, including the clipped "NÃ"), and -1 for anything else, numbers included.
    ''' </summary>
    Public Sub TxtSimNaoOk(ByRef ve, ByRef sn)
        sn = -1
        Dim vz As String = ve
        vz = TxtAjc(vz)
        If vz = "S" Then sn = 1
        If vz = "SI" Then sn = 1
        If vz = "SIM" Then sn = 1
        If vz = "N" Then sn = 0
        If vz = "NÃ" Then sn = 0
        If vz = "NÃO" Then sn = 0
        If vz = "NA" Then sn = 0
        If vz = "NAO" Then sn = 0

    End Sub

    ''' <summary>
    ''' Gets both the 0/1 flag and the "Sim"/"Não" text from TxtSimNao, then shapes the result by
    ''' mre: "SN" gives "S"/"N", "TX3" gives "Sim"/"Não", "TF" gives a Boolean, and the default "01"
    ''' gives 0/1. "VOP:no,yes" returns one of two listed values. Example: TxtSN("S","VOP:Off,On")
    ''' gives "On", and TxtSN(0,"VOP:10,20") gives the number 10.
    ''' </summary>
    Public Function TxtSN(ByRef vop, Optional ByRef mre = "01")
        Dim sni, vz, md, vf, n1, n2, tx1 As String
        Dim cvt As Integer
        Dim sal As Object
        sni = "" : tx1 = "" : n1 = "" : n2 = "" : 'Valores de Entrada
        Call TxtSimNao(vop, cvt) : Call TxtSimNao(vop, sni) : 'Converte Sim-Nao
        md = TxtAjc(mre)
        Select Case md
            Case "SN"
                sal = Left(sni, 1)
            Case "TX3"
                sal = sni
            ' A string range test on the uppercased mode, so any mre that starts with "VOP:"
            ' followed by ordinary letters or digits lands here. The values are still read from
            ' the original mre and keep their case.
            Case "VOP:" To "VOP:z" 'Elemento da string, separada por ":"
                vz = mre : Call TxtSep(vz, ":", tx1)
                Call TxtSep(vz, ",", n1) : Call TxtSep(vz, ",", n2)

                If cvt = 1 Then vf = Trim(n2) Else vf = Trim(n1)
                If IsNumeric(vf) Then
                    sal = NumCv(vf) 'Devolve numero se for numerico
                Else
                    sal = vf
                End If

            Case "TF" 'Conversao de Inteiro para TrueFalse
                If cvt = 1 Then sal = True Else sal = False
            Case Else
                sal = cvt
        End Select
        TxtSN = sal
    End Function
#End Region 'Tratamento de Variaveis

#Region "Tratamento de Grupos [?pp=?]"

    ''' <summary>
    ''' Builds the opening tag used to find a group. Example: "cor" gives "[COR=" and dig=5. The
    ''' identifier is uppercased but the searched text is not, so stored tags must already be
    ''' uppercase to be found.
    ''' </summary>
    Public Sub TxtGrpIde(ByRef ide As String, ByRef txi As String, ByRef dig As Integer)
        txi = "[" & UCase(ide) & "="
        dig = Len(txi)
    End Sub

    ''' <summary>
    ''' Reads the value of group ide from txb into vl, converted to vl's type; ok is 1 when the
    ''' group exists. A missing group gives "" (or 0).
    ''' </summary>
    Public Sub TxtGrpCon(ByRef txb As String, ByRef ide As String, ByRef vl As Object, _
                        Optional ByRef ok As Integer = 0)
        Dim txi, vs As String
        txi = "" : vs = ""
        Call TxtGrpSep(txb, ide, txi, vs, "", ok)
        Call VarSai(vs, vl)
    End Sub

    ''' <summary>
    ''' Sets a group by removing any existing copy and appending the new one at the end, so an
    ''' updated group moves to the end. Example: setting A to 3 in "[A=1][B=2]" gives "[B=2][A=3]".
    ''' </summary>
    Public Sub TxtGrpAct(ByRef txg As String, ByRef ide As String, ByRef vl As Object)
        Dim tx1 As String
        tx1 = "" : Call TxtCnv(vl, tx1) : Call TxtGrpSbt(txg, ide, tx1)
    End Sub

    ''' <summary>
    ''' Stores a value only when it is meaningful: strings are trimmed, numbers are read through
    ''' NumCnv, and an empty string or a zero number simply deletes the group. Example: 0 removes
    ''' "[ID=...]", and "  x " stores "[ID=x]".
    ''' </summary>
    Public Sub TxtGrpAR(ByRef txg As String, ByRef ide As String, ByRef vl As Object)
        Dim vz As String
        Dim nv As Double
        vz = "" : Call TxtGrpEli(txg, ide)

        If VarType(vl) = vbString Then
            vz = Trim(vl)
        Else
            Call NumCnv(vl, nv)
            If nv = 0 Then
                vz = ""
            Else
                Call TxtCnv(nv, vz)
            End If
        End If
        If vz <> "" Then Call TxtGrpAct(txg, ide, vz)
    End Sub

    ''' <summary>
    ''' Splits a single group text at its first "="; the first character is dropped from the part
    ''' before it and the last from the part after. Example: "[COR=azul]" gives ide="COR" and
    ''' txi="azul". An empty grp clears both outputs.
    ''' </summary>
    Public Sub TxtGrpCmp(ByRef grp As String, ByRef ide As String, ByRef txi As String)
        Dim ipa As Integer
        'Separa apartir do Identificador
        'O especificador do grupo deve ser iniciado por " [" e terminar com "]"
        If grp <> "" Then
            txi = grp : Call TxtSep(txi, "=", ide) : ipa = Len(txi) - 1
            txi = Left(txi, ipa) : ide = Mid(ide, 2)
        Else
            ide = "" : txi = ""
        End If
    End Sub

    Public Sub TxtGrpJun(ByRef txg As String, ByRef ide As String, ByRef txj As String)
        Dim dig As Integer
        Dim txi As String = ""
        Call TxtGrpIde(ide, txi, dig)
        ' Appends without checking for an existing group with the same identifier; TxtGrpSbt
        ' removes the old one before calling this.
        txg = txg & txi & txj & "]"
    End Sub

    ''' <summary>
    ''' Locates the first occurrence of group ide and cuts txb into the text before it (tx1), its
    ''' value (tx2) and the text after its closing "]" (tx3). Example: "x[A=1]y" with "a" gives "x",
    ''' "1", "y" and ok=1. If the tag or its closing bracket is missing, ok is 0, tx1 receives the
    ''' whole text and the others are emptied.
    ''' </summary>
    Public Sub TxtGrpSep(ByRef txb As String, ByRef ide As String, ByRef tx1 As String, ByRef tx2 _
             As String, ByRef tx3 As String, Optional ByRef ok As Integer = 0)
        Dim txi As String
        Dim ipa, dig, ipb, ncd, ipc As Integer
        txi = "" : Call TxtGrpIde(ide, txi, dig) : ipa = InStr(txb, txi)
        ' TxtPsqGrp starts at the tag's "[", so the closing "]" is found past any "[...]" pair
        ' inside the value.
        If ipa > 0 Then Call TxtPsqGrp(txb, ipa, ipb, "[]") Else ipb = 0
        If ipa = 0 Or ipb = 0 Then ok = 0 : tx1 = txb : tx2 = "" : tx3 = "" : Exit Sub
        ok = 1 : ipc = ipa + dig : ncd = ipb - ipa - dig
        tx1 = Left(txb, ipa - 1) : tx2 = Mid(txb, ipc, ncd) : tx3 = Mid(txb, ipb + 1)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Removes the group; a missing group leaves txg unchanged, since t1 then holds the whole text
    ''' and t2 is "".
    ''' </summary>
    Public Sub TxtGrpEli(ByRef txg As String, ByRef ide As String)
        Dim t1, tid, t2 As String
        t1 = "" : tid = "" : t2 = "" : Call TxtGrpSep(txg, ide, t1, tid, t2) : txg = t1 & t2
    End Sub

    Public Sub TxtGrpSbt(ByRef txg As String, ByRef ide As String, ByRef txs As String)
        Dim t1, tid, t2 As String
        t1 = "" : tid = "" : t2 = "" : Call TxtGrpSep(txg, ide, t1, tid, t2) : txg = t1 & t2
        Call TxtGrpJun(txg, ide, txs)
    End Sub

    ''' <summary>
    ''' Writing stores the first letter of "Sim"/"Não". Reading a missing group gives "", which
    ''' TxtSimNao treats as no, so vl becomes "N" for a String or 0 for a number.
    ''' </summary>
    Public Sub TxtGrpSN(ByRef fx As String, ByRef ide As String, ByRef txo As _
                 String, ByRef vl As Object)
        Dim vz, tid As String
        vz = "" : tid = ""
        If fx = "A" Then
            Call TxtSimNao(vl, vz) : tid = Left(vz, 1) : Call TxtGrpAct(txo, ide, tid)
        Else
            Call TxtGrpCon(txo, ide, tid) : Call TxtSimNao(tid, vl)
            If VarType(vl) = vbString Then vl = Left(vl, 1)
        End If
        '        fx   - funcao usada pelo sistema:
        '               A = Grava
        '               Outro = Le
        '        ide  - identificador do Campo
        '        txo  - Texto dos grupos
        '        vl   - variavel de IO

    End Sub

    ''' <summary>
    ''' pIni is both the search start and, on return, the position of the opening character; pFim is
    ''' the closing one, and both are 0 when no pair is found. lg holds the opening and closing
    ''' characters, by default a pair of double quotes.
    ''' </summary>
    Public Sub TxtPsqGrp(ByRef tx As String, ByRef pIni As Integer, ByRef pFim _
                        As Integer, Optional ByRef lg As String = "")
        Dim ii, ff, md As String
        Dim ipa, ipb, ipc, ipay As Integer
        If lg = "" Then md = StrDup(2, ControlChars.Quote) Else md = lg
        ii = Left(md, 1) : ff = Mid(md, 2, 1)
        ipa = InStr(pIni, tx, ii)
        If ipa = 0 Then pIni = 0 : pFim = 0 : Exit Sub
        ipc = ipa
        Do
            ipc = ipc + 1
            ipb = InStr(ipc, tx, ii)
            ipay = InStr(ipc, tx, ff)
            ' When another opening character appears before the candidate closer, the search moves
            ' on to the next closer. Example: "[A=[b]c]" from 1 first finds "]" at 6, sees the "["
            ' at 4 before it, and ends at 8.
            ipc = ipay
        Loop Until ipb = 0 Or ipb >= ipay
        If ipay = 0 Then pIni = 0 : pFim = 0 : Exit Sub
        pIni = ipa : pFim = ipay
        Exit Sub
    End Sub

#End Region 'Tratamento de Grupos [?pp=?]

#Region "Tratamento de Numeros"

    ''' <summary>
    ''' Builds text from character codes: numeric arguments go through Chr, and string arguments are
    ''' comma lists of codes. Example: TxtBin(65, "66,67") gives "ABC". Errors are ignored by On
    ''' Error Resume Next, so an unusable argument adds nothing and processing continues.
    ''' </summary>
    Public Function TxtBin(ByVal ParamArray arg() As Object)
        ' essa funcao e exclusiva para criar textos, isto e,
        ' binarios, a partir de uma seq. de numeros
        ' deve ser usada tambem para unir varios textos numeros
        On Error Resume Next
        Dim mx, mp, ic As Integer
        Dim vs As String
        Dim vi As Object
        Dim vz, vr As String : vz = "" : vr = ","
        mx = UBound(arg)
        '------------------ -------------- Executa as extracoes dos texto
        For ic = 0 To mx
            vi = arg(ic)
            If VarType(vi) = vbString Then
                vs = vi
                Do While vs <> ""
                    ' mp is an Integer, so VarSai inside TxtSep converts each piece with Val
                    ' before Chr uses it.
                    Call TxtSep(vs, vr, mp)
                    vz = vz & Chr(mp)
                Loop
            Else
                vz = vz & Chr(vi)
            End If
        Next
        TxtBin = vz
        'Resultado do processamento
    End Function

#Region "Numeros e Variáveis"
    'Retorno: num
    'Converte num (texto ou numerico) em numero que e devolvido pela funcao
    'Se o valor inicial nao puder ser considerado um numero, devolve 0
    Public Function NumCv(ByRef vop) As Object
        Dim num As Double
        NumCnv(vop, num)
        NumCv = num
    End Function

    ''' <summary>
    ''' Strings are parsed with Val, which reads leading digits, accepts only "." as the decimal
    ''' point and stops at the first other character: "3,5" gives 3 and "abc" or "" give 0. Val does
    ''' not raise on ordinary text, so ok stays 1 for strings even when nothing numeric is found.
    ''' Other values are assigned straight to a Double; if that raises, vnu becomes 0 and ok 0. vnu
    ''' then receives the Double converted to its own type.
    ''' </summary>
    Public Sub NumCnv(ByRef org, ByRef vnu, Optional ByRef ok = 0)
        Dim num As Double
        On Error GoTo FimErr
        ok = 1
        If VarType(org) = vbString Then num = Val(org) Else num = org
        vnu = num
        Exit Sub
FimErr:
        ok = 0
        vnu = 0
    End Sub

    ''' <summary>
    ''' Pads a number to width |dig|. A positive dig right-aligns it, filling on the left with the
    ''' character ce; a negative dig left-aligns it, filling on the right. Negative numbers with a
    ''' positive dig are filled with spaces instead, so fill characters never come between the sign
    ''' and the digits. Examples: 42, 5, "0" gives "00042"; -42, 5, "0" gives "  -42"; 42, -5, "0"
    ''' gives "42000".
    ''' </summary>
    Public Function NumCnvTxt(ByRef num As Object, ByRef dig As Integer, ByRef ce As String, Optional ByRef ntx As String = "")
        Dim nda As Integer = Math.Abs(dig)
        Dim txa As String
        Dim vnm As Double
        Dim mo As String
        Call NumCnv(num, vnm)
        If vnm < 0 Then
            If dig < 0 Then
                mo = ">"
            Else
                mo = "<,-"
            End If
        Else
            If dig < 0 Then
                mo = ">"
            Else
                mo = "<"
            End If
        End If
        txa = NumTxtGen(mo, num, nda, ce)
        Call VarSai(txa, ntx)
        NumCnvTxt = txa
    End Function

    ''' <summary>
    ''' StrDup repeats only the first character of ce. The text is cut to exactly dig characters, so
    ''' longer numbers lose digits: 123456 with "&lt;" and 3 gives "456".
    ''' </summary>
    Public Function NumTxtGen(ByVal mo, ByVal num, ByVal dig, ByVal ce)
        Dim nde As Integer
        Dim acm, tx2, ntx As String
        tx2 = "" : acm = TxtCv(ce) : ntx = TxtCv(num) : nde = Abs(dig)
        Select Case TxtAjc(mo)
            Case "<"
                tx2 = Right(StrDup(nde, acm) + ntx, nde)
            Case "<,-"
                tx2 = Right(StrDup(nde, " ") + ntx, nde)
            Case ">"
                tx2 = Left(ntx + StrDup(nde, acm), nde)
            Case Else
                tx2 = ntx
        End Select
        NumTxtGen = tx2
    End Function

    ''' <summary>
    ''' The first argument is taken as the start value directly and the others through NumCv. With
    ''' no arguments, or a first argument that cannot become a Double, the failing assignment is
    ''' skipped by On Error Resume Next and the comparison starts from 0.
    ''' </summary>
    Public Function NumMax(ByVal ParamArray arg() As Object)
        ' Devolve o valor maximo de uma serie de numeros
        On Error Resume Next
        Dim mx, ic As Integer
        Dim vmx, vli As Double
        mx = UBound(arg)
        vmx = 0 : vmx = arg(0)
        For ic = 1 To mx
            vli = NumCv(arg(ic))
            If vli > vmx Then vmx = vli
        Next
        NumMax = vmx
    End Function

    ''' <summary>
    ''' Mirrors NumMax, including the start at 0 when the first argument cannot be read.
    ''' </summary>
    Public Function NumMin(ByVal ParamArray arg() As Object)
        ' Devolve o minimo de uma serie de numeros
        On Error Resume Next
        Dim mx, ic As Integer
        Dim vmx, vli As Double
        mx = UBound(arg)
        vmx = 0 : vmx = arg(0)
        For ic = 1 To mx
            vli = NumCv(arg(ic))
            If vli < vmx Then vmx = vli
        Next
        NumMin = vmx
    End Function

    ''' <summary>
    ''' Takes the minimum of the arguments and then raises it to at least vli. Example: NumMinVli(2,
    ''' 5, 1, 7) finds 1 and returns 2.
    ''' </summary>
    Public Function NumMinVli(ByVal vli As Object, ByVal ParamArray arg() As Object)
        ' Devolve o minimo de uma serie de numeros, limitado inferiormente por vli
        On Error Resume Next
        Dim mx, ic As Integer
        Dim vr, vmx As Double
        mx = UBound(arg)
        vmx = 0 : vmx = arg(0)
        For ic = 1 To mx
            vr = NumCv(arg(ic))
            If vr < vmx Then vmx = vr
        Next
        If vmx < vli Then vmx = vli
        NumMinVli = vmx
    End Function

    ''' <summary>
    ''' Rounds num by type tip, 0 to 3 as listed by NumArrParInf. If par contains "D" or tde means
    ''' yes, par is a number of decimals, read with Val so "2D" gives 2, and rounding goes through
    ''' NumArrDec. Otherwise par is a step and NumArrPar rounds to a multiple of it. Examples:
    ''' NumArr(12.345, 2, "2D") gives 12.35, and NumArr(12.37, 2, 0.05) gives 12.35.
    ''' </summary>
    Public Function NumArr(ByRef num, ByRef tip, ByRef par, _
                           Optional ByRef tde = 0)

        Dim pa, tp, ik, sn As Integer
        Dim ppa As Double
        Dim mo As String
        Dim a2, vle As Double
        Call NumCnv(num, vle) : Call NumCnv(tip, tp)
        mo = TxtAjc(par) : ik = InStr(mo, "D")
        If ik > 0 Then sn = 1 Else sn = TxtSN(tde, "01")
        If sn = 1 Then
            Call NumCnv(par, pa) : Call NumArrDec(tp, pa, vle)
        Else
            Call NumCnv(par, ppa)
            Call NumArrPar(vle, tp, ppa, a2)
        End If
        NumArr = vle
    End Function

    ''' <summary>
    ''' Rounds vl to a multiple of par, working on the absolute value and restoring the sign, so
    ''' negative values round the same way as positive ones. Type 0 cuts, 1 rounds to the nearest
    ''' half step, 3 rounds any remainder up, and every other value rounds half up. arr receives
    ''' original minus result. Example: type 1, 10.3, step 1 gives 10.5 and arr=-0.2. A negative tpa
    ''' leaves vl untouched with arr=0; a step of 0 or less becomes 1.
    ''' </summary>
    Public Sub NumArrPar(ByRef vl As Double, ByRef tpa As Integer, _
                                ByRef par As Double, Optional ByRef arr As Double = 0)
        'modulo de arredondamento por parametro
        If tpa < 0 Then arr = 0 : Exit Sub
        If par <= 0 Then par = 1
        Dim nxp As Double
        Dim eps As Double = 0.0000000001
        Dim sn As Integer
        Dim ni, frac, inte As Double
        Dim nu1 As Double = vl
        ni = Math.Abs(vl) : sn = Math.Sign(vl)
        Dim pq As Double = ni / par
        ' eps is added to the fraction so quotients that land a hair under a threshold through
        ' binary error still reach it; for type 3 only a fraction above eps, that is a real
        ' remainder, rounds up.
        inte = Int(pq) : frac = pq - inte + eps
        Dim nf As Double = 0
        Select Case tpa
            Case 0
                nf = 0
            Case 1 'por incremento - o minimo
                If frac >= 0.25 Then nf = 0.5
                If frac >= 0.75 Then nf = 1
            Case 3 ' excesso
                If frac > eps Then nf = 1
            Case Else ' Comum
                If frac >= 0.5 Then nf = 1
        End Select
        vl = (inte + nf) * par * sn
        ' A fractional step is a non-zero, and so true, condition; the result is then cut to five
        ' decimals to drop noise from the multiplication. Example: 247 * 0.05 gives 12.35.
        If par - Int(par) Then
            nxp = 100000
            vl = Int(Math.Abs(vl) * nxp + 0.001) / nxp * sn
        End If
        arr = nu1 - vl
    End Sub

    Public Sub NumArrParInf(ByRef tip As String, ByRef inf As String)

        Select Case tip
            Case "?"
                inf = "0,1,2,3"
            Case "0"
                inf = "Por corte"
            Case "1"
                inf = "Bi-simetrico"
            Case "2"
                inf = "Simetrico"
            Case "3"
                inf = "Excesso"
        End Select
    End Sub

    ''' <summary>
    ''' Rounds to nd decimals using the decimal digits of the number rather than Double arithmetic.
    ''' |vl| is written with Str, split at ".", the fraction is padded with zeros, and a carry is
    ''' chosen from digit nd+1 (type 0 none, type 3 any non-zero later digit, otherwise digit ≥
    ''' "5"). The carry is added through NumArrNdecTx, and any overflow goes into the integer part.
    ''' Example: 9.995 with nd=2, type 2 gives "99"+1 = "00", carry 1, hence 10. nd=0 rounds to an
    ''' integer: 2.5 gives 3.
    ''' </summary>
    Public Sub NumArrNdec(ByRef vl As Double, ByRef tpa As Integer, ByRef nd As Integer, _
                             Optional ByRef arr As Double = 0, Optional ByRef par As Double = 0)
        'vl    - Valor a arredondar
        'tpa   - Tipo de arredondamento
        '               0   Por corte
        '               1   BiSimetrico
        '               2   Simetrico
        '               3   Por Excesso
        'nd    - Numero de casas decimais
        Dim sin As Double
        Dim cvc, dt2 As Integer
        Dim vin As Double
        Dim vz, vi, a1, tx2, txt As String
        Dim a2, a3 As Double
        Dim tx3 As String
        Dim vdg As Double
        Dim sc, vs As Integer
        Dim sex, sf As Double
        Dim tx1 As String = ""
        Dim vt As String = ""
        vz = "" : vi = ""
        ' par receives the decimal step as text parsed by Val, "0.01" for nd=2, or 1 when nd is
        ' below 1; this happens before the early exits, so callers get the step even when nothing
        ' is rounded.
        If nd < 1 Then par = 1 Else _
        dt2 = nd - 1 : txt = StrDup(dt2, "0") : a1 = "0." + txt + "1" : _
                    Call NumCnv(a1, par)
        If nd < 0 Then Exit Sub
        If tpa < 0 Then Exit Sub
        a2 = Math.Abs(vl) : sex = Math.Sign(vl)
        ' Values below 1 are shifted up by 1 before being converted to text, and sin is subtracted
        ' again at the end.
        If a2 < 1 Then sin = 1 Else sin = 0
        a3 = a2 + sin
        Call TxtCnv(a3, vz)
        Call TxtSep(vz, ".", vi)
        ' Ten zeros of padding make sure digit nd+1 and the digits after it exist even when the
        ' fraction is shorter.
        vz = vz & StrDup(10, "0")
        Call NumCnv(vi, vin)

        cvc = nd + 1
        Select Case tpa
            Case 0 'Arredondamento por corte
                sc = 0
            Case 3 'Excesso
                tx3 = Mid(vz, cvc) : Call NumCnv(tx3, vdg)
                If vdg > 0 Then sc = 1 Else sc = 0
            Case Else
                tx3 = Mid(vz, cvc, 1)
                If tx3 >= "5" Then sc = 1 Else sc = 0
        End Select
        ' vs goes in as the carry and comes back as the carry out of the first decimal digit,
        ' which is added to the integer part.
        vs = sc : Call NumArrNdecTx(vz, nd, vs, tx1) : vin = vin + vs
        Call TxtCnv(vin, vt) : tx2 = vt & "." & tx1
        Call NumCnv(tx2, sf) : vl = sex * (sf - sin)
    End Sub

    ''' <summary>
    ''' Adds the carry vs to the first nd digits of txb, moving right to left like written addition,
    ''' and returns those nd digits in txa. Example: "99..." with nd=2 and vs=1 gives "00" and
    ''' leaves vs=1. With nd=0 the loop does not run and txa is "".
    ''' </summary>
    Public Sub NumArrNdecTx(ByRef txb As String, ByRef nd As Integer, _
            ByRef vs As Integer, ByRef txa As String)

        Dim s1 As String = ""
        txa = txb
        Dim tx1 As String
        Dim sc, vi As Integer
        Dim ip As Integer = nd
        While ip > 0 And vs > 0
            tx1 = Mid(txa, ip, 1) : Call NumCnv(tx1, sc)
            vi = sc + vs
            If vi >= 10 Then vi = vi - 10 : vs = 1 Else vs = 0
            Call NumCnv(vi, s1)
            Mid(txa, ip) = s1
            ip = ip - 1
        End While
        txa = Left(txa, nd)
    End Sub

    ''' <summary>
    ''' Rounds vb to nd decimals of type ta. When va is omitted or empty text the result replaces
    ''' vb; otherwise it goes to va and vb keeps its value. A numeric va turns into the non-empty
    ''' text "0" even when zero, so it always receives the result; VarSaiNum uses this to get a
    ''' truncated copy.
    ''' </summary>
    Public Sub NumArrDec(ByRef ta As Integer, ByRef nd As Integer, _
               ByRef vb As Object, Optional ByRef va As Object = "")
        Dim v1 As Double
        Dim tx1 As String
        tx1 = TxtCv(va) : v1 = vb
        Call NumArrNdec(v1, ta, nd)
        Call TxtCnv(va, tx1)
        If tx1 = "" Then vb = v1 Else va = v1
    End Sub

    ''' <summary>
    ''' Rounds vl to dec decimals (2 by default) with type tpa through NumArrNdec and returns the
    ''' result as a Decimal. Example: NumArrCash(10.005, 2) gives 10.01.
    ''' </summary>
    Public Function NumArrCash(ByRef vl, ByRef tpa, Optional ByRef dec = 2)
        Dim v0, v1, v2 As Double
        Dim nd, dc As Integer
        Dim vc As Decimal
        Call NumCnv(vl, v0) : Call NumCnv(tpa, nd) : Call NumCnv(dec, dc)
        Call NumArrNdec(v0, nd, dc, v1, v2)
        vc = v0
        NumArrCash = vc
    End Function
#End Region


#End Region 'Tratamento de Numeros

#Region "Tipos de Valores"

    Public Function VarTip(ByRef var, Optional ByRef tpv = "") As Object
        Dim txa As String = ""
        Call VarTipUsa(var, txa, tpv)
        VarTip = txa
    End Function

    ''' <summary>
    ''' The result is "T" or "N". An explicit tpv forces it ("N" or "#" for numeric, "T" or "$" for
    ''' text); otherwise it follows whether var currently holds a String.
    ''' </summary>
    Public Sub VarTipUsa(ByRef var, ByRef usa, Optional ByRef tpv = "")
        On Error Resume Next
        Dim txa, txc As String
        '    tipo no acesso as bases
        '    N - Numerico
        '    T - Texto
        '       O parametro TPV expressa um valor que define o tipo para uso
        '       independentemente do tipo da variavel recebida: numero
        '       por 'N' ou '#', string por '$' ou por 'T'
        txa = TxtAjc(tpv)
        Select Case txa
            Case "N", "#"
                txa = "N"
            Case "T", "$"
                txa = "T"
            Case Else
                If VarType(var) = vbString Then txa = "T" Else txa = "N"
        End Select

        usa = txa
    End Sub

    ''' <summary>
    ''' Clears var to "" or 0. With a tpv, only its last character decides, "$" or "T" meaning text
    ''' and anything else number, whatever var held before; this is how a tpv argument to VarSai
    ''' changes the destination's type.
    ''' </summary>
    Public Sub VarLpz(ByRef var, Optional ByRef tpv = "")

        On Error Resume Next
        Dim txc, tx1 As String
        If tpv <> "" Then
            txc = tpv : tx1 = Right(txc, 1)
            If tx1 = "$" Or tx1 = "T" Then var = "" Else var = 0
            Exit Sub
        End If
        Select Case VarType(var)
            Case vbString
                var = ""
            Case Else
                var = 0
        End Select
    End Sub
#End Region 'Tipos de Valores

#Region "Tratamento Geral de Informações"

    ''' <summary>
    ''' Every routine that returns through a ByRef argument uses this. The destination's current
    ''' type picks the conversion: a String vs receives text (strings copied, other values through
    ''' TxtCnv), and any other vs receives a number through NumCv, so "12abc" into an Integer gives
    ''' 12. The Optional ByRef defaults of callers, "" or 0, therefore decide whether an omitted
    ''' output is text or a number. On an error vs is cleared to its own empty value.
    ''' </summary>
    Public Sub VarSai(ByRef vo, ByRef vs, Optional ByRef tpv = "")
        On Error GoTo FIMCAMP
        'Envia o conteudo de uma variavel qualquer sem
        'que as duas envolvidas precisem ser alfanumericas,
        'ou para uma numero ou para um campo alfanumerico dimensionado
        If tpv <> "" Then
            Call VarLpz(vs, tpv)
        End If

        If VarType(vo) = vbString Then
            If VarType(vs) = vbString Then
                vs = vo
            Else
                vs = NumCv(vo)
            End If
        Else
            If VarType(vs) = vbString Then
                vs = TxtCv(vo)
            Else
                vs = NumCv(vo)
            End If
        End If
        Exit Sub

FIMCAMP:
        Call VarLpz(vs)
    End Sub

    ''' <summary>
    ''' Integer, Long, Byte and Boolean destinations get Int(dbl), which floors (-2.5 gives -3).
    ''' Single, Double, Currency and Variant get the full value, and a String gets the source as
    ''' text. Date, Object and Decimal destinations are left at 0. Other types get dbt, the value
    ''' cut toward zero by NumArrDec (-2.5 gives -2).
    ''' </summary>
    Public Sub VarSaiNum(ByRef vo, ByRef vs)

        'Envia o conteudo de uma variavel para outra,
        'ambas numericas, convertendo inteiros em
        'reais ou duplos, prevenindo algumas situacoes de erro

        Dim lgc As Long
        Dim dbl, dbt As Double
        ' The destination's type is taken before vs is reset, which would make it Integer.
        Dim tv As Integer = VarType(vs)

        On Error Resume Next

        vs = 0
        ' Passing the numeric dbt as va makes NumArrDec store the cut value there and leave dbl
        ' unchanged.
        dbl = NumCv(vo) : Call NumArrDec(0, 0, dbl, dbt) : lgc = Int(dbl)
        Select Case tv
            Case vbInteger : vs = lgc
            Case vbLong : vs = lgc
            Case vbSingle : vs = dbl
            Case vbDouble : vs = dbl
            Case vbCurrency : vs = dbl
            Case vbDate : vs = 0
            Case vbString : vs = TxtCv(vo)
            Case vbObject : vs = 0
            Case vbBoolean : vs = lgc
            Case vbVariant : vs = dbl
            Case vbDecimal :
            Case vbByte : vs = lgc
            Case Else : vs = dbt
        End Select
    End Sub

    ''' <summary>
    ''' Writes a yes/no value into vs: a text destination receives "S" or "N", and a numeric one 0
    ''' or 1. tpv can force either form whatever vs holds.
    ''' </summary>
    Public Sub VarSaiSN(ByRef vo, ByRef vs, Optional ByRef tpv = "")
        Dim vst, vz As String
        Dim cvt As Integer
        vz = "" : Call VarTipUsa(vs, vz, tpv)
        If vz = "T" Then
            Call TxtSimNao(vo, vz)
            vst = Left(vz, 1)
            Call VarSai(vst, vs, "T")
        Else
            Call TxtSimNao(vo, cvt)
            Call VarSai(cvt, vs, "N")
        End If
    End Sub

    ''' <summary>
    ''' vs is cleared first (to the type given by tpv, or its own type when tpv is empty), then
    ''' receives vt if it is now a String, or vn otherwise.
    ''' </summary>
    Public Sub VarSaiUsa(ByRef vs, ByVal vt, ByVal vn, Optional ByRef tpv = "")
        Call VarLpz(vs, tpv)
        If VarType(vs) = vbString Then
            Call VarSai(vt, vs)
        Else
            Call VarSai(vn, vs)
        End If
    End Sub

    ''' <summary>
    ''' VarType adds vbArray to the element type, so anything above vbArray is an array. Array to
    ''' array copies the elements, array to scalar joins elements 1..n with ",", scalar to array
    ''' splits the text into elements from index 1, and scalar to scalar copies the value. nop
    ''' receives the upper bound, which is the element count for these 1-based layouts.
    ''' </summary>
    Public Sub VarSaiLva(ByVal vo, ByRef vs, Optional ByRef nop = 0)
        Dim arg(0) As Object
        Dim cmp As String
        Dim nda, inx As Integer
        Dim sep As String = ","
        Dim cmp1, cmp2 As String
        If VarType(vo) > vbArray Then cmp1 = "A" Else cmp1 = "L"
        If VarType(vs) > vbArray Then cmp2 = "A" Else cmp2 = "L"
        cmp = cmp1 + "." + cmp2
        Select Case cmp
            Case "A.A"
                nda = ArrDim(vo)
                Call ArrCop(vo, vs, inx)
            Case "A.L"
                nda = ArrDim(vo)
                Call ArrCmpJun(vo, vs, sep)
            Case "L.A"
                Call VarCnvLva(vo, vs, nda, sep)
            Case "L.L"
                Call ArrSep(vo, arg, sep)
                nda = ArrDim(arg)
                Call VarSai(vo, vs)
        End Select
        Call VarSai(nda, nop)
    End Sub

    ''' <summary>
    ''' Follows the same conversion rules as VarSai, but vo and tpv are taken ByVal, so the caller's
    ''' copies of them are never written.
    ''' </summary>
    Public Sub VarCnvTip(ByVal vo, ByRef vs, Optional ByVal tpv = "")

        On Error GoTo FIMCAMP
        'Envia o conteudo de uma variavel qualquer sem
        'que as duas envolvidas precisem ser alfanumericas,
        'ou para uma numero ou para um campo alfanumerico dimensionado
        If tpv <> "" Then
            Call VarLpz(vs, tpv)
        End If

        If VarType(vo) = vbString Then
            If VarType(vs) = vbString Then
                vs = vo
            Else
                vs = NumCv(vo)
            End If
        Else
            If VarType(vs) = vbString Then
                vs = TxtCv(vo)
            Else
                vs = NumCv(vo)
            End If
        End If
        Exit Sub
FIMCAMP:
        Call VarLpz(vs, "")

    End Sub

    ''' <summary>
    ''' Splits txo on sep through TxtSepArr. If lva is an array it is resized to the count and
    ''' filled from index 1, with element 0 left empty; otherwise lva receives the whole text
    ''' converted to its type. Example: "a,b" gives lva(1)="a", lva(2)="b" and nop=2.
    ''' </summary>
    Public Sub VarCnvLva(ByVal txo, ByRef lva, Optional ByRef nop = 0, Optional ByVal sep = ",")
        'string para array
        Dim txa As String
        Dim argv() As String
        Dim nd, ip As Integer
        txa = ""
        ReDim argv(0)
        Call TxtCnv(txo, txa)
        Call TxtSepArr(txa, sep, argv, nd)
        Call VarCnvTip(nd, nop)

        If VarType(lva) > vbArray Then
            ReDim lva(nd)
            For ip = 1 To nd
                lva(ip) = argv(ip)
            Next
        Else
            Call VarCnvTip(txa, lva)
        End If
        argv = Nothing
    End Sub

    Public Sub VarSwap(ByRef varA, ByRef varB)
        Dim tpv As Object
        tpv = varA
        varA = varB
        varB = tpv
    End Sub

#End Region 'Tratamento Geral de Informações

#Region "Tratamento de Mensagens"

    ''' <summary>
    ''' tpm codes are found anywhere in the text, and later checks win: "SNC" also contains "SN", so
    ''' it ends as Yes/No/Cancel.
    ''' </summary>
    Public Sub MsgUtz(ByVal tpm, ByVal tit, ByVal msg, Optional ByRef res = 0)

        Dim vtx As String
        Dim mda, btz, cnf, acs As Integer
        ' The message is formatted first: "|" becomes a line break and "»" a tab.
        vtx = MsgSbtSep(msg)
        If InStr(tpm, "_B") > 0 Then Beep()

        ' Icon codes are also tested in order with the last match winning, so an "X" anywhere
        ' beats "I".
        If InStr(tpm, "!") > 0 Then cnf = vbExclamation
        If InStr(tpm, "?") > 0 Then cnf = vbQuestion
        If InStr(tpm, "I") > 0 Then cnf = vbInformation
        If InStr(tpm, "X") > 0 Then cnf = vbCritical
        If InStr(tpm, "SN") > 0 Then btz = vbYesNo
        If InStr(tpm, "CNF") > 0 Then btz = vbOKOnly
        If InStr(tpm, "SNC") > 0 Then btz = vbYesNoCancel
        If InStr(tpm, "SC") > 0 Then btz = vbOKCancel

        If InStr(tpm, "2") > 0 Then acs = vbDefaultButton2
        If InStr(tpm, "3") > 0 Then acs = vbDefaultButton3
        If acs = 0 Then acs = vbDefaultButton1

        ' With no icon code the box still shows the information icon; with no button code it gets
        ' the OK button alone (vbOKOnly is 0).
        If cnf = 0 Then
            cnf = vbInformation
        End If
        mda = cnf + btz + acs

        ' OK and Yes give 1, No gives 0 and Cancel gives -1; any other answer leaves res as it
        ' was.
        Select Case MsgBox(vtx, mda, tit)
            Case vbOK : res = 1
            Case vbCancel : res = -1
            Case vbYes : res = 1
            Case vbNo : res = 0
        End Select
    End Sub

    ''' <summary>
    ''' Shows a Yes/No question with "No" as the default button and a beep. The appended "||" puts
    ''' "Confirma ?" two lines below the message. ok receives 1 for Yes and 0 for No. An empty title
    ''' becomes "Executar", and msg "TIT" repeats the title as the message.
    ''' </summary>
    Public Sub MsgUtzCnf(ByVal tit, ByVal msg, ByRef ok)
        Dim txt, txm, txp As String
        Dim res As Integer
        If tit = "" Then txt = "Executar" Else txt = tit
        If msg = "TIT" Then txm = tit Else txm = msg
        txm = txm & "||Confirma ?"
        txp = "? SN 2 _B"
        Call MsgUtz(txp, txt, txm, res) : Call VarSai(res, ok)
    End Sub

    ''' <summary>
    ''' Shows an information box with only an OK button; an empty title becomes "Informação".
    ''' </summary>
    Public Sub MsgUtzInf(ByVal tit, ByVal msg)
        Dim txt, txp As String
        Dim res As Integer
        If tit = "" Then txt = "Informação" Else txt = tit
        txp = "I"
        Call MsgUtz(txp, txt, msg, res)
    End Sub

    ''' <summary>
    ''' Line breaks are applied before tabs; a trailing "|" or "»" is dropped rather than converted,
    ''' because TxtSbtExe drops an empty last piece.
    ''' </summary>
    Public Function MsgSbtSep(ByVal msg)
        MsgSbtSep = MsgSbtTab(MsgSbtSL(msg))
    End Function

    Public Function MsgSbtSL(ByVal msg, Optional ByRef sai = "")
        Dim txp, vrf As String
        Dim vs As String = ""
        txp = "|" : vrf = vbCrLf
        vs = TxtSbtExe(msg, txp, vrf)
        Call VarSai(vs, sai)
        MsgSbtSL = vs
    End Function

    Public Function MsgSbtTab(ByVal msg, Optional ByRef sai = "")

        Dim txp, vrf As String
        Dim vs As String = ""

        txp = "»" : vrf = vbTab
        vs = TxtSbtExe(msg, txp, vrf)
        Call VarSai(vs, sai)
        MsgSbtTab = vs
    End Function

#End Region 'Tratamento de Mensagens

#Region "Tratamento de Ficheiros"

    ''' <summary>
    ''' Deletes fic with Kill, which also accepts wildcard patterns. It returns 0 with ok=1 on
    ''' success, or the error number with ok=0 when the deletion raises, for example when no file
    ''' matches.
    ''' </summary>
    Public Function FicEli(ByVal fic, Optional ByRef ok = 0) As Object
        On Error GoTo ErrFic
        Kill(fic) : ok = 1
        FicEli = 0

        Exit Function
ErrFic:
        ok = 0
        FicEli = Err.Number

    End Function

    ''' <summary>
    ''' Existence is judged from the ok code that GlbFic_Sup.FicAbr reports for mode "I". exi is 1
    ''' only when that code is exactly 1 and 0 otherwise, while the raw code is returned.
    ''' </summary>
    Public Function FicExi(ByRef fic, ByRef exi) As Object
        'Funcao - Determina a Existencia de um Ficheiro
        Dim ok, okf As Long
        Dim sn As Object
        Dim arq As New GlbFic_Sup
        With arq
            .RegOpcFic(fic)
            Call .FicAbr("I", ok)
            Call .FicFec(okf)
        End With
        arq = Nothing
        Select Case ok
            Case 0
                sn = 0
            Case 1
                sn = 1
            Case Else
                sn = 0
        End Select
        Call VarSai(sn, exi)
        FicExi = ok

    End Function

#End Region

#Region "Tratamento de Grades"

    ''' <summary>
    ''' Classifies an index as "P" if it is primary or clustered, otherwise "U" if unique, otherwise
    ''' "D". Each flag is compared as text "TRUE" after TxtAjc, so Boolean True, "true" and "True"
    ''' all count.
    ''' </summary>
    Public Function GdbIdxTip(ByVal pri, ByVal uni, ByVal clu) As Object
        Dim cx, tx, pr, ux As String
        pr = TxtAjc(pri) : ux = TxtAjc(uni) : cx = TxtAjc(clu)
        tx = "D"
        If ux = "TRUE" Then tx = "U"
        If pr = "TRUE" Then tx = "P"
        If cx = "TRUE" Then tx = "P"
        GdbIdxTip = tx
    End Function

    Public Function GdbIdxOrdTip(ByVal tpo) As Object
        Dim cmp, cx As String
        cmp = TxtAjc(tpo)
        If cmp = "2" Then cx = "-" Else cx = "+"
        GdbIdxOrdTip = cx
    End Function

    ''' <summary>
    ''' Splits a sort field written as name plus optional "+" or "-". Example: "Nome -" gives
    ''' idc="Nome" and tpo="-"; "Nome" alone gives tpo="+".
    ''' </summary>
    Public Sub GdbSepCmpNomOrd(ByVal cmp As String, ByRef idc As String, ByRef tpo As String)
        Dim nd As Integer

        '   Separa o nome do campo do sentido da ordenacao (+/-)

        Dim cmz As String = ""
        cmz = Trim(cmp) : tpo = Right(cmz, 1)
        If tpo = "+" Or tpo = "-" Then
            nd = Len(cmz) - 1 : idc = Left(cmz, nd)
        Else
            idc = cmz : tpo = "+"
        End If
        idc = Trim(idc)
    End Sub

    ''' <summary>
    ''' Mode "1" or "U" returns 1 only for exactly one record, "&gt;0" or "EXI" returns 1 for any
    ''' positive count, and any other mode returns the count itself.
    ''' </summary>
    Function GdbNrg(ByVal mo, ByVal nrg) As Object
        Dim md As String
        Dim inr, sna As Long
        Call NumCnv(nrg, inr) : md = TxtAjc(mo)
        Select Case md
            Case "1", "U"
                If inr = 1 Then sna = 1 Else sna = 0
            Case ">0", "EXI"
                If inr > 0 Then sna = 1 Else sna = 0
            Case Else
                sna = inr
        End Select
        GdbNrg = sna
    End Function

#End Region

#Region "Objetos de Sistema"

    ''' <summary>
    ''' "I" and "S" are forwarded to the object's own RdaDp through a late-bound call and its result
    ''' is stored in exi; any code other than "I", "S" or "L" sets exi to -1.
    ''' </summary>
    Public Sub RdaDp(ByVal des, ByVal ob, _
                    Optional ByRef exi = 0)
        Dim acs As String
        acs = TxtAjc(des)
        Select Case acs
            Case "I"
                exi = ob.RdaDp("I")
            Case "S"
                exi = ob.RdaDp("S")
            Case "L"
                ob = Nothing
            Case Else
                exi = -1
        End Select
    End Sub

    Public Sub RdaCon(ByVal ob, ByRef cmp, Optional ByRef ncp = 0)
        Dim rcn As Object
        rcn = ob.RdaCon(cmp, ncp)
    End Sub

#End Region

#Region "Funções de Espera"

    ''' <summary>
    ''' The seconds are stored in a Long before being multiplied, so fractions of a second are
    ''' rounded away. Unlike EspMs, window messages are processed by default here.
    ''' </summary>
    Public Sub EspSeg(ByVal num, Optional ByVal eve = 1)
        Dim inr, ms As Long : Call NumCnv(num, inr) : ms = inr * 1000
        Call EspMs(ms, eve)
    End Sub

    ''' <summary>
    ''' With eve=1, pending window messages are processed before and after the pause so the
    ''' interface can repaint. Thread.Sleep blocks the calling thread, and a wait of 0 or less skips
    ''' it.
    ''' </summary>
    Public Sub EspMs(ByVal num, Optional ByVal eve = 0)
        Dim inr As Long : Call EspEve(eve)
        Call NumCnv(num, inr)
        If inr > 0 Then Thread.Sleep(inr)
        Call EspEve(eve)
    End Sub

    ''' <summary>
    ''' Application.DoEvents runs only when eve converts to exactly 1.
    ''' </summary>
    Public Sub EspEve(Optional ByVal eve = 1)
        Dim atv As Integer
        Call NumCnv(eve, atv)
        If atv <> 1 Then Exit Sub
        Application.DoEvents()
    End Sub

#End Region

#Region "Funções Windows - [ Mouse ]"

    ''' <summary>
    ''' Numeric codes select a standard cursor; unlisted numbers such as 4, 5, 13 and 14 fall back
    ''' to the default. Text "E" selects the wait cursor and any other text the default.
    ''' </summary>
    Public Sub CurAsp(ByVal asp)
        Dim cur As Cursor = Cursors.Default
        Dim inx As Integer
        Dim txa As String
        If IsNumeric(asp) Then
            Call NumCnv(asp, inx)
            Select Case inx
                Case 0 : cur = Cursors.Default
                Case 1 : cur = Cursors.Arrow
                Case 2 : cur = Cursors.Cross
                Case 3 : cur = Cursors.IBeam
                Case 6 : cur = Cursors.SizeNESW
                Case 7 : cur = Cursors.SizeNS
                Case 8 : cur = Cursors.SizeNWSE
                Case 9 : cur = Cursors.SizeWE
                Case 10 : cur = Cursors.UpArrow
                Case 11 : cur = Cursors.WaitCursor
                Case 12 : cur = Cursors.No
                Case 15 : cur = Cursors.SizeAll
                Case Else : cur = Cursors.Default
            End Select
        Else
            txa = TxtAjc(asp)
            Select Case txa
                Case "E" : cur = Cursors.WaitCursor
                Case Else : cur = Cursors.Default
            End Select
        End If
        Cursor.Current = cur
    End Sub

#End Region 'Funções Windows - [Mouse]

#Region "Funções Windows 32 - [ Maquina e Utilizador ]"

    ''' <summary>
    ''' Returns the machine name uppercased and trimmed through TxtAjc.
    ''' </summary>
    Public Function WinMaqNom(Optional ByVal arg = "") As Object
        Dim txa, txp As String : txa = System.Environment.MachineName
        txp = TxtAjc(txa) : WinMaqNom = txp
    End Function

    ''' <summary>
    ''' Returns the current user name uppercased and trimmed through TxtAjc.
    ''' </summary>
    Public Function WinUtzNom(Optional ByVal arg = "") As Object 'WinUserName
        Dim txa, txp As String : txa = System.Environment.UserName
        txp = TxtAjc(txa) : WinUtzNom = txp
    End Function

#End Region

#Region "Tratamento de Objetos - [ Generico / Rotina ]"

    ''' <summary>
    ''' Stores ob in rob; if the assignment raises, rob becomes Nothing and ok is 0.
    ''' </summary>
    Public Sub RobObReg(ByRef rob, ByVal ob, Optional ByRef ok = 0)

        On Error GoTo FimErr

        ok = 1
        rob = Nothing
        rob = ob
        Exit Sub

FimErr:
        ok = 0
        rob = Nothing

    End Sub 'RobObReg

    ''' <summary>
    ''' Tries the late-bound FxIni without arguments first and, if that raises, with one Integer
    ''' argument, stopping at the first success. The same call therefore works with either
    ''' signature; ok is 0 only when both fail.
    ''' </summary>
    Public Sub RobObIni(ByRef rob, Optional ByRef ok = 0)

        Call RobObIni_Arg0(rob, ok)
        If ok = 1 Then Exit Sub
        Call RobObIni_Arg1(rob, ok)
        If ok = 1 Then Exit Sub

    End Sub 'RobObIni

    Private Sub RobObIni_Arg0(ByRef rob, Optional ByRef ok = 0)

        On Error GoTo FimErr

        ok = 1
        With rob
            .FxIni()
        End With

        Exit Sub

FimErr:
        ok = 0

    End Sub 'RobObIni_Arg0

    Private Sub RobObIni_Arg1(ByRef rob, Optional ByRef ok = 0)

        Dim acs As Integer

        On Error GoTo FimErr

        ok = 1
        With rob
            .FxIni(acs)
        End With

        Exit Sub

FimErr:
        ok = 0

    End Sub 'RobObIni_Arg1

    Public Sub RobObLib(ByRef rob, Optional ByRef ok = 0)

        On Error GoTo FimErr

        ok = 1
        rob = Nothing

        Exit Sub

FimErr:
        ok = 0

    End Sub 'RobObLib

    ''' <summary>
    ''' Calls the end routine, then releases the reference; ok reflects only the release.
    ''' </summary>
    Public Sub RobObDes(ByRef rob, Optional ByRef ok = 0)

        Dim acs, tes As Integer

        Call RobObTer(rob, tes)
        Call RobObLib(rob, acs)
        ok = acs

    End Sub 'RobObDes

    ''' <summary>
    ''' Both late-bound forms of FxFim are attempted, one after the other. The Integer-argument form
    ''' reports whatever value FxFim leaves in its argument, the other reports 1 when it runs
    ''' without error, and ok is the sign of the sum of the two.
    ''' </summary>
    Public Sub RobObTer(ByRef rob, Optional ByRef ok = 0)

        Dim cr1, sr1, sdc As Integer

        Call RobObTer_Cr(rob, cr1)
        Call RobObTer_Sr(rob, sr1)
        sdc = cr1 + sr1
        ok = Math.Sign(sdc)

    End Sub 'RobObTer

    Private Sub RobObTer_Cr(ByRef rob, Optional ByRef ok = 0)

        Dim acs As Integer

        On Error GoTo FimErr

        With rob
            .FxFim(acs)
        End With
        ok = acs

        Exit Sub

FimErr:
        ok = 0

    End Sub 'RobObTer_Cr

    Private Sub RobObTer_Sr(ByRef rob, Optional ByRef ok = 0)

        On Error GoTo FimErr

        ok = 1
        With rob
            .FxFim()
        End With
        Exit Sub
FimErr:
        ok = 0

    End Sub 'RobObTer_Sr

    ''' <summary>
    ''' Assigns org to cop; if that raises, cop becomes Nothing and ok is 0.
    ''' </summary>
    Public Sub RobObCop(ByVal org, ByRef cop, Optional ByRef ok = 0)
        On Error GoTo FimErr
        ok = 1
        cop = Nothing : cop = org
        Exit Sub
FimErr:
        ok = 0
        cop = Nothing
    End Sub

#End Region 'Tratamento de Objetos

#Region "Tratamento de Arrays"
    Public Function ArrInc(ByRef arr, Optional ByVal vj = "")
        Dim oco, ni, mx, f, t As Integer
        ' ArrLimMo fills mx with the lower bound and ni with the upper bound, or 0 for both when
        ' arr is not an array. The array grows by one and vj lands at the new last index, which is
        ' returned. Example: upper bound 2 gives 4 elements, with vj at index 3.
        oco = ArrLimMo(arr, mx, ni) : f = ni + 1 : t = f + 1
        Array.Resize(arr, t)
        arr(f) = vj : ArrInc = f
    End Function

    ''' <summary>
    ''' Resizes arr so its highest index is ndi; Array.Resize keeps the existing elements that still
    ''' fit. Errors are ignored, and ndi is returned.
    ''' </summary>
    Public Function ArrRes(ByRef arr, ByVal ndi) As Object
        On Error Resume Next
        Dim indgs, n As Integer : n = ndi
        indgs = n + 1
        Array.Resize(arr, indgs)
        ArrRes = n : n = 0 : Exit Function
    End Function

    ''' <summary>
    ''' Returns the upper bound of dimension ndi, or of the first dimension when ndi is 0 or less,
    ''' and -1 when the bounds cannot be read, for example when arr is not an array. For the 1-based
    ''' arrays built here, that bound is the element count.
    ''' </summary>
    Public Function ArrDim(ByVal arr, Optional ByVal ndi = 0) As Object
        Dim oco, cdi As Integer
        Dim mnz, mxz As Long
        Call NumCnv(ndi, cdi)
        If cdi > 0 Then
            oco = ArrLimDi(arr, cdi, mnz, mxz)
        Else
            oco = ArrLimMo(arr, mnz, mxz)
        End If
        If oco = 0 Then ArrDim = -1 Else ArrDim = mxz
    End Function

    Public Function ArrLimMo(ByVal arr, ByRef dMin, ByRef dMax) As Object
        On Error GoTo nd_err
        Dim res As Integer = 1
        dMin = LBound(arr) : dMax = UBound(arr)
        ArrLimMo = res : Exit Function
nd_err:
        dMin = 0 : dMax = 0 : res = 0
        ArrLimMo = res
        Exit Function
    End Function

    Public Function ArrLimDi(ByVal arr, ByVal nd, ByRef dMin, ByRef dMax) As Object
        On Error GoTo nd_err
        Dim res, ndi As Integer
        Call NumCnv(nd, ndi)
        res = 1
        dMin = LBound(arr, ndi) : dMax = UBound(arr, ndi)
        ArrLimDi = res : Exit Function
nd_err:
        dMin = 0 : dMax = 0 : res = 0
        ArrLimDi = res
    End Function

    ''' <summary>
    ''' Counts dimensions by reading the bounds of dimensions 1 to 10 until one raises. Gives -1 for
    ''' a non-array and at most 10.
    ''' </summary>
    Public Function ArrNumDim(ByVal arr) As Object
        On Error GoTo nd_err
        Dim dmi, dmx, nnd, num As Integer
        nnd = -1
        For num = 1 To 10
            dmx = UBound(arr, num)
            dmi = LBound(arr, num)
            nnd = num
        Next num
        ArrNumDim = nnd : Exit Function
nd_err:
        ArrNumDim = nnd
    End Function

    ''' <summary>
    ''' Resizes a2 so its upper bound matches a1's and copies every element of a1 from its lower
    ''' bound up. ok and the result are 0 if anything raises.
    ''' </summary>
    Public Function ArrCop(ByVal a1, ByRef a2, Optional ByRef ok = 0) As Object
        Dim dmi, dmx, inx, ip As Integer
        On Error GoTo ArrCop_err : ok = 1
        dmi = LBound(a1) : dmx = UBound(a1)
        inx = ArrRes(a2, dmx)
        For ip = dmi To dmx
            a2(ip) = a1(ip)
        Next
        ArrCop = ok
        Exit Function
ArrCop_err:
        ok = 0
        ArrCop = ok
        Exit Function
    End Function

    ''' <summary>
    ''' An array input is copied from index 0 into a freshly dimensioned arr. Text is split on sep
    ''' and appended through ArrInc from index 1, leaving arr(0) empty; a trailing separator adds no
    ''' element.
    ''' </summary>
    Public Sub ArrSep(ByVal vla, ByRef arr, Optional ByVal sep = ",")
        Dim nda, ni As Integer
        Dim vmp, vlb As String
        vmp = ""
        If VarType(vla) > vbArray Then
            nda = UBound(vla)
            ReDim arr(nda)
            For ni = 0 To nda
                arr(ni) = vla(ni)
            Next
        Else
            nda = 0 : ReDim arr(nda)
            vlb = vla
            Do While vlb <> ""
                Call TxtSep(vlb, sep, vmp)
                nda = ArrInc(arr, vmp)
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Joins elements 1 to UBound of cmp as text with sep; element 0 is skipped. res is first
    ''' dimensioned as an array and then replaced by the joined string. Example: {x, "a", 2} gives
    ''' "a,2".
    ''' </summary>
    Public Sub ArrCmpJun(ByVal cmp, ByRef res, Optional ByVal sep = ",")
        'Array para linha
        On Error Resume Next
        Dim vcm As Object
        Dim vz, vaz As String
        Dim inx, nda As Integer
        Dim pt As String = TxtCv(sep)
        nda = UBound(cmp)
        ReDim res(nda) : vaz = ""
        For inx = 1 To nda
            vcm = cmp(inx) : vz = "" : vz = TxtCv(vcm)
            If inx = 1 Then vaz = vz Else vaz = vaz & pt & vz
        Next
        res = vaz
    End Sub

    ''' <summary>
    ''' Flattens the arguments into ar from index 1. Array arguments contribute their elements
    ''' 1..UBound, skipping element 0, and scalars are appended as they are. Example: (5, {_, "a",
    ''' "b"}) gives ar(1)=5, ar(2)="a", ar(3)="b" and returns 3. Any error returns -1.
    ''' </summary>
    Public Function ParArrayCnvArr(ByVal pa, ByRef ar) As Object
        On Error GoTo FimErrArr
        Dim soi, nda, ni, tt As Integer
        Dim nx, inx As Long
        Dim pvl As Object
        Dim obz As Object
        Dim ok As Long
        ' ar starts as a single empty element, so the first ArrInc writes index 1.
        soi = ArrRes(ar, 0)
        nda = UBound(pa)
        For ni = 0 To nda
            tt = VarType(pa(ni))
            If tt > vbArray Then
                nx = ArrDim(pa(ni))
                For inx = 1 To nx
                    pvl = pa(ni)(inx)
                    ok = ArrInc(ar, pvl)
                Next
            Else
                pvl = pa(ni)
                ok = ArrInc(ar, pvl)
            End If
        Next
        ParArrayCnvArr = ArrDim(ar) : Exit Function
FimErrArr:
        Call VarSai(-1, obz)
        ParArrayCnvArr = -1
    End Function

#End Region 'Tratamento de Arrays

#Region "Gera Identificador Global (GUID)"

    ''' <summary>
    ''' Creates a new GUID as uppercase text. The default "#" formats it with dashes and braces; any
    ''' other aspect code is passed to GuidAsp.
    ''' </summary>
    Public Function GuidGer(Optional ByVal asp = "#")
        Dim md, txt, txa As String
        txt = System.Guid.NewGuid().ToString()
        txt = TxtAjc(txt) : txa = TxtAjc(asp)
        Select Case txa
            Case "#"
                md = GuidAsp("ST", txt)     ' Valor Padrao
            Case Else
                md = GuidAsp(asp, txt)
        End Select
        GuidGer = md
    End Function

    ''' <summary>
    ''' Returns a new GUID with dashes and without braces.
    ''' </summary>
    Public Function GuidOli() As String
        Dim md As String
        md = GuidGer("-") : GuidOli = md
    End Function

    ''' <summary>
    ''' Normalises any GUID text to the bare 32 characters and then reformats it. "ST"/"TS" adds
    ''' dashes and braces, "S"/"-" dashes only, "T" braces only, and any other code keeps the bare
    ''' form. Input that does not leave exactly 32 characters yields "".
    ''' </summary>
    Public Function GuidAsp(ByVal asp, ByVal vop) As String
        Dim md, tx1, vtx As String
        vtx = "" : Call TxtCnv(vop, vtx)
        tx1 = Guid_AspEli(vtx)
        md = TxtAjc(asp)      'Analise do Aspecto e Montagem
        '
        '                   {AAAAAAAA-AAAA-AAAA-AAAA-AAAAAAAAAAAA}
        '
        Select Case md
            Case "ST", "TS"                 ' Com separadores e colchetes {}
                GuidAsp = Guid_AspIns("{-}", tx1)
            Case "S", "-"                   ' Com separadores
                GuidAsp = Guid_AspIns("-", tx1)
            Case "T"                            ' Total, com colchetes {}
                GuidAsp = Guid_AspIns("{}", tx1)
            Case Else                       ' Sem separadores nem colchetes
                GuidAsp = tx1
        End Select
    End Function

    Private Function Guid_AspEli(ByVal vtx As String)
        Dim nd As Integer
        Dim txr As String
        txr = TxtCarEli(0, vtx, "{-}") : nd = Len(txr)
        ' TxtCarEli mode 0 removes every "{", "-" and "}" character, so any formatting is
        ' accepted; other lengths are rejected as empty text.
        If nd <> 32 Then txr = "" 'Valor Invalido
        Guid_AspEli = txr
    End Function

    Private Function Guid_AspIns(ByVal asp As String, ByVal vtx As String)
        Dim pos2, nda, pos1 As Integer
        Dim vsp, sp1, sp2, sp3, sp4, sp5 As String
        nda = Len(vtx) : If nda <> 32 Then Guid_AspIns = "" : Exit Function
        ' Math.Sign turns the InStr positions into 0 or 1: a "-" anywhere in asp inserts dashes in
        ' the 8-4-4-4-12 grouping, and either brace wraps the result in braces.
        pos2 = Math.Sign(InStr(asp, "{") + InStr(asp, "}")) : pos1 = Math.Sign(InStr(asp, "-"))
        vsp = vtx
        If pos1 Then
            sp1 = Mid(vsp, 1, 8)
            sp2 = Mid(vsp, 9, 4)
            sp3 = Mid(vsp, 13, 4)
            sp4 = Mid(vsp, 17, 4)
            sp5 = Mid(vsp, 21, 12)
            vsp = sp1 & "-" & sp2 & "-" & sp3 & "-" & sp4 & "-" & sp5
        End If

        If pos2 Then vsp = "{" & vsp & "}"
        Guid_AspIns = vsp
    End Function

#End Region 'Gera Identificador Global (GUID)
#Region "Estruturas Definidas Formato Exclusivo do Sistema"

        ''' <summary>
        ''' cmpCmp is a dynamic array field, so it is Nothing in a new instance until code
        ''' dimensions it.
        ''' </summary>
        Structure TypeFicCmp
            '   Este type é usado por Fatos e Eventos para apresentar os parâmetros
            '   usados na definição dos campos do Fato
            Dim dfi As String 'Domínio do Ficheiro - c_co_dfi
            Dim usaUnc As Integer 'Usado como Único ou Chave
            Dim usaSep As String 'Usado como Separadores
            Dim cmpCmp() As String 'Campos
            Dim cmpDrv As String 'Nome do Driver Nativo
            Dim cmpDba As String 'Nome da Tabela / Coleção
            Dim cmpNfi As String 'Nome físico do Ficheiro
            Dim cmpNom As String 'Nome do Ficheiro
            Dim cmpExt As String 'Extensão do Ficheiro
            Dim cmpTip As String 'Tipo de Acesso
        End Structure
#End Region
End Module
