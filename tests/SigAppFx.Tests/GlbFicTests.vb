Public Class GlbFicTests

    <Fact>
    Sub J12_ExtAjt_troca_a_extensao()
        Dim f As New GlbFic_Sup
        Assert.Equal("rel.csv", f.ExtAjt("rel.txt", "csv"))
    End Sub

End Class
