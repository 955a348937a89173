''' <summary>
''' Exercises the GlbFic_Sup helpers and the shared GlbCom file routines as xUnit facts: first pure
''' path-string splitting and joining, then real files under a per-class temp folder. The file facts
''' follow a fixed call order: RegOpcFic names the file, FicAbr opens it in a mode, record or byte
''' calls work on that open file, and FicFec closes it. Results come back through ByRef Object
''' arguments, where 1 is success, 0 is failure and -1 is end of data or nothing to close. A failed
''' write surfaces through FicFec and erDes.
''' </summary>
Public Class GlbFicTests

    ''' <summary>
    ''' Temp folder shared by every file fact in this class, so file names must differ between
    ''' facts.
    ''' </summary>
    Private Shared ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "SigAppFx.GlbFicTests")

    ''' <summary>
    ''' Returns a path in Pasta after deleting any file left by an earlier run, so each fact starts
    ''' with the file absent; File.Delete does not throw when the file is missing.
    ''' </summary>
    Private Shared Function Ficheiro(ByVal nome As String) As String
        Directory.CreateDirectory(Pasta)
        Dim fic As String = Path.Combine(Pasta, nome)
        File.Delete(fic)
        Return fic
    End Function

    <Fact>
    Sub J12_ExtAjt_troca_a_extensao()
        Dim f As New GlbFic_Sup
        Assert.Equal("rel.csv", f.ExtAjt("rel.txt", "csv"))
        Assert.Equal("LEIAME.csv", f.ExtAjt("LEIAME", "csv"))
        ' An empty extension drops the old one along with its dot.
        Assert.Equal("rel", f.ExtAjt("rel.txt", ""))
        ' With no dot, the position is one past the last character: "LEIAME" has 6 characters,
        ' giving 7.
        Assert.Equal(7, f.ExtPos("LEIAME"))
        Dim nom As Object = "", ext As Object = ""
        ' A name that starts with a dot is kept whole as the name, with an empty extension.
        f.NomExtSep(".perfil", nom, ext)
        Assert.Equal(".perfil|", nom & "|" & ext)
    End Sub

    <Fact>
    Sub J12_Path_junta_com_um_separador()
        Dim f As New GlbFic_Sup
        Dim dfi As Object = ""
        ' Separators on both sides of the join collapse to one, and the third argument receives
        ' the same joined path.
        Assert.Equal("C:\dados\rel.txt", f.Path("C:\dados\", "\rel.txt", dfi))
        Assert.Equal("C:\dados\rel.txt", dfi)
        Assert.Equal("C:\", f.Path("C:", ""))
        Assert.Equal("dados", f.Path("", "dados\"))
        ' The first argument is the separator and the rest are parts; doubled separators between
        ' parts collapse, and with no parts the result is empty.
        Assert.Equal("C:\dados\2026\rel", f.PathGer("\", "C:", "dados\", "\2026", "rel"))
        Assert.Equal("", f.PathGer("\"))
        ' Registers "/" as the default separator for later Path calls on this instance, as
        ' SepDirCon reads back.
        f.SepDirReg("/")
        Dim sep As Object = ""
        f.SepDirCon(sep)
        Assert.Equal("/", sep)
        Assert.Equal("/srv/dados", f.Path("/srv/", "/dados"))
        ' An explicit fourth argument overrides the registered separator for that call only.
        Assert.Equal("a\b", f.Path("a", "b", , "\"))
        ' Registering an empty separator restores "\" as the default.
        f.SepDirReg("")
        Assert.Equal("a\b", f.Path("a", "b"))
        Assert.Equal("/x/", f.SepDirAjt("E+,D+", "x", "/"))
        Assert.Equal("x\", f.SepDirAjt("e-,D-", "\x\\"))
    End Sub

    <Fact>
    Sub J12_drives_e_UNC()
        Dim f As New GlbFic_Sup
        Dim drv As Object = "", sfi As Object = ""
        ' For a UNC path the drive is the whole \\server\share root, and the rest has no leading
        ' separator.
        Assert.Equal("\\srv\dados", f.DrvSep("\\srv\dados\a.txt", drv, sfi))
        Assert.Equal("a.txt", sfi)
        f.DrvSep("\\srv\dados", drv, sfi)
        Assert.Equal("\\srv\dados|", drv & "|" & sfi)
        ' For a letter drive the colon is dropped from the drive, and the rest keeps its leading
        ' separator, unlike the UNC case.
        Assert.Equal("C", f.DrvSep("C:\x\a.txt", drv, sfi))
        Assert.Equal("\x\a.txt", sfi)
        f.DrvSep("x\a.txt", drv, sfi)
        Assert.Equal("|x\a.txt", drv & "|" & sfi)
        Assert.Equal(1, f.UncUsa("\\srv\x"))
        Assert.Equal(0, f.UncUsa("C:\x"))
        ' DrvJun puts the colon back after a letter, and an empty drive leaves the path unchanged;
        ' DrvAjt leaves a UNC root as it is.
        Assert.Equal("C:\x", f.DrvJun("C", "\x"))
        Assert.Equal("x", f.DrvJun("", "x"))
        Assert.Equal("C:", f.DrvAjt("C"))
        Assert.Equal("\\srv", f.DrvAjt("\\srv"))
    End Sub

    <Fact>
    Sub J12_DirNomSep_e_CmpSep()
        Dim f As New GlbFic_Sup
        Dim dba As Object = "", nom As Object = ""
        ' Splits at the last separator and drops it from the directory, except at the root, where
        ' "\" itself is the directory.
        f.DirNomSep("C:\Dados\a.txt", dba, nom)
        Assert.Equal("C:\Dados|a.txt", dba & "|" & nom)
        f.DirNomSep("\a.txt", dba, nom)
        Assert.Equal("\|a.txt", dba & "|" & nom)
        ' A bracketed prefix counts as the directory part even with no separator.
        f.DirNomSep("[arq]a.txt", dba, nom)
        Assert.Equal("[arq]|a.txt", dba & "|" & nom)
        Dim cmp As New GlbCom.TypeFicCmp
        ' CmpSep fills every field at once: on a UNC path drive and directory are both the share
        ' root, and the type is the extension in upper case without its dot.
        f.CmpSep("\\srv\dados\rel.txt", cmp)
        Assert.Equal("\\srv\dados", cmp.cmpDrv)
        Assert.Equal("\\srv\dados", cmp.cmpDba)
        Assert.Equal("rel.txt", cmp.cmpNfi)
        Assert.Equal("rel", cmp.cmpNom)
        Assert.Equal("TXT", cmp.cmpTip)
        Assert.Equal(1, cmp.usaUnc)
        Assert.Equal("\", cmp.usaSep)
    End Sub

    <Fact>
    Sub J13_ficheiro_de_texto_escrito_acrescentado_e_lido()
        Dim fic As String = Ficheiro("texto.txt")
        Dim f As New GlbFic_Sup
        Dim ok As Object = 0, v As Object = ""
        ' The path must be registered before FicAbr, which takes only the mode.
        f.RegOpcFic(fic)
        f.FicAbr("o", ok) : Assert.Equal(1, ok)
        ' The expected read-back shows that "CMP" adds text to the current line without ending it
        ' and "SLI" ends it, so "do" and "is" form the single line "dois".
        f.Txt_Reg("LTX", "um", ok) : f.Txt_Reg("CMP", "do", ok) : f.Txt_Reg("CMP", "is", ok) : f.Txt_Reg("SLI", "", ok)
        f.FicFec(ok) : Assert.Equal(1, ok)
        ' "A.X" appends after the three lines already written instead of replacing them.
        f.FicAbr("A.X", ok)
        f.Txt_Reg("LTX", "três", ok) : Assert.Equal(1, ok)
        ' An unknown record kind writes nothing and sets ok to 0.
        f.Txt_Reg("???", "x", ok) : Assert.Equal(0, ok)
        f.FicFec()
        f.FicAbr("I", ok)
        Dim lidas As New List(Of String)
        ' Reads until ok stops being 1; at end of file ok is -1 and v is emptied.
        Do
            f.Txt_Ler("LTX", v, ok)
            If ok <> 1 Then Exit Do
            lidas.Add(v)
        Loop
        Assert.Equal(-1, ok)
        Assert.Equal("", v)
        Assert.Equal({"um", "dois", "três"}, lidas)
        f.FicFec()
        f.FicAbr("I.X", ok)
        ' In mode "I.X", a "CMP" read returns only "u", the first character of the first line.
        f.Txt_Ler("CMP", v, ok)
        Assert.Equal("u", v)
        f.FicFec()
        Dim exi As Object = 0
        GlbCom.FicExi(fic, exi) : Assert.Equal(1, exi)
        GlbCom.FicExi(fic & ".nao", exi) : Assert.Equal(0, exi)
        ' A write that cannot reach the disk (it is full) is not reported as saved.
        f.RegOpcFic("/dev/full")
        f.FicAbr("O", ok) : f.Txt_Reg("LTX", "x", ok)
        ' The failed write is reported on close, not by Txt_Reg, so ok is only checked after
        ' FicFec.
        f.FicFec(ok) : Assert.Equal(0, ok)
        Assert.NotEmpty(f.erDes)
    End Sub

    <Fact>
    Sub J13_FicAbr_modo_desconhecido_e_ficheiro_em_falta()
        Dim f As New GlbFic_Sup
        ' ok starts at 9 so the asserts show that FicAbr overwrites it.
        Dim ok As Object = 9
        f.RegOpcFic(Ficheiro("falta.txt"))
        ' An unknown mode leaves ok at 0 without recording an error description, and FicFec then
        ' gives -1 because nothing is open.
        f.FicAbr("Z", ok)
        Assert.Equal(0, ok)
        Assert.Null(f.erDes)
        f.FicFec(ok)
        Assert.Equal(-1, ok)
        ' Opening a missing file for input returns non-zero, sets ok to 0 and fills erDes.
        Assert.NotEqual(0, f.FicAbr("I", ok))
        Assert.Equal(0, ok)
        Assert.NotEmpty(f.erDes)
    End Sub

    <Fact>
    Sub J13_FicEli_com_padrao()
        Dim a As String = Ficheiro("eli1.tmp"), b As String = Ficheiro("eli2.tmp"), c As String = Ficheiro("eli3.txt")
        File.WriteAllText(a, "a") : File.WriteAllText(b, "b") : File.WriteAllText(c, "c")
        Dim ok As Object = 0
        ' The wildcard deletes only the two .tmp files, returning 0 with ok 1; the .txt file with
        ' the same prefix stays.
        Assert.Equal(0, GlbCom.FicEli(Path.Combine(Pasta, "eli*.tmp"), ok))
        Assert.Equal(1, ok)
        Assert.False(File.Exists(a) Or File.Exists(b))
        Assert.True(File.Exists(c))
        ' Deleting a file that no longer exists returns non-zero with ok 0.
        Assert.NotEqual(0, GlbCom.FicEli(a, ok))
        Assert.Equal(0, ok)
    End Sub

    <Fact>
    Sub J14_ficheiro_binario_escrito_e_lido()
        Dim fic As String = Ficheiro("dados.bin")
        Dim f As New GlbFic_Sup
        Dim ok As Object = 0, txt As String = ""
        f.RegOpcFic(fic)
        f.FicAbr("B", ok) : Assert.Equal(1, ok)
        ' Offsets start at 0; -1 means the current position, so the two bytes land at offsets 6
        ' and 7 after the six written characters.
        f.Bin_Reg(0, "ABCDEF", ok) : Assert.Equal(1, ok)
        f.Bin_Reg(-1, New Byte() {71, 72}, ok)
        ' Writing at offset 1 overwrites two bytes in place, giving "AxyDEFGH" in all.
        f.Bin_Reg(1, "xy", ok)
        f.Bin_Ler(0, 8, txt, ok)
        Assert.Equal("AxyDEFGH", txt)
        Assert.Equal(1, ok)
        ' by(2) holds three bytes, so the read fills offsets 2 to 4, and the -1 read continues
        ' from 5 to 7.
        Dim by(2) As Byte
        f.Bin_Ler(2, by, ok)
        Assert.Equal(New Byte() {121, 68, 69}, by)
        f.Bin_Ler(-1, by, ok)
        Assert.Equal(New Byte() {70, 71, 72}, by)
        ' Only two bytes remain from offset 6: ok becomes -1 and the missing places come back as
        ' Chr(0).
        f.Bin_Ler(6, 4, txt, ok)
        Assert.Equal(-1, ok)
        Assert.Equal("GH" & Chr(0) & Chr(0), txt)
        f.FicFec(ok) : Assert.Equal(1, ok)
        ' Reading after FicFec fails with ok 0.
        f.Bin_Ler(0, 1, txt, ok)
        Assert.Equal(0, ok)
    End Sub

End Class
