' Handles file paths and keeps one file open at a time, passing results back through ByRef
' arguments. Paths are split into drive, folder, name and extension and rebuilt from them. The
' drive separator is ":". The folder separator can be registered with SepDirReg, and each call
' picks it through SepDirUsa. For file access, RegOpcFic sets the path and then FicAbr opens it
' with a mode code, recording the open kind in usaTip. Txt_Reg, Txt_Ler, Bin_Reg and Bin_Ler work
' on the stream of that kind, and FicFec closes it by the same kind. Results come back in ok as 1
' for success and 0 for failure, with -1 for end of data or nothing open; the error text is left
' in erDes.
Imports System.IO

Public Class GlbFic_Sup

#Region "Decl Var"
    Public DbgInf As String
    Public DbgClsTip As String
    Public DbgClsIde As String
    'Tipicamente estes erros serao trasnferidos para o padrao de erros do modulo que o usando uma vez dentro do suu proprio padrao de erros
    Public erCod
    ''' <summary>
    ''' Receives the error text whenever a file method fails; no method here clears it, so it can
    ''' hold an older failure after a later success.
    ''' </summary>
    Public erDes
#End Region


#Region "Para debugagem"
    Public Function FxIni(Optional ByRef arg = "")
        Return 1
    End Function

    Public Function FxFim(Optional ByRef arg = "")
        Return 1
    End Function


    Public Function DbgFx(ByRef arg)
        ' Appends the current time of day, so "passo" becomes "passo - " followed by the time.
        Dim ret As Object = arg & " - " & TimeOfDay()
        Return ret
    End Function
#End Region

#Region "Variaveis para regsito da proprieade da Classe"
    Private usaFic As String

#Region "Para prencher um pathfile"
    ''' <summary>
    ''' Open kind set by FicAbr: "TX.R" for a text writer, "TX.L" for a text reader, "BIN" for a
    ''' binary stream, or empty. FicFec decides what to close from it.
    ''' </summary>
    Private usaTip As String = ""
    Private OpcSepDrv As String = ":"
    Private OpcSepDir As String = "\"
#End Region


    ''' <summary>
    ''' Holds the FileStream under the writer or reader in the "O.X", "A.X" and "I.X" modes; the
    ''' other modes don't touch it.
    ''' </summary>
    Private obFic As FileStream
    Private obTxLer As StreamReader
    Private obTxReg As StreamWriter
    Private obBin As Stream
    Private obBinLer As BinaryReader
#End Region

#Region "Registo da classe"
    ''' <summary>
    ''' Must run before FicAbr, which opens whatever path usaFic holds.
    ''' </summary>
    Public Sub RegOpcFic(ByVal fic)
        usaFic = GlbCom.TxtCv(fic)
    End Sub
#End Region

#Region "Acesso a Path"
    ''' <summary>
    ''' Joins base dba and addition adi with a single separator between them. The base loses a
    ''' trailing separator and the addition a leading one before GlbCom.TxtJun puts them together,
    ''' so "C:\Dados\" and "\rel" don't produce a doubled separator. The result is both returned and
    ''' passed out in dfi.
    ''' </summary>
    Public Function Path(ByRef dba, ByRef adi, Optional ByRef dfi = "", Optional ByRef sep = "") As Object
        Dim pth As String
        Dim sdi As String
        Dim adiAjt, dbaAjt As String
#Region "Ver se o separador de dirrore e usado"
        sdi = SepDirUsa(sep)
#End Region
#Region "Prmeir jutar o adicional"
        dbaAjt = SepDirAjt("D-", dba, sdi)
        adiAjt = SepDirAjt("E-", adi, sdi)
#End Region
#Region "Adiciona a base"
        pth = GlbCom.TxtJun("SEP", sdi, dbaAjt, adiAjt)
#End Region
#Region "Segudno remover as redundancias, para evitar problemas de confuzao"
        ' Removes one trailing separator from the joined result; a bare drive gets its separator
        ' back just below.
        pth = SepDirAjt("D-", pth, sdi)
#End Region
#Region "Caso seja so com drive deixa o separador"
        ' "C:" becomes "C:\", because "C:" alone names the drive's current folder rather than its
        ' root.
        If Len(pth) = 2 Then
            If Mid(pth, 2) = OpcSepDrv Then
                pth = pth & sdi
            End If
        End If
#End Region
#Region "Para por finalmente ficha"
        GlbCom.VarSai(pth, dfi, "")
#End Region
        Return pth
    End Function

    ''' <summary>
    ''' The first element is the separator to use (empty picks the registered one); the later
    ''' elements are the parts, joined in order through Path.
    ''' </summary>
    Public Function PathGer(ByVal ParamArray arg()) As Object
        Return PathSdi(arg)
    End Function

    Public Function PathSdi(ByVal arg) As Object
        Dim dir As String
        Dim fim As Integer
        Dim dba As String
        Dim lgr As String = ""
        Dim sdi, dirOne As String
        Dim idx As Integer
#Region "Par ver quantas pastas a decorrer"
        ' With fewer than two elements, fim is 0 or less, so the loop below doesn't run and the
        ' result is empty.
        fim = UBound(arg)
#End Region
#Region "Armar a variavel resultado"
        If fim > 0 Then
            lgr = arg(0)
        End If
#End Region
#Region "Saber o separador de dirrore a ser usado"
        sdi = SepDirUsa(lgr)
#End Region
#Region "Indradi as pastas uma a uma"
        dba = ""
        For idx = 1 To fim
            ' dirOne keeps the path built so far, because dba is also the output argument of the
            ' same Path call.
            dirOne = dba
            dir = arg(idx)
            Path(dirOne, dir, dba, lgr)
        Next
#End Region
        Return dba
    End Function
#End Region

#Region "Acessos a Separador de Directorio"
    ''' <summary>
    ''' An empty value falls back to "\", so this method never leaves OpcSepDir empty.
    ''' </summary>
    Public Sub SepDirReg(Optional ByRef sep = "\")
        OpcSepDir = sep
        If OpcSepDir = "" Then
            OpcSepDir = "\"
        End If
    End Sub

    Public Sub SepDirCon(ByRef sep)
        GlbCom.VarSai(OpcSepDir, sep, "")
    End Sub

    ''' <summary>
    ''' Returns sep when one is given and the registered separator otherwise, so an empty argument
    ''' anywhere in the class means the class setting.
    ''' </summary>
    Public Function SepDirUsa(Optional ByVal sep = "")
#Region "SepDirUsa"

#Region "Se recebe vazio e porque quer do gerir"
        If sep = "" Then
#Region "Ver se esta reistado "
            If OpcSepDir = "" Then
                SepDirReg("")
            End If
#End Region
            Return OpcSepDir
        Else
            Return sep
        End If
#End Region
#End Region
    End Function

    ''' <summary>
    ''' Applies the comma list of codes in mo to a copy of vla and returns the copy. "E+"/"E-" add
    ''' or remove a separator at the left end, "D+"/"D-" at the right end, and unknown codes are
    ''' passed over. Each "-" removes one character only: "D-" on "C:\Dados\\" gives "C:\Dados\",
    ''' and "D-,E-" on "\a\" gives "a".
    ''' </summary>
    Public Function SepDirAjt(ByRef mo, ByRef vla, Optional ByVal sep = "")
        Dim Tm, cple As String
        Dim maxAnt, remFim As Integer
        Dim Nr, sdi, lst As String
        Dim flg As String = ""

        sdi = SepDirUsa(sep)
        Nr = vla
        lst = mo
        While (lst <> "")
            ' The loop ends only when this call has emptied lst.
            GlbCom.TxtSep(lst, ",", flg, 0)
            cple = GlbCom.TxtAjc(flg)

            Select Case cple
                Case "E+"
                    ' On an empty Nr, Left gives "", which differs from the separator, so "E+"
                    ' turns "" into the separator alone.
                    Tm = Left(Nr, 1)
                    If (Tm <> sdi) Then
                        Nr = sdi + Nr
                    End If
                Case "E-"
                    Tm = Left(Nr, 1)
                    If (Tm = sdi) Then
                        Nr = Mid(Nr, 2)
                    End If
                Case "D+"
                    Tm = Right(Nr, 1)
                    If (Tm <> sdi) Then
                        Nr = Nr + sdi
                    End If
                Case "D-"
                    Tm = Right(Nr, 1)
                    If (Tm = sdi) Then
                        maxAnt = Len(Nr)
                        remFim = maxAnt - 1
                        Nr = Left(Nr, remFim)
                    End If
            End Select
        End While
        Return Nr
    End Function
#End Region

#Region "Acessos a Drv path and file"
    ''' <summary>
    ''' Returns 1 when dfi starts with two backslashes, else 0; the test uses "\" whatever separator
    ''' is registered.
    ''' </summary>
    Public Function UncUsa(ByRef dfi) As Object
        Dim sl2 As String
        sl2 = Left(dfi, 2)
        If sl2 = "\\" Then
            Return 1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Splits off the drive, first at the drive separator through GlbCom.TxtSepExe, then, for a UNC
    ''' path, by treating "\\host\share" as the drive.
    ''' </summary>
    Public Function DrvSep(ByRef dfi, Optional ByRef drv = "", Optional ByRef sfi = "") As Object
#Region "A partida acasmala drive do nome"
        GlbCom.TxtSepExe("N", dfi, OpcSepDrv, drv, sfi)
#End Region

        Dim ps1 As Integer
        Dim ps2 As Integer
        Dim sl2 As String
#Region "Ver se e unc"
        sl2 = Left(dfi, 2)
#End Region
#Region "Se for unc relocaliza tratando directorio de host como drive tal qual como a lecao da microsoft de usa a barra"
        If sl2 = "\\" Then
            ' ps1 is the backslash after the host and ps2 the one after the share. For
            ' "\\srv\dados\a\b.txt", ps1 = 6 and ps2 = 12, giving drv "\\srv\dados" and sfi
            ' "a\b.txt".
            ps1 = InStr(3, dfi, "\")
            ps2 = InStr(ps1 + 1, dfi, "\")
            ' Host and share with nothing after them ("\\srv\dados") are all drive.
            If ps2 = 0 Then ps2 = Len(dfi) + 1
            drv = Left(dfi, ps2 - 1)
            sfi = Mid(dfi, ps2 + 1)
        End If
#End Region
        Return drv

    End Function
    ''' <summary>
    ''' "C" and "\x" give "C:\x"; an empty drive returns sfi alone.
    ''' </summary>
    Public Function DrvJun(ByRef drv, ByRef sfi, Optional ByRef ddu = "") As Object
        If drv <> "" Then
            ddu = drv + OpcSepDrv + sfi
        Else
            ddu = sfi
        End If
        Return ddu
    End Function
    ''' <summary>
    ''' "C" gives "C:"; a UNC host and share is kept as it is.
    ''' </summary>
    Public Function DrvAjt(ByRef ltr, Optional ByRef drv = "") As Object
        Dim sl2 As String
        sl2 = Left(ltr, 2)
        If sl2 = "\\" Then
            drv = ltr
        Else
            drv = ltr + OpcSepDrv
        End If
        Return drv
    End Function

#End Region

#Region "Acessso a nome, prefixo e extensao"
    ''' <summary>
    ''' "rel.txt" with ext "csv" gives "rel.csv", and an empty ext gives "rel". esp goes through
    ''' CInt, so it must be numeric.
    ''' </summary>
    Public Function ExtAjt(ByRef fic, ByRef ext, Optional ByRef ajt = "", Optional ByRef esp = 1)
#Region "Separa a extensao"
        Dim ext2 As String
        Dim nom As String = ""
        ext2 = ""

        Dim espNum As Integer = CInt(esp)
        NomExtSep(fic, nom, ext2, espNum)
#End Region
#Region "a realmente juntala"
        NomExtJun(nom, ext, ajt)
#End Region
        Return ajt
    End Function
    ''' <summary>
    ''' The position is where NomExtSep splits: the name lies to its left and the extension to its
    ''' right. A position below 2 counts as no extension and becomes Len(fic) + 1. NomExtSep then
    ''' keeps the whole text as the name, and Mid past the end gives an empty extension.
    ''' </summary>
    Public Function ExtPos(ByRef fic, Optional ByVal esp = 1, Optional ByRef pse = 0)
        Dim pp, pos As Integer
        Dim sep As String = "."
        GlbCom.TxtSepPos("R", fic, sep, pos)        'como elsepos conta a posicao do primeiro caracter como 0, nao como 1 a direita dele ira ficar a posicao seguinte do caracter o que justifica o teste abaixo

        If pos < 2 Then
            pos = 0
        End If

        If pos = 0 Then
            If esp = 1 Then
                pp = InStr(fic, " ")
            End If
        End If

        If pos = 0 Then
            pos = Len(fic) + 1
        End If
        pse = pos
        Return pse
    End Function

    ''' <summary>
    ''' Fills cmp with the parts of dfi. The drive comes from DrvSep. The folder and full name come
    ''' from DirNomSep run on the whole dfi, so cmpDba still begins with the drive
    ''' ("C:\Dados\rel.txt" gives cmpDba "C:\Dados" and cmpNfi "rel.txt"). Name and extension come
    ''' from NomExtSep.
    ''' </summary>
    Friend Sub CmpSep(ByRef dfi As Object, ByRef cmp As GlbCom.TypeFicCmp, Optional ByRef sep As Object = "")
#Region "Separa nomes"
        Dim dba As String
        Dim drv As String = ""
        Dim ext, ntfi, nom As String
        Dim sep2 As String = ""
#End Region
        dba = ""
        ntfi = ""
        nom = ""
        ext = ""
        ' Only recorded in cmp.usaSep; DirNomSep uses the registered separator.
        Dim sdi As String = SepDirUsa(sep)

#Region "Separar drive"
        DrvSep(dfi, drv, sep2)
#End Region
#Region "Separa directorios"
        DirNomSep(dfi, dba, ntfi)
#End Region

        NomExtSep(ntfi, nom, ext, 1)

#Region "Fazer uma estructura de memoria"
        cmp.dfi = GlbCom.TxtCv(dfi)
        cmp.usaUnc = UncUsa(dfi)
        cmp.usaSep = sdi
        ' Leaves cmpCmp as a one-element array.
        ReDim cmp.cmpCmp(0)
        cmp.cmpDrv = drv
        cmp.cmpDba = dba
        cmp.cmpNfi = ntfi
        cmp.cmpNom = nom
        cmp.cmpExt = ext
        cmp.cmpTip = GlbCom.TxtAjc(cmp.cmpExt)
#End Region
    End Sub

    ''' <summary>
    ''' Splits fic at its last separator or "]". With neither present, dba is left as the caller
    ''' passed it and nom is all of fic.
    ''' </summary>
    Public Sub DirNomSep(ByRef fic, ByRef dba, ByRef nom)
#Region "Separa nome pasta"
        Dim chr As String
        Dim dre As String
        Dim ren As String
        Dim ptr1 As Integer = 0
        Dim Lrg As Integer
        Dim pr2 As Integer
        Dim ptr3 As Integer = 0

        Dim sdi As String
#End Region
        sdi = SepDirUsa("")
        dre = sdi & "]"

#Region "Descobre separado directorio mais a esquerda"
        ptr1 = Len(fic)
        While ptr1 >= 1
            chr = Mid(fic, ptr1, 1)
            ' ptr3 is 1 for the separator and 2 for "]", since dre holds them in that order.
            ptr3 = InStr(dre, chr)
            If (ptr3 <> 0) Then
                Exit While
            End If
            ptr1 = ptr1 - 1
        End While

#End Region

        ' A separator is dropped from dba but a "]" is kept: "C:\Dados\rel.txt" gives "C:\Dados",
        ' while "x]rel" gives "x]".
        If ptr3 = 1 Then
            Lrg = ptr1 - 1
        Else
            Lrg = ptr1
        End If


        If ptr1 <> 0 Then
            pr2 = ptr1 + 1
            dba = Left(fic, Lrg)
            nom = Mid(fic, pr2)
        Else
            ren = ""
            nom = fic
        End If
#Region "no final desrturcao tem que ver se como no caso da drive o separo de directorio esta sobre pronto a rais como ultimo"
        ' "\rel.txt" would leave dba empty, so the root separator is put back. "C:\rel.txt" still
        ' gives "C:", since its separator is at position 3.
        If ptr1 = 1 And ptr3 = 1 Then
            dba = sdi
        End If
#End Region

    End Sub

    ''' <summary>
    ''' Both parts are trimmed, so spaces around the name and the extension are dropped.
    ''' </summary>
    Public Sub NomExtSep(ByRef fic, ByRef nom, ByRef ext, Optional ByRef esp = 1)
        Dim ptr As Integer
        Dim ren As String
        Dim fic2 As String

        ExtPos(fic, esp, ptr)
        If ptr > 0 Then
            fic2 = Left(fic, ptr - 1)
            ren = Mid(fic, ptr + 1)
            nom = Trim(fic2)
            ext = Trim(ren)
        Else
            nom = Trim(fic)
            ext = ""
        End If
    End Sub

    ''' <summary>
    ''' An empty ext gives nom without a trailing dot.
    ''' </summary>
    Public Function NomExtJun(ByRef nom, ByRef ext, ByRef fic)
#Region "Juntala extensao"
        If ext <> "" Then
            fic = nom + "." + ext
        Else
            fic = nom
        End If
#End Region
        Return fic
    End Function
#End Region

#Region "Acesso a ficheros"
    ''' <summary>
    ''' Opens usaFic in the mode named by mo. ok gets 1 when a stream was opened and 0 for an
    ''' unknown mode or an error. The return value is 0 unless an error occurred, when it is
    ''' Err.Number. Close with FicFec before opening again: usaTip is cleared here, so FicFec could
    ''' no longer reach the earlier stream.
    ''' </summary>
    Public Function FicAbr(ByVal mo, Optional ByRef ok = 0) As Object
        On Error GoTo erAuto
        Dim lgr As String
        Dim okFec As Integer
        Dim ls As Integer

#Region "Costas"
        ls = 1
        usaTip = ""
#End Region

        lgr = GlbCom.TxtAjc(mo)
#Region "Bifurcacoes"
        Select Case lgr
            Case "O"    '0 = output e depoix destruir o que haja
                obTxReg = File.CreateText(usaFic)
                usaTip = "TX.R"
            ' The ".X" modes open with FileShare.None, so no other handle can open the file while
            ' this one is open.
            Case "O.X"
                obFic = New FileStream(usaFic, FileMode.Create, FileAccess.Write, FileShare.None)
                obTxReg = New StreamWriter(obFic)
                usaTip = "TX.R"
            Case "A"        'A = append e portanto, acrescentar no fim do existente
                obTxReg = File.AppendText(usaFic)
                usaTip = "TX.R"
            Case "A.X"
                obFic = New FileStream(usaFic, FileMode.Append, FileAccess.Write, FileShare.None)
                obTxReg = New StreamWriter(obFic)
                usaTip = "TX.R"
            Case "I"
                obTxLer = File.OpenText(usaFic)
                usaTip = "TX.L"
            Case "I.X"
                obFic = File.Open(usaFic, FileMode.Open, FileAccess.Read, FileShare.None)
                obTxLer = New StreamReader(obFic)
                usaTip = "TX.L"
            Case "B"
                ' Reads and writes, creates the file if it is missing and keeps existing contents,
                ' while other handles may still read and write.
                obBin = File.Open(usaFic, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                usaTip = "BIN"
            Case "B.X"
                obBin = File.Open(usaFic, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                usaTip = "BIN"
            Case Else
                ls = 0
        End Select
#End Region

        GlbCom.VarSai(ls, ok, "")
        Return 0
erAuto:
        Dim crA As Object = Err.Number
        erDes = Err.Description
        ls = 0
        ' usaTip is set only after the open call returns, so this close acts only on a kind
        ' recorded by then.
        FicFec(okFec)
        GlbCom.VarSai(ls, ok, "")
        Return crA
    End Function


    ''' <summary>
    ''' Writers are flushed before closing. ok is -1 when no open kind is recorded, and 0 when the
    ''' flush or close fails with an IOException (a full disk), with its text in erDes.
    ''' </summary>
    Public Sub FicFec(Optional ByRef ok = 0)
#Region "Fecha o ficheros"
        ' Resume Next lets Close still run after a failed Flush. Exceptions other than IOException
        ' are passed over and still leave ok at 1.
        On Error Resume Next

        Dim ls = 1
#Region "Bifurcar dependendo que tipo de ficheros se esta fechando"
        Select Case usaTip
            Case "TX.L"
                obTxLer.Close()
            Case "TX.R"
                obTxReg.Flush()
                ' In the ".X" modes, closing the writer also closes the FileStream under it.
                obTxReg.Close()
            Case "BIN"
                obBin.Flush()
                obBin.Close()
            Case Else
                ls = -1
        End Select
        If TypeOf Err.GetException() Is IOException Then ls = 0 : erDes = Err.Description
#End Region
#End Region

        GlbCom.VarSai(ls, ok, "")

    End Sub

    ''' <summary>
    ''' Closes any object with a Close method through late binding and sets the caller's reference
    ''' to Nothing. Only an IOException is caught; it sets ok to 0 and is shown through
    ''' GlbCom.MsgUtzInf.
    ''' </summary>
    Private Sub FicFec_Exe(ByRef ob, Optional ByRef ok = 0)
        Dim ls As Object
        Try
            ob.Close()
            ob = Nothing
            ok = 1
        Catch eX As IOException
            ok = 0
            ls = Err.Number
            GlbCom.MsgUtzInf("Erro", eX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlocks bytes 0 to Length of ob through late binding, so ob must offer Length and Unlock as
    ''' a FileStream does.
    ''' </summary>
    Private Sub FicUlk_Exe(ByRef ob, Optional ByRef ok = 0)
        Dim ls As Object
        Dim lstA As Long = 0
        Dim lstB As Long = 0

        Try
            lstB = ob.Length
            ob.Unlock(lstA, lstB)
            ok = 1
        Catch eX As IOException
            ok = 0
            ls = Err.Number
            GlbCom.MsgUtzInf("Erro", eX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' "LTX" writes vlr with a line end, "CMP" without one, and "SLI" writes an empty line. ok is 0
    ''' for an unknown code or any error, such as no writer being open.
    ''' </summary>
    Public Sub Txt_Reg(ByRef mo, ByRef vlr, Optional ByRef ok = 0)
        On Error GoTo erAuto_Txt_Reg
        Dim txt As String
        Dim ls As Integer
        ls = 1
#Region "costas"
        txt = GlbCom.TxtAjc(mo)
        Select Case txt
            Case "LTX"
                obTxReg.WriteLine(vlr)
            Case "CMP"
                obTxReg.Write(vlr)
            Case "SLI"
                obTxReg.WriteLine("")
            Case Else
                ls = 0
        End Select
#End Region
        GlbCom.VarSai(ls, ok, "")
        Return
erAuto_Txt_Reg:
        Dim crA As Object = Err.Number
        erDes = Err.Description
        ls = 0
        GlbCom.VarSai(ls, ok, "")
    End Sub

    ''' <summary>
    ''' End of data is tested first and gives ok -1 and an empty vlr whatever the code. After that,
    ''' "LTX" reads a line without its line end and "CMP" reads one character.
    ''' </summary>
    Public Sub Txt_Ler(ByRef mo, ByRef vlr, Optional ByRef ok = 0)
        On Error GoTo erAuto_Txt_Ler
        Dim txt As String
        Dim ls As Integer
        Dim vlrR As String = ""
        If obTxLer.Peek = -1 Then
            ls = -1
            GlbCom.VarSai(vlrR, vlr, "")
            GlbCom.VarSai(ls, ok, "")
            Return
        End If
        ls = 1
#Region "costas"
        txt = GlbCom.TxtAjc(mo)
        Select Case txt
            Case "LTX"
                vlrR = obTxLer.ReadLine()
            Case "CMP"
                ' Read() returns the next character's code; ChrW gives that character back.
                vlrR = ChrW(obTxLer.Read())
            Case Else
                ls = 0
        End Select
#End Region
        GlbCom.VarSai(vlrR, vlr, "")
        GlbCom.VarSai(ls, ok, "")
        Return
erAuto_Txt_Ler:
        Dim crA As Object = Err.Number
        erDes = Err.Description
        ls = 0
        GlbCom.VarSai(vlrR, vlr, "")
        GlbCom.VarSai(ls, ok, "")
    End Sub

    ''' <summary>
    ''' ASCIIEncoding turns characters outside 0 to 127 into "?", so only ASCII text is written byte
    ''' for byte.
    ''' </summary>
    Public Sub Bin_Reg(ByRef pob As Object, ByRef vtx As String, Optional ByRef ok As Object = 0)
        Dim by() As Byte
#Region "Preparar buffer"
        Dim bEnc As New System.Text.ASCIIEncoding
        by = bEnc.GetBytes(vtx)
#End Region
        Bin_Reg(pob, by, ok)
    End Sub
    ''' <summary>
    ''' A negative pob writes at the current position, right after the last read or write. Otherwise
    ''' the stream first seeks to that offset from the start: pob = 100 overwrites from byte 100,
    ''' and an offset past the end grows the file.
    ''' </summary>
    Public Sub Bin_Reg(ByRef pob As Object, ByRef by() As Byte, Optional ByRef ok As Object = 0)
        Dim pos As Long
        On Error GoTo Bin_Reg_Err

        Dim lb As Long
        Dim ofb As Integer = 0
        Dim ns As Integer = 1
        ' A 5-element array has UBound 4, giving lb = 5.
        lb = UBound(by) + 1

        GlbCom.NumCnv(pob, pos, 0)
        ' The sign test is on pob itself; pos is the number GlbCom.NumCnv produced from it for
        ' Seek.
        If pob < 0 Then
            obBin.Write(by, ofb, lb)
        Else
            obBin.Seek(pos, SeekOrigin.Begin)
            obBin.Write(by, ofb, lb)
        End If


        GlbCom.VarSai(ns, ok, "")
        Return
Bin_Reg_Err:
        Dim crA As Object = Err.Number
        erDes = Err.Description
        ns = 0
        GlbCom.VarSai(ns, ok, "")
        Return
    End Sub
    ''' <summary>
    ''' The whole buffer is decoded, so after a short read (ok -1) the unfilled bytes stay 0 and
    ''' come out as NUL characters.
    ''' </summary>
    Public Sub Bin_Ler(ByRef pob As Object, ByVal nby As Object, ByRef vtx As String, Optional ByRef ok As Object = 0)
        Dim by() As Byte
        Dim bEnc As New System.Text.ASCIIEncoding
#Region "Uso seja custo reservar permanentemente o buffer sera mais efciente de forma qual nao reservar e tanto faz na onda de uma coisa ou outra"
        ReDim by(0)
        PrpBuf(nby, by)
#End Region
        Bin_Ler(pob, by, ok)
        vtx = bEnc.GetString(by)
    End Sub
    ''' <summary>
    ''' pob chooses the position as in Bin_Reg. ok is 1 for a full buffer, -1 when the single Read
    ''' returns fewer bytes (as at end of file), and 0 on an error.
    ''' </summary>
    Public Sub Bin_Ler(ByRef pob As Object, ByRef by() As Byte, Optional ByRef ok As Object = 0)
        Dim pos As Long
        On Error GoTo Bin_Ler_Err

        Dim lb As Long
        Dim res As Long
        Dim ofb As Integer
        Dim ns As Integer

        Dim sgu As String = ""

        res = 0
        ofb = 0

        lb = UBound(by) + 1
        GlbCom.NumCnv(pob, pos, 0)
        ns = 1

        If pob < 0 Then
            res = obBin.Read(by, ofb, lb)
        Else
            obBin.Seek(pos, SeekOrigin.Begin)
            res = obBin.Read(by, ofb, lb)
        End If

        If res <> lb Then
            ns = -1
        End If
        GlbCom.VarSai(ns, ok, "")
        Return
Bin_Ler_Err:
        Dim crA As Object = Err.Number
        erDes = Err.Description
        ns = 0
        GlbCom.VarSai(ns, ok, "")
        Return
    End Sub

    ''' <summary>
    ''' nby = 10 gives by(9), which holds 10 bytes; nby = 0 gives ReDim by(-1), an empty array.
    ''' </summary>
    Private Sub PrpBuf(ByRef nby As Object, ByRef by() As Byte)
        Dim lb, lgr As Long

        GlbCom.NumCnv(nby, lgr, 0)
        lb = lgr - 1
        ReDim by(lb)
    End Sub

    ''' <summary>
    ''' Unlocks all of obFic and reports the outcome on the console.
    ''' </summary>
    Private Sub x_FicUlk(Optional ByRef ok = 0)
        Dim lstA As Long
        Dim lstB As Long
        Try
            lstA = 0
            lstB = obFic.Length
            obFic.Unlock(lstA, lstB)
            Console.WriteLine("The specified part of file has been unlocked.")
        Catch eX As IOException
            Console.WriteLine("{0}: The specified part of file is not locked by the current process.", eX.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Appends "Ciclo: " followed by idx to a fixed log file, which is opened exclusively and
    ''' closed again on every call.
    ''' </summary>
    Private Sub x_RegFic_Exe(ByVal idx)
        Dim fileStream1 As New FileStream("C:\Tmp\Registar.txt", FileMode.Append, FileAccess.Write, FileShare.None)
        Dim streamWriter1 As New StreamWriter(fileStream1)
        Dim lin As String = "Ciclo: " & idx
        streamWriter1.WriteLine(lin)
        streamWriter1.Flush()
        streamWriter1.Close()
    End Sub

#End Region
End Class
