''' <summary>The program starts: resources, settings and translated texts.</summary>
Public Class AvvioTest
    Inherits ConFinestra

    <Fact>
    Public Sub SiAvviaConRisorseImpostazioniETesti()
        ' Resources: the stone sprites on the key colour, the image lists, the start-up mini goban.
        W.Esegui(Sub()
                     Dim e As New Bitmap(W.Form.picStones.ErrorImage)
                     Assert.Equal(New Size(59, 54), e.Size)
                     Assert.Equal(Color.FromArgb(128, 0, 0).ToArgb, e.GetPixel(58, 53).ToArgb)
                     Assert.Equal(Color.White.ToArgb, e.GetPixel(6, 6).ToArgb)
                     Assert.Equal(Color.Black.ToArgb, e.GetPixel(45, 40).ToArgb)
                     Assert.Equal(2, W.Form.imlBottoni.Images.Count)
                     Assert.Equal(3, W.Form.imlFlags.Images.Count)
                     Assert.NotNull(W.Form.Icon)
                     ' The ear-reddening position: a black stone at Q16, the marked move free.
                     Dim m As New Bitmap(W.Form.picStones.Image)
                     Assert.True(m.GetPixel(20 + 13 * 16 + 6, 20 + 13 * 3 + 6).GetBrightness < 0.2)
                 End Sub)

        ' The game details keep their places (scaled for the font): no box under another, all inside the frame.
        W.Esegui(Sub()
                     Dim Caselle = W.Form.fraInformazioni.Controls.Cast(Of Control)().Where(Function(k) TypeOf k Is TextBox Or TypeOf k Is ComboBox).ToList()
                     Assert.True(Caselle.Count >= 17)
                     For Each a As Control In Caselle
                         Assert.True(New Rectangle(Point.Empty, W.Form.fraInformazioni.Size).Contains(a.Bounds), a.Name)
                         Assert.DoesNotContain(Caselle, Function(b) b IsNot a AndAlso b.Bounds.IntersectsWith(a.Bounds))
                     Next
                 End Sub)

        ' Settings: the header SaveINI writes is the one LoadINI accepts, so a valid file is not
        ' rewritten (SaveINI would write "Width=8.5").
        Dim ini As String = Path.Combine(CStr(W.Esegui(Function() HomePath)).TrimEnd("\"c), "PhotoKifu.ini")
        W.Chiama("SaveINI")
        Dim Testo As String = File.ReadAllText(ini).Replace("Width=8" & vbLf, "Width=8.50" & vbLf).Replace("Language=EN", "Language=IT")
        File.WriteAllText(ini, Testo)
        W.Chiama("LoadINI")
        Assert.Equal(Testo, File.ReadAllText(ini))

        ' Languages: LoadINI checked optIT, which translated the window.
        Assert.Equal("Bianco:", W.Esegui(Function() W.Form.lblBianco.Text))
        Assert.Equal("pixel", W.Esegui(Function() W.Form.cboLarghezza.Items(2)))
        W.Esegui(Sub() W.Form.optEN.Checked = True)
        Assert.Equal("White:", W.Esegui(Function() W.Form.lblBianco.Text))
        Assert.Equal("Game options", W.Esegui(Function() W.Form.tabOpzioni.Text))
        Assert.Equal(1, W.Esegui(Function() W.Form.cboLarghezza.SelectedIndex))
    End Sub
End Class
