' STAND-IN: the validation form "BeldeVan.XmlValFrm" belongs to another program, which opens it
' through XmlFx.XmlFrmVer. This plain, empty form only lets that call run here.

Public Class XmlValFrm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "XmlValFrm (stand-in)"
    End Sub

End Class
