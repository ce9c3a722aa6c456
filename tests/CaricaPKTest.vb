''' <summary>An analysis saved at an anomaly, chosen as first file, resumes the run.</summary>
<Collection("Finestra")>
Public Class CaricaPKTest
    Private ReadOnly W As Finestra
    Public Sub New(w As Finestra)
        Me.W = w
    End Sub

    <Fact>
    Public Sub RiprendeLAnalisiSalvata()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkp" & Now.Ticks), Titolo As String = "P" & Now.Ticks
        ElaborazioneTest.Sequenza(c)
        ' Paths as Windows writes them (MONO_IOMAP): the outputs go beside the photos.
        ElaborazioneTest.Avvia(W, c & "\IMG1.jpg", c & "\IMG10.jpg", Titolo)
        ElaborazioneTest.Anomalia(W)
        Dim Griglia = CType(W.Campo("Goban"), Point(,)).Clone()
        ' Only the first move: the other turns up again in the next photo.
        ElaborazioneTest.Rispondi(W, Function() W.Form.cmdPrimaMossa)
        Assert.Equal("Two moves found: E5 and E3", ElaborazioneTest.Anomalia(W))
        ElaborazioneTest.Rispondi(W, Function() W.Form.cmdDueMosse)
        ElaborazioneTest.Fine(W)

        W.Azzera()
        Dim Analisi As String = Path.Combine(c, Titolo & " [Photo 004].pk")
        Assert.True(File.Exists(Analisi))
        W.Esegui(Sub() W.Form.txtPrimoFile.Text = Analisi)

        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7"}, ElaborazioneTest.Mosse(W))
        Assert.Equal(Titolo, W.Esegui(Function() W.Form.txtTitolo.Text))
        Assert.Equal(Path.Combine(c, "IMG10.jpg"), W.Esegui(Function() W.Form.txtUltimoFile.Text))
        Assert.Equal(9, CInt(W.Campo("NxN")))
        Dim g = CType(W.Campo("Goban"), Point(,))
        Assert.Equal(Griglia(0, 0), g(0, 0)) : Assert.Equal(Griglia(8, 8), g(8, 8))
        Assert.Equal("Pause", CStr(W.Campo("Status")))
        Assert.True(CBool(W.Campo("CaricatoPK")))

        ' Play goes on with the next photo, where three stones are new.
        W.Avvia(Sub() W.Form.cmdElabora.PerformClick())
        Assert.Equal("Three moves found: C3 and E5 and E3", ElaborazioneTest.Anomalia(W))
        ElaborazioneTest.Rispondi(W, Function() W.Form.cmdPrimaSequenza)
        ElaborazioneTest.Fine(W)
        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7", "004. W: C3", "005. B: E5", "006. W: E3"}, ElaborazioneTest.Mosse(W))
    End Sub
End Class
