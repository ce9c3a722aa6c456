''' <summary>The processing loop, from cmdElabora with the grid confirmed, as the user runs it.</summary>
Public Class ElaborazioneTest
    Inherits ConFinestra

    ''' <summary>A run from the Start state: the grid is confirmed as it is found.</summary>
    Public Shared Sub Avvia(W As Finestra, Primo As String, Ultimo As String, Titolo As String, Optional Pausa As Integer = 0)
        W.Esegui(Sub()
                     W.Form.trbPausa.Value = Pausa
                     W.Form.chkPK.Checked = True : W.Form.chkSGF.Checked = True : W.Form.chkKifu.Checked = True
                     W.Form.cboRegole.Text = D("Japanese") : W.Form.cboHandicap.SelectedIndex = -1
                     W.Form.txtTitolo.Text = Titolo
                     W.Form.txtPrimoFile.Text = Primo
                     W.Form.txtUltimoFile.Text = Ultimo
                 End Sub)
        W.Avvia(Sub() W.Form.cmdElabora.PerformClick())
        W.Attendi(Function() W.Form.cmdConferma.Visible)
        W.Esegui(Sub() W.Form.cmdConferma.PerformClick())
    End Sub
    ''' <summary>Waits for the next anomaly and returns its message.</summary>
    Public Shared Function Anomalia(W As Finestra) As String
        W.Attendi(Function() CStr(W.Campo("Status")) = "Error" And W.Form.tabContenitore.SelectedTab Is W.Form.tabErrori)
        Return W.Esegui(Function() W.Form.lblSituazione.Text)
    End Function
    ''' <summary>Answers the anomaly with a button of tabErrori and waits until the run takes it.</summary>
    Public Shared Sub Rispondi(W As Finestra, Bottone As Func(Of Button))
        W.Esegui(Sub() Bottone().PerformClick())
        W.Attendi(Function() CStr(W.Campo("Status")) <> "Error")
    End Sub
    ''' <summary>The end: Black's side confirmed, the results read and closed.</summary>
    Public Shared Function Fine(W As Finestra) As String
        W.Attendi(Function() W.Form.cmdPosizioneNero.Visible)
        W.Esegui(Sub() W.Form.cmdPosizioneNero.PerformClick())
        W.Attendi(Function() W.Form.cmdOK.Visible And W.Form.cmdOK.Enabled)
        Dim Risultati As String = W.Esegui(Function() W.Form.cmdOK.Text)
        W.Esegui(Sub() W.Form.cmdOK.PerformClick())
        Assert.Equal("End", CStr(W.Campo("Status")))
        Return Risultati
    End Function
    Public Shared Function Mosse(W As Finestra) As String()
        Return W.Esegui(Function()
                            Dim l As New List(Of String)
                            For i As Integer = 0 To W.Form.lstMosse.Rows.Count - 2
                                l.Add(Trim(CStr(W.Form.lstMosse(0, i).Value) & CStr(W.Form.lstMosse(1, i).Value)))
                            Next
                            Return l.ToArray()
                        End Function)
    End Function

    ''' <summary>The photos of the game of the first run: one stone more a photo, two in the fifth (one on the first column).</summary>
    Public Shared Function Sequenza(c As String) As String()
        Return {Salva(c, "IMG1.jpg"),
            Salva(c, "IMG2.jpg", {2, 2, 1}),
            Salva(c, "IMG3.jpg", {2, 2, 1}, {6, 6, -1}),
            Salva(c, "IMG4.jpg", {2, 2, 1}, {6, 6, -1}, {6, 2, 1}),
            Salva(c, "IMG5.jpg", {2, 2, 1}, {6, 6, -1}, {6, 2, 1}, {0, 6, -1}, {4, 4, 1}),
            Salva(c, "IMG10.jpg", {2, 2, 1}, {6, 6, -1}, {6, 2, 1}, {0, 6, -1}, {4, 4, 1}, {4, 6, -1})}
    End Function

    <Fact>
    Public Sub DalleFotoAllaListaDelleMosse()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pka" & Now.Ticks), Titolo As String = "A" & Now.Ticks
        Dim f() As String = Sequenza(c)
        Avvia(W, f(0), f(5), Titolo)
        Assert.Equal("Two moves found: A3 and E5", Anomalia(W))
        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7"}, Mosse(W))
        Assert.True(W.Esegui(Function() W.Form.cmdDueMosse.Visible And W.Form.cmdPrimaMossa.Visible And W.Form.cmdScarta.Visible))
        Assert.False(W.Esegui(Function() W.Form.cmdMossa1PassoMossa2.Visible Or W.Form.cmdPrimaSequenza.Visible Or W.Form.cmdPasso.Visible))
        Assert.Equal("Abnormal situation. Analysis up to this position saved.", W.Esegui(Function() W.Form.lblStatus.Text))
        ' Resting the pointer on C7 shows its tooltip (tmrHover follows the pointer).
        Dim Immagine As Size = W.Esegui(Function() W.Form.picFoto.Image.Size), Box As Size = W.Esegui(Function() W.Form.picFoto.Size)
        Dim Punto As New Point((Margine + 2 * Passo) * Box.Width \ Immagine.Width, (Margine - 30 + 2 * Passo) * Box.Height \ Immagine.Height)
        W.Esegui(Sub() Cursor.Position = W.Form.picFoto.PointToScreen(Punto))
        W.Attendi(Function() W.Form.lblToolTip.Visible, 10)
        Assert.Equal("C7" & vbCrLf & "move 001.", W.Esegui(Function() W.Form.lblToolTip.Text))
        W.Esegui(Sub() Cursor.Position = New Point(0, 0))
        Rispondi(W, Function() W.Form.cmdDueMosse)
        ' Black's side chosen with the mouse: the side of the board under the pointer.
        W.Attendi(Function() W.Form.cmdPosizioneNero.Visible)
        For Each Verso In {(New Point(W.Esegui(Function() W.Form.picFoto.Width) - 5, Punto.Y), "E"), (New Point(Punto.X + 20, W.Esegui(Function() W.Form.picFoto.Height) - 5), "S")}
            W.Chiama("picFoto_MouseDown", W.Form.picFoto, New MouseEventArgs(MouseButtons.Left, 1, Verso.Item1.X, Verso.Item1.Y, 0))
            Assert.Equal(Verso.Item2, CStr(W.Campo("PosN")))
        Next
        Dim Risultati As String = Fine(W)
        Assert.Equal({"001. B: C7", "002. W: G3", "003. B: G7", "004. W: A3", "005. B: E5", "006. W: E3"}, Mosse(W))
        Dim Scritti() As String = Directory.GetFiles(c, Titolo & "*")
        ' Both moves of the fifth photo are in the analysis, the one on the first column too.
        Assert.Contains(Scritti, Function(n) n.EndsWith(".pk") AndAlso File.ReadAllText(n).Contains("(0;6)"))
        Assert.Contains(Scritti, Function(n) n.EndsWith(".sgf"))
        Assert.Contains(Scritti, Function(n) n.EndsWith(".png"))
        Assert.Equal(2, Scritti.Count(Function(n) n.EndsWith(".pk")))
        Dim Sgf As String = File.ReadAllText(Scritti.First(Function(n) n.EndsWith(".sgf")))
        Assert.Contains(";B[cc];W[gg];B[gc];W[ag];B[ee];W[eg]", Sgf)
        Assert.Contains("5 pictures has been examined making a total of 6 moves.", Risultati)
        ' The photo slider goes to a photo with its position and its move's row.
        W.Esegui(Sub()
                     W.Form.trbMosse.Value = 2
                     W.Chiama("trbMosse_Scroll", W.Form.trbMosse, EventArgs.Empty)
                 End Sub)
        Assert.EndsWith("IMG3.jpg - PhotoKifu by Sample Author & Other Author", W.Esegui(Function() W.Form.Text))
        Assert.Equal(2, CInt(W.Esegui(Function() W.Form.picStones.Tag)))
        Assert.Equal(1, W.Esegui(Function() W.Form.lstMosse.CurrentCell.RowIndex))

        ' Editing the list: a bad point is refused, a good one moves the stone; a row added is a move.
        Modifica(5, "W: Z99")
        Assert.False(W.Esegui(Function() W.Form.cmdCreate.Enabled))
        Modifica(5, "W: D2")
        Assert.True(W.Esegui(Function() W.Form.cmdCreate.Enabled))
        ' Two clicks on the last row (the grid's new row), then cmdTogli, which leaves it, or cmdAggiungi.
        For Each b In {W.Form.cmdTogli, W.Form.cmdAggiungi}
            W.Esegui(Sub() W.Form.lstMosse.Focus())
            Clic(1, 6) : Clic(1, 6)
            W.Esegui(Sub()
                         b.Focus() : b.PerformClick()
                     End Sub)
        Next
        Assert.Equal({"006.W: D2", "007.B:"}, Mosse(W).Skip(5))
        Modifica(6, "B: F2")
        ' The first move removed: the list is rebuilt, the colours follow the order.
        W.Esegui(Sub()
                     W.Form.lstMosse.CurrentCell = W.Form.lstMosse(1, 0)
                     W.Form.cmdTogli.PerformClick()
                 End Sub)
        ' cmdCreate names the files after the moves of the game.
        W.Avvia(Sub() W.Form.cmdCreate.PerformClick())
        Fine(W)
        Sgf = File.ReadAllText(Path.Combine(c, Titolo & " [006-01].sgf"))
        Assert.Contains(";B[gg];W[gc];B[ag];W[ee];B[dh];W[fh])", Sgf)
    End Sub

    <Fact>
    Public Sub PrimePietreEArrestoDuranteUnaFoto()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkt" & Now.Ticks), f() As String
        ' A 19x19 board, 48 pixels a line: the points beside the first stones are empty.
        Lato = 19 : Passo = 48
        Try
            f = {Salva(c, "IMG1.jpg"), Salva(c, "IMG2.jpg", {3, 15, 1}), Salva(c, "IMG3.jpg", {3, 15, 1}, {15, 3, -1}),
                Salva(c, "IMG4.jpg", {3, 15, 1}, {15, 3, -1}, {15, 15, 1})}
        Finally
            Lato = 9 : Passo = 56
        End Try
        Avvia(W, f(0), f(3), "T" & Now.Ticks)
        ' cmdArresta held, at the default pause, while the third photo is worked on.
        W.Attendi(Function() CInt(W.Campo("NumeroAttuale")) = 2)
        W.Esegui(Sub() W.Chiama("cmdArresta_MouseDown", W.Form.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        Fine(W)
        Assert.Equal({"001. B: D4", "002. W: Q16"}, Mosse(W))
        Assert.Equal(2, W.Esegui(Function() W.Form.trbMosse.Maximum))
    End Sub

    <Fact>
    Public Sub StimaDelRisultato()
        ' A 9x9 game, a stone a photo: a wall of Black on column C and of White on column D, 18 points to 45.
        Dim c As String = Path.Combine(Path.GetTempPath(), "pke" & Now.Ticks), Pietre As New List(Of Integer()), f As New List(Of String)
        f.Add(Salva(c, "IMG00.jpg"))
        For i As Integer = 1 To 18
            Pietre.Add({2 + (i + 1) Mod 2, (i - 1) \ 2, If(i Mod 2 = 1, 1, -1)})
            f.Add(Salva(c, "IMG" & Format(i, "00") & ".jpg", Pietre.ToArray()))
        Next
        Avvia(W, f(0), f(18), "E" & Now.Ticks)
        Assert.Contains("The estimated result of the game is: White wins by 33.5 points", Fine(W))
        Assert.Equal(18, Mosse(W).Length)
    End Sub

    ''' <summary>A click on a cell of the move list as the grid receives it: its mouse down and up.</summary>
    Private Sub Clic(c As Integer, r As Integer)
        W.Esegui(Sub()
                     Dim q As Rectangle = W.Form.lstMosse.GetCellDisplayRectangle(c, r, False)
                     Dim m As New MouseEventArgs(MouseButtons.Left, 1, q.X + 4, q.Y + q.Height \ 2, 0)
                     For Each n In {"OnMouseDown", "OnMouseUp"}
                         GetType(DataGridView).GetMethod(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(W.Form.lstMosse, {m})
                     Next
                 End Sub)
    End Sub
    ''' <summary>A click on the cell of row r, then t typed in it.</summary>
    Private Sub Modifica(r As Integer, t As String)
        W.Esegui(Sub()
                     W.Form.lstMosse.CurrentCell = W.Form.lstMosse(1, r)
                     W.Chiama("lstMosse_CellContentClick", W.Form.lstMosse, New DataGridViewCellEventArgs(1, r))
                 End Sub)
        Assert.True(W.Esegui(Function() W.Form.lstMosse.IsCurrentCellInEditMode))
        W.Esegui(Sub()
                     W.Form.lstMosse.EditingControl.Text = t
                     W.Form.lstMosse.EndEdit()
                 End Sub)
    End Sub

    <Fact>
    Public Sub RisposteAnomaliePausaEArresto()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkr" & Now.Ticks), Titolo As String = "R" & Now.Ticks
        Dim f() As String = {Salva(c, "IMG1.jpg"),
            Salva(c, "IMG2.jpg", {2, 2, 1}),
            Salva(c, "IMG3.jpg", {2, 2, 1}),
            Nascosto(c, "IMG3a.jpg"),
            Salva(c, "IMG4.jpg", {2, 2, 1}, {6, 2, 1}, {2, 6, 1}),
            Salva(c, "IMG5.jpg", {2, 2, 1}, {6, 2, 1}, {2, 6, 1}, {4, 4, 1}),
            Salva(c, "IMG6.jpg", {2, 2, 1}, {6, 2, 1}, {2, 6, 1}, {4, 4, 1}, {6, 6, -1}),
            Salva(c, "IMG7.jpg", {2, 2, 1}, {6, 2, 1}, {2, 6, 1}, {4, 4, 1}, {6, 6, -1}, {4, 6, 1}),
            Salva(c, "IMG8.jpg", {2, 2, 1}, {6, 2, 1}, {2, 6, 1}, {4, 4, 1}, {6, 6, -1}, {4, 6, 1}, {4, 2, -1})}
        ' With a pause between the photos, the window answers the clicks at once.
        Avvia(W, f(0), f(8), Titolo, 1)
        ' The same photo again: White passed.
        Assert.Equal("No moves found.", Anomalia(W))
        Assert.Equal("White passed", W.Esegui(Function() W.Form.cmdPasso.Text))
        Rispondi(W, Function() W.Form.cmdPasso)
        ' A photo without the board is discarded: the grid goes back to the last good photo.
        Dim Griglia = CType(W.Campo("Goban"), Point(,)).Clone()
        Anomalia(W)
        Rispondi(W, Function() W.Form.cmdScarta)
        Assert.Equal(Griglia, W.Campo("Goban"))
        ' Two black stones: move, White's pass, move.
        Assert.Equal("Two moves found, both of Black: C3 and G7", Anomalia(W))
        Rispondi(W, Function() W.Form.cmdMossa1PassoMossa2)
        ' A black stone while White is to move: White passed first.
        Assert.Equal("Black move found (E5), but it is White's turn", Anomalia(W))
        Rispondi(W, Function() W.Form.cmdPassoMossa)
        Assert.Equal({"001. B: C7", "002. W: Pass", "003. B: C3", "004. W: Pass", "005. B: G7", "006. W: Pass", "007. B: E5"}, Mosse(W))

        ' Pause: the run waits with Play enabled, then goes on.
        W.Esegui(Sub() W.Form.cmdElabora.PerformClick())
        W.Attendi(Function() CStr(W.Campo("Status")) = "Pause")
        Dim Raggiunta As Integer = CInt(W.Campo("NumeroAttuale"))
        Threading.Thread.Sleep(1000)
        Assert.Equal(Raggiunta, CInt(W.Campo("NumeroAttuale")))
        ' Browsing the photos at the pause: each button and the slider show a photo and its mini goban.
        For Each b In {("cmdSX", Raggiunta - 1), ("cmdSX", Raggiunta - 2), ("cmdDX", Raggiunta - 1), ("trbMosse", Raggiunta - 3), ("cmd0", Raggiunta)}
            W.Esegui(Sub()
                         If b.Item1 = "trbMosse" Then
                             W.Form.trbMosse.Value = b.Item2 : W.Chiama("trbMosse_Scroll", W.Form.trbMosse, EventArgs.Empty)
                         Else
                             CType(W.Form.Controls.Find(b.Item1, True)(0), Button).PerformClick()
                         End If
                     End Sub)
            Assert.Equal(b.Item2, CInt(W.Esegui(Function() W.Form.picStones.Tag)))
            Assert.Contains(Path.GetFileName(f(b.Item2)) & " - PhotoKifu", W.Esegui(Function() W.Form.Text))
        Next
        Assert.True(W.Esegui(Function() W.Form.cmdElabora.Enabled))
        W.Esegui(Sub() W.Form.cmdElabora.PerformClick())
        W.Attendi(Function() CInt(W.Campo("NumeroAttuale")) > Raggiunta)

        ' Holding cmdArresta (here during a second pause) stops the run at the photo reached.
        W.Esegui(Sub() W.Form.cmdElabora.PerformClick())
        W.Attendi(Function() CStr(W.Campo("Status")) = "Pause")
        W.Esegui(Sub() W.Chiama("cmdArresta_MouseDown", W.Form.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        Fine(W)
        Dim Fermata As Integer = CInt(W.Campo("NumeroAttuale"))
        Assert.True(Fermata < 8)
        Assert.Equal(Fermata, W.Esegui(Function() W.Form.trbMosse.Maximum))
        Assert.Equal(7 + Fermata - 5, Mosse(W).Length)
        ' Browsing at the pause did not change the numbers of the moves that followed.
        Assert.All(Mosse(W).Select(Function(m, i) (m, i)), Sub(r) Assert.StartsWith(Format(r.i + 1, "000") & ".", r.m))
    End Sub
End Class
