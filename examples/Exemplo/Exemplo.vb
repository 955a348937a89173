' Drives SigAppFx late-bound, as its caller does.
' Use: mono Exemplo.exe <url> <user NIF/n> <password> [<xsd> <xml>]

Module Exemplo

    Sub Main(ByVal args As String())
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' at is created late-bound as an Object, so every member call on it, and on the objects it
        ' returns, is resolved by name at run time. A misspelled member fails only when its line
        ' runs.
        Dim at As Object = CreateObject("SigAppFx.ATSup")
        at.CerPrp(dir & "cliente.pfx", "cliente", dir & "at.cer")
        at.AcePrp(args(1), args(2), args(0))
        ' The user argument has the form NIF/n, and the text before the first slash is the tax
        ' number. For example, 500000000/3 gives 500000000.
        Dim nif As String = args(1).Split("/"c)(0)

        Dim fac As Object = at.RobCon("FAC")
        ' The document number carries the current time down to the second, so each run sends a new
        ' number. The ATServidor server rejects an invoice number it has already registered.
        fac.Nif = nif : fac.Doc = "FT A/" & Format(Now, "yyyyMMddHHmmss") : fac.Dta = Today.ToString() : fac.Tdo = "FT" : fac.Sit = "N"
        fac.CliIns("123456789")
        fac.LinIns("C", 100, 23)
        fac.LinIns("C", 50, 0, "PT", "M07")
        fac.TotIns(23, 150, 173)
        ' Arguments are evaluated left to right, so FacEnv runs before AT_ResCod and AT_ResMsg are
        ' read, and those show the outcome of this send.
        Console.WriteLine("Fatura: {0} {1} {2}", at.FacEnv(fac), at.AT_ResCod, at.AT_ResMsg)

        Dim doc As Object = at.RobCon("DOCTRA")
        doc.Nif = nif : doc.Emp = "Empresa Lda" : doc.Doc = "GT A/" & Format(Now, "yyyyMMddHHmmss") : doc.Dta = Today.ToString()
        doc.Tdo = "GT" : doc.Sit = "N" : doc.CliNom = "Cliente SA" : doc.DthIni = Now.AddHours(1).ToString() : doc.Mat = "00-AA-00"
        doc.MorIns("EMP", "Rua A 1", "Lisboa", "1000-001")
        doc.MorIns("CLI", "Rua B 2", "Porto", "4000-001")
        doc.MorIns("ORG", "Rua A 1", "Lisboa", "1000-001")
        doc.MorIns("DST", "Rua B 2", "Porto", "4000-001")
        doc.CliIns("123456789")
        doc.LinIns("Parafusos", 100, "UN", 0.1)
        doc.LinIns("Porcas", 50, "UN", 0.05, "EC 2026/7")
        Console.WriteLine("Documento: {0} {1} {2} {3}", at.DocTraEnv(doc), at.AT_ResCod, at.AT_ResMsg, at.AT_DocCodeID)

        If args.Length < 5 Then Exit Sub
        Dim xml As Object = CreateObject("SigAppFx.XmlFx")
        Dim n As Object = 0, ne As Object = 0, txt As Object = ""
        xml.XsdVal(args(3), args(4))
        xml.ConSit("NUM.LIN", n) : xml.ConSit("NUM.ERR", ne)
        Console.WriteLine("XML: {0} linhas, {1} erros", n, ne)
        For i As Integer = 1 To ne
            xml.ConErr(i, txt)
            Console.WriteLine(txt)
        Next
    End Sub

End Module
