''' <summary>An analysis saved at an anomaly, chosen as first file in a program started again, resumes the run.</summary>
Public Class CaricaPKTest
    Inherits ConFinestra

    <Fact>
    Public Sub RiprendeLAnalisiSalvata()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkp" & Now.Ticks), Titolo As String = "P" & Now.Ticks
        Dim Griglia As Point(,)
        ElaborazioneTest.Sequenza(c)
        ' A first session: the anomaly saves the analysis, then the run is stopped and closed.
        Using Prima As New Finestra()
            ' Paths as Windows writes them (MONO_IOMAP): the outputs go beside the photos.
            ElaborazioneTest.Avvia(Prima, c & "\IMG1.jpg", c & "\IMG10.jpg", Titolo)
            Assert.Equal("Two moves found: A3 and E5", ElaborazioneTest.Anomalia(Prima))
            Griglia = CType(Prima.Campo("Goban"), Point(,)).Clone()
            Prima.Campo("Semaforo") = -1
            ElaborazioneTest.Fine(Prima)
        End Using
        Dim Analisi As String = Path.Combine(c, Titolo & " [Photo 004].pk")
        Assert.True(File.Exists(Analisi))

        ' An analysis whose photos are gone is refused with a message; data entry goes on.
        Dim Sola As String = Path.Combine(c, "sola", "Sola.pk")
        Directory.CreateDirectory(Path.GetDirectoryName(Sola)) : File.Copy(Analisi, Sola)
        Dim Aperte As Integer = W.Esegui(Function() Application.OpenForms.Count)
        W.Avvia(Sub() W.Form.txtPrimoFile.Text = Sola)
        W.Attendi(Function() Application.OpenForms.Count > Aperte, 30)
        Assert.Equal(9, CInt(W.Campo("NxN")))
        W.Esegui(Sub() Application.OpenForms(Application.OpenForms.Count - 1).Close())
        ' The loader had read the board's size; the refusal resets it.
        W.Attendi(Function() CInt(W.Campo("NxN")) = -1 And Application.OpenForms.Count = Aperte)
        Assert.Equal("Start", CStr(W.Campo("Status")))
        Assert.Equal("Data entry.", W.Esegui(Function() W.Form.lblStatus.Text))

        W.Esegui(Sub() W.Form.txtPrimoFile.Text = Analisi)
        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7"}, ElaborazioneTest.Mosse(W))
        Assert.Equal(Titolo, W.Esegui(Function() W.Form.txtTitolo.Text))
        Assert.Equal(Path.Combine(c, "IMG10.jpg"), W.Esegui(Function() W.Form.txtUltimoFile.Text))
        Assert.Equal(9, CInt(W.Campo("NxN")))
        Dim g = CType(W.Campo("Goban"), Point(,))
        Assert.Equal(Griglia(0, 0), g(0, 0)) : Assert.Equal(Griglia(8, 8), g(8, 8))
        Assert.Equal("Pause", CStr(W.Campo("Status")))

        ' Play asks again about the photo of the anomaly, then runs to the end.
        W.Avvia(Sub() W.Form.cmdElabora.PerformClick())
        Assert.Equal("Two moves found: A3 and E5", ElaborazioneTest.Anomalia(W))
        ElaborazioneTest.Rispondi(W, Function() W.Form.cmdDueMosse)
        ElaborazioneTest.Fine(W)
        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7", "004. W: A3", "005. B: E5", "006. W: E3"}, ElaborazioneTest.Mosse(W))
        Dim Sgf As String = File.ReadAllText(Directory.GetFiles(c, Titolo & " [006]*.sgf").Single())
        Assert.Contains("GN[" & Titolo & "]", Sgf)
        Assert.Contains(";B[cc];W[gg];B[gc];W[ag];B[ee];W[eg]", Sgf)
    End Sub
End Class
