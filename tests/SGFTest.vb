''' <summary>An SGF file dropped on the list is shown and written again; the snapshot of the picture.</summary>
Public Class SGFTest
    Inherits ConFinestra

    <Fact>
    Public Sub MostraEScriveUnSGF()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pks" & Now.Ticks), f As String = Path.Combine(c, "Partita.sgf")
        Directory.CreateDirectory(c)
        ' Four handicap stones; White's fourth move captures the stone at D16. The file ends in a
        ' comment cut short.
        File.WriteAllText(f, "(;GM[1]FF[4]SZ[19]HA[4]PB[Bòb]PW[Anna]KM[0.5]RE[W+R]DT[2024-03-01]AB[dd][pp][dp][pd]" &
                          ";W[cd];B[qj];W[de];B[jq];W[ed];B[jj];W[dc]C[Anna wins")
        Assert.Equal(";W[dc]", CStr(W.Chiama("StripC", ";W[dc]C[Anna wins")))
        Lascia(f)

        Assert.Equal({"B: D16", "B: Q4", "B: D4", "B: Q16", "001. W: C16", "002. B: R10", "003. W: D15", "004. B: K3",
                      "005. W: E16", "006. B: K10", "007. W: D17"}, ElaborazioneTest.Mosse(W))
        Assert.Equal("Bòb", W.Esegui(Function() W.Form.txtNero.Text))
        Assert.Equal("Anna", W.Esegui(Function() W.Form.txtBianco.Text))
        Assert.Equal("2024-03-01", W.Esegui(Function() W.Form.txtData.Text))
        Assert.NotNull(W.Esegui(Function() W.Form.picFoto.Image))
        Dim Pietre = CType(W.Campo("Partita"), Object).Stones
        Assert.Equal(0, CInt(Pietre(3, 3, 0))) : Assert.Equal(-1, CInt(Pietre(3, 2, 0))) : Assert.Equal(1, CInt(Pietre(15, 3, 0)))

        ' The rank chosen for Black (9p is the first of the list) reaches the SGF.
        W.Esegui(Sub() W.Form.cboRankNero.SelectedIndex = 0)
        ' A short game: no result can be estimated.
        Assert.Contains("The result of the game can not be estimated!", Crea())
        Dim Sgf As String = File.ReadAllText(Path.Combine(c, "Partita [007].sgf"))
        Assert.Contains("CA[UTF-8]", Sgf)
        Assert.Contains("PB[Bòb]BR[9p]", Sgf)
        Assert.Contains("AB[dd][pp][dp][pd]", Sgf)
        Assert.Contains(";W[cd];B[qj];W[de];B[jq];W[ed];B[jj];W[dc]", Sgf)
        Assert.True(File.Exists(Path.Combine(c, "Partita [007].png")))
    End Sub

    ''' <summary>The file dropped on the list, as Explorer drops it.</summary>
    Private Sub Lascia(f As String)
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {f}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        W.Chiama("lstMosse_DragDrop", W.Form.lstMosse, e)
    End Sub
    ''' <summary>cmdCreate with Black's side confirmed; returns the results shown.</summary>
    Private Function Crea() As String
        W.Avvia(Sub() W.Form.cmdCreate.PerformClick())
        Return ElaborazioneTest.Fine(W)
    End Function

    <Fact>
    Public Sub StampaSchermoSalvaLaFoto()
        ' Print Screen saves the picture shown, a numbered file after the first.
        For i As Integer = 1 To 2
            W.Chiama("frmMain_KeyUp", W.Form, New KeyEventArgs(Keys.Snapshot))
        Next
        Dim Cartella As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "temp")
        Assert.True(File.Exists(Path.Combine(Cartella, "Snapshot [Photo 0].png")))
        Assert.True(File.Exists(Path.Combine(Cartella, "Snapshot [Photo 0-01].png")))
    End Sub
End Class
