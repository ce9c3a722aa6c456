''' <summary>The settings kept in PhotoKifu.ini, and the exit that asks first.</summary>
Public Class ImpostazioniTest
    Inherits ConFinestra

    Private ReadOnly Ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PhotoKifu.ini")

    <Fact>
    Public Sub ImpostazioniSalvateERilette()
        W.Esegui(Sub()
                     W.Form.chkMassimizza.Checked = True : W.Form.chkPK.Checked = False : W.Form.chkDecorazioni.Checked = True
                     W.Form.txtLarghezza.Text = "10" : W.Form.txtDPI.Text = "600"
                 End Sub)
        ' Written as at exit, read back as at start.
        W.Chiama("SaveINI")
        W.Esegui(Sub()
                     W.Form.chkMassimizza.Checked = False : W.Form.chkPK.Checked = True : W.Form.chkDecorazioni.Checked = False
                     W.Form.txtLarghezza.Text = "8" : W.Form.txtDPI.Text = "300"
                 End Sub)
        W.Chiama("LoadINI")
        Assert.True(W.Esegui(Function() W.Form.chkMassimizza.Checked And Not W.Form.chkPK.Checked And W.Form.chkDecorazioni.Checked))
        Assert.Equal("10", W.Esegui(Function() W.Form.txtLarghezza.Text))
        Assert.Equal("600", W.Esegui(Function() W.Form.txtDPI.Text))
        ' A bad value in the file is reset to its default.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("DPI=600", "DPI=x"))
        W.Chiama("LoadINI")
        Assert.Equal("300", W.Esegui(Function() W.Form.txtDPI.Text))
    End Sub

    <Fact>
    Public Sub UscitaChiedeConferma()
        Dim Prima As String = File.ReadAllText(Ini)
        Dim Aperte As Integer = W.Esegui(Function() Application.OpenForms.Count)
        W.Avvia(Sub() W.Form.cmdExit.PerformClick())
        W.Attendi(Function() Application.OpenForms.Count > Aperte, 30)
        W.Esegui(Sub()
                     Dim Domanda As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                     ' Mono's message box draws its text ("Exit PhotoKifu?"): its caption and Yes/No are read.
                     Assert.Equal("PhotoKifu", Domanda.Text)
                     CType(Domanda.Controls.Cast(Of Control)().First(Function(k) TypeOf k Is Button AndAlso k.Text.Replace("&", "") = "No"), Button).PerformClick()
                 End Sub)
        W.Attendi(Function() Application.OpenForms.Count = Aperte, 30)
        Assert.True(W.Esegui(Function() W.Form.Visible))
        Assert.Equal(Prima, File.ReadAllText(Ini))
    End Sub
End Class
