''' <summary>The handlers of the main window, run as a user runs them.</summary>
Public Class GestoriTest
    Inherits ConFinestra

    ''' <summary>
    ''' Runs a KeyPress handler of frmMain on fresh event args and returns their KeyChar afterwards.
    ''' The handler gets this same object, so a key it drops comes back as ChrW(0) and a key it
    ''' changes comes back changed.
    ''' </summary>
    Private Function Premi(gestore As String, t As Control, c As Char) As Char
        Dim e As New KeyPressEventArgs(c)
        W.Chiama(gestore, t, e)
        Return e.KeyChar
    End Function

    <Fact>
    Public Sub FileDigitatiOTrascinatiAbilitanoPlay()
        ' Ticks make the folder new for each run, and Salva creates it and writes both photos as
        ' JPEGs.
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkf" & Now.Ticks)
        Dim p1 As String = Salva(c, "A1.jpg"), p2 As String = Salva(c, "A2.jpg")
        ' With only the first file set, cmdElabora starts disabled.
        W.Esegui(Sub()
                     W.Form.txtPrimoFile.Text = p1
                     W.Form.txtUltimoFile.Text = ""
                 End Sub)
        Assert.False(W.Esegui(Function() W.Form.cmdElabora.Enabled))
        ' A drag of p2: the FileDrop format holds an array of paths, and all effects are allowed
        ' but none is chosen yet, so the Effect asserted after DragEnter is the one the handler
        ' set.
        Dim d As New DataObject(DataFormats.FileDrop, New String() {p2})
        Dim e As New DragEventArgs(d, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        W.Chiama("txtFile_DragEnter", W.Form.txtUltimoFile, e)
        Assert.Equal(DragDropEffects.All, e.Effect)
        ' The same event args go to DragDrop, which puts the dropped path into the box it was
        ' dropped on. With both paths filled, cmdElabora turns on.
        W.Chiama("txtFile_DragDrop", W.Form.txtUltimoFile, e)
        Assert.Equal(p2, W.Esegui(Function() W.Form.txtUltimoFile.Text))
        Assert.True(W.Esegui(Function() W.Form.cmdElabora.Enabled))
        ' The file boxes drop '*' as it is typed.
        Assert.Equal(ChrW(0), Premi("txtFile_KeyPress", W.Form.txtPrimoFile, "*"c))
        ' A double click opens the file dialog with the first file's filter (analyses too).
        Dim Aperte As Integer = W.Esegui(Function() Application.OpenForms.Count)
        ' Avvia is used rather than Esegui because the dialog is modal: the handler doesn't return
        ' until the dialog closes, so an Invoke would wait that long. Attendi still works because
        ' the modal dialog runs its own message loop on the window's thread, and that loop serves
        ' the Invoke calls.
        W.Avvia(Sub() W.Chiama("txtPrimoFile_DoubleClick", W.Form.txtPrimoFile, EventArgs.Empty))
        W.Attendi(Function() Application.OpenForms.Count > Aperte, 30)
        Assert.Equal("JPEG images|*.jpg;*.jpeg|PhotoKifu analyses|*.pk|All files|*.*", W.Esegui(Function() W.Form.dlgBrowser.Filter))
        ' The dialog is the last open form. Closing it chooses no file, so txtPrimoFile keeps p1.
        W.Esegui(Sub() Application.OpenForms(Application.OpenForms.Count - 1).Close())
        W.Attendi(Function() Application.OpenForms.Count = Aperte, 30)
        Assert.Equal(p1, W.Esegui(Function() W.Form.txtPrimoFile.Text))
    End Sub

    <Fact>
    Public Sub DettagliDellaPartita()
        ' The details that name the files drop the characters a file name can't hold.
        W.Esegui(Sub()
                     ' Setting Text is enough: the box cleans itself as its text changes, here
                     ' from Ann/a: to Anna.
                     W.Form.txtBianco.Text = "Ann/a:" : W.Form.txtNero.Text = "Bob"
                 End Sub)
        Assert.Equal("Anna", W.Esegui(Function() W.Form.txtBianco.Text))
        ' NomeFileDaDettagli puts white before black, joined by " - ".
        Assert.Contains("Anna - Bob", W.Esegui(Function() CStr(W.Chiama("NomeFileDaDettagli"))))
        ' The same KeyPress handler serves the other detail boxes, here txtLuogo.
        Assert.Equal(ChrW(0), Premi("txtNomeFile_KeyPress", W.Form.txtLuogo, "?"c))
        W.Esegui(Sub() W.Form.txtTeamBianco.Text = "[Club]")
        Assert.Equal("Club", W.Esegui(Function() W.Form.txtTeamBianco.Text))
        ' Time: whole seconds or nothing; date: yyyy-mm-dd or nothing.
        For Each v In {("5400", "5400"), ("90m", ""), ("", "")}
            W.Esegui(Sub() W.Form.txtTempo.Text = v.Item1)
            ' Leave is called directly, since no focus moves here. 90m is not whole seconds, so it
            ' is emptied.
            W.Chiama("txtTempo_Leave", W.Form.txtTempo, EventArgs.Empty)
            Assert.Equal(v.Item2, W.Esegui(Function() W.Form.txtTempo.Text))
        Next
        ' Spaces are trimmed. 2023-02-29 is no real day, since 2023 is not a leap year, and a
        ' day-first date is not yyyy-mm-dd, so both are emptied.
        For Each v In {(" 2024-02-29 ", "2024-02-29"), ("2023-02-29", ""), ("29/02/2024", "")}
            W.Esegui(Sub() W.Form.txtData.Text = v.Item1)
            W.Chiama("txtData_Leave", W.Form.txtData, EventArgs.Empty)
            Assert.Equal(v.Item2, W.Esegui(Function() W.Form.txtData.Text))
        Next
        ' Kifu size: digits and one dot, a comma becoming a dot.
        W.Esegui(Sub() W.Form.txtLarghezza.Text = "8")
        ' With no dot yet in 8, a comma comes back as a dot and a letter is dropped.
        Assert.Equal("."c, Premi("txtKifu_KeyPress", W.Form.txtLarghezza, ","c))
        Assert.Equal(ChrW(0), Premi("txtKifu_KeyPress", W.Form.txtLarghezza, "x"c))
        ' 8.5 already holds its one dot, so a second one is dropped.
        W.Esegui(Sub() W.Form.txtLarghezza.Text = "8.5")
        Assert.Equal(ChrW(0), Premi("txtKifu_KeyPress", W.Form.txtLarghezza, "."c))
    End Sub

    <Fact>
    Public Sub TenereArrestaFermaLaCorsa()
        W.Campo("Semaforo") = 1
        W.Esegui(Sub()
                     W.Form.cmdArresta.Enabled = True
                     ' Holding cmdArresta with Semaforo at 1: after 1.5 seconds nothing has
                     ' stopped yet, and within 10 seconds Semaforo goes to -1 with the button's
                     ' text cleared.
                     W.Chiama("cmdArresta_MouseDown", W.Form.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                 End Sub)
        ' Only the test thread sleeps, so the window's thread keeps running its timers meanwhile.
        Threading.Thread.Sleep(1500)
        Assert.Equal(1, CInt(W.Campo("Semaforo")))
        Assert.True(CInt(W.Esegui(Function() Val(W.Form.cmdArresta.Text))) > -5)
        W.Attendi(Function() CInt(W.Campo("Semaforo")) = -1, 10)
        Assert.Equal("", W.Esegui(Function() W.Form.cmdArresta.Text))
        ' Released early, nothing happens.
        W.Campo("Semaforo") = 1
        W.Esegui(Sub()
                     W.Chiama("cmdArresta_MouseDown", W.Form.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                     W.Chiama("cmdArresta_MouseUp", W.Form.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                 End Sub)
        ' After four seconds, longer than the hold above needed, Semaforo is still 1.
        Threading.Thread.Sleep(4000)
        Assert.Equal(1, CInt(W.Campo("Semaforo")))
    End Sub

    <Fact>
    Public Sub CursoriESchede()
        ' The label shows the slider's value less one, singular at 1: 3 gives 2 seconds and 2
        ' gives 1 second.
        W.Esegui(Sub() W.Form.trbPausa.Value = 3)
        Assert.Equal("Pause between pictures: 2 seconds.", W.Esegui(Function() W.Form.lblPausa.Text))
        W.Esegui(Sub() W.Form.trbPausa.Value = 2)
        Assert.Equal("Pause between pictures: 1 second.", W.Esegui(Function() W.Form.lblPausa.Text))
        ' The error tab opens only in error state.
        W.Campo("TabSelezionabili") = False
        W.Esegui(Sub() W.Form.tabContenitore.SelectedTab = W.Form.tabErrori)
        Assert.NotSame(W.Form.tabErrori, W.Esegui(Function() W.Form.tabContenitore.SelectedTab))
        ' One cell of a move row selected in an editable list enables cmdTogli.
        W.Esegui(Sub()
                     W.Form.lstMosse.Rows.Clear()
                     W.Form.lstMosse.Rows.Add("  001.", " B: C7")
                     W.Form.lstMosse.Enabled = True
                     ' Column 1 of row 0 is the move cell of the one row added.
                     W.Form.lstMosse.CurrentCell = W.Form.lstMosse(1, 0)
                     W.Chiama("lstMosse_SelectionChanged", W.Form.lstMosse, EventArgs.Empty)
                 End Sub)
        Assert.True(W.Esegui(Function() W.Form.cmdTogli.Enabled))
        W.Esegui(Sub()
                     ' Row 1 comes after the one move added, so selecting it disables cmdTogli
                     ' again.
                     W.Form.lstMosse.CurrentCell = W.Form.lstMosse(1, 1)
                     W.Chiama("lstMosse_SelectionChanged", W.Form.lstMosse, EventArgs.Empty)
                 End Sub)
        Assert.False(W.Esegui(Function() W.Form.cmdTogli.Enabled))
    End Sub

    <Fact>
    Public Sub SpostareUnAngoloDellaGriglia()
        Dim f As String = Salva(Path.Combine(Path.GetTempPath(), "pkc" & Now.Ticks), "C1.jpg")
        W.Campo("NxN") = -1 : W.Campo("NN1") = -1
        W.Chiama("LoadFoto", f, True)
        Assert.True(CBool(W.Chiama("H2CercaGoban", True)))
        W.Esegui(Sub()
                     ' As the run prepares the calibration: the mini goban of the photo, then the grid.
                     W.Chiama("InizializzaMiniGoban") : W.Chiama("DisegnaMiniGoban", 0, -1, -1, True)
                     W.Chiama("DisegnaGrigliaCalibrazione", True, False)
                     ' The colour is reset first, so the yellow asserted later comes from the
                     ' click.
                     W.Form.cmdConferma.BackColor = SystemColors.Control
                     W.Form.cmdConferma.Visible = True
                 End Sub)
        ' A click near the top-left corner moves it there (control points scale to image points).
        Dim Immagine As Size = W.Esegui(Function() W.Form.picFoto.Image.Size), Box As Size = W.Esegui(Function() W.Form.picFoto.Size)
        ' The target is 12 pixels left of and 10 above the drawn top-left intersection (Margine,
        ' Margine - 30). With Margine 150, that is (138, 110).
        Dim Bersaglio As New Point(Margine - 12, Margine - 30 - 10)
        ' Image points scale to the box by the box's size over the image's, with integer division.
        ' picFoto_Click reads Cursor.Position, so the pointer is placed there before the call.
        Dim Punto As New Point(Bersaglio.X * Box.Width \ Immagine.Width, Bersaglio.Y * Box.Height \ Immagine.Height)
        W.Esegui(Sub()
                     Cursor.Position = W.Form.picFoto.PointToScreen(Punto)
                     W.Chiama("picFoto_Click", W.Form.picFoto, EventArgs.Empty)
                     ' The pointer goes into the frozen magnifier, which stays.
                     Cursor.Position = W.Form.picStones.PointToScreen(New Point(W.Form.picStones.Width \ 2, W.Form.picStones.Height \ 2))
                 End Sub)
        Dim g = CType(W.Campo("Goban"), Point(,))
        Assert.True(Math.Abs(g(0, 0).X - Bersaglio.X) <= 2 And Math.Abs(g(0, 0).Y - Bersaglio.Y) <= 2, g(0, 0).ToString)
        Assert.Equal(Color.Yellow, W.Esegui(Function() W.Form.cmdConferma.BackColor))
        ' The frozen magnifier: a click 5 pixels right of its centre moves the corner one pixel.
        Dim Centro As Point = CType(W.Campo("UltimoZoom"), Point)
        W.Esegui(Sub() W.Chiama("picStones_MouseDown", W.Form.picStones, New MouseEventArgs(MouseButtons.Left, 1, W.Form.picStones.Width \ 2 + 5, W.Form.picStones.Height \ 2, 0)))
        Dim g2 = CType(W.Campo("Goban"), Point(,))
        Assert.Equal(Centro + New Size(1, 0), g2(0, 0))
    End Sub
End Class
