Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows.Count - 2 is the index of the last real row: with 5 rows (4 moves plus the new row),
    ''' only cells in rows 0 to 3 enable cmdTogli. With Rows.Count = 1 only the new row exists, so
    ''' the button is off.
    ''' </summary>
    Private Sub lstMosse_SelectionChanged(sender As Object, e As EventArgs) Handles lstMosse.SelectionChanged
        ' The same test as cmdTogli_Click: one cell of a row that is not the last (new) row.
        cmdTogli.Enabled = lstMosse.Enabled AndAlso lstMosse.SelectedCells.Count = 1 AndAlso Not IsNothing(lstMosse.CurrentCell) AndAlso
            lstMosse.Rows.Count > 1 AndAlso lstMosse.CurrentCell.RowIndex <= lstMosse.Rows.Count - 2
    End Sub

    ''' <summary>
    ''' Switching language raises CheckedChanged on both buttons, once for the one cleared and once
    ''' for the one set. Precedente is read before the Checked test, so the single call that gets
    ''' past it hands Traduzione the value of L from before the switch along with the new one.
    ''' </summary>
    Private Sub optLingua_CheckedChanged(sender As Object, e As EventArgs) Handles optEN.CheckedChanged, optIT.CheckedChanged
        Dim Precedente As Integer = L
        If Not CType(sender, RadioButton).Checked Then Exit Sub
        If sender Is optIT Then L = it Else L = en
        Traduzione(L, Precedente)
    End Sub

    ''' <summary>
    ''' DisegnaZoom gets the click in control coordinates, while Ricalibra gets it in image pixels.
    ''' For a 400-pixel-wide box showing a 2000-pixel-wide image, X = 100 becomes 500.
    ''' </summary>
    Private Sub picFoto_Click(sender As Object, e As EventArgs) Handles picFoto.Click
        Dim P As Point = picFoto.PointToClient(Control.MousePosition)
        If cmdConferma.Visible And Not IsNothing(FileAttuale) Then
            DisegnaZoom(P, True, True)
            ' Control points are scaled to image points, as DisegnaZoom does.
            Ricalibra(New Point(CInt(P.X * picFoto.Image.Width / picFoto.Width), CInt(P.Y * picFoto.Image.Height / picFoto.Height)))
        End If
    End Sub

    Private Sub picFoto_MouseDown(sender As Object, e As MouseEventArgs) Handles picFoto.MouseDown
        If cmdPosizioneNero.Visible And Not IsNothing(FileAttuale) Then
            ' The side of the board centre on which the pointer lies is Black's side.
            Dim Q As New PointF(CSng(e.X * FileAttuale.Width / picFoto.Width), CSng(e.Y * FileAttuale.Height / picFoto.Height))
            ' The two diagonals of the board corners (0,0)-(NN1,NN1) and (NN1,0)-(0,NN1) go to
            ' DuRette, and its result serves as the centre C.
            Dim C As PointF = DuRette(Goban(0, 0), Goban(NN1, NN1), Goban(NN1, 0), Goban(0, NN1))
            ' The larger offset from C picks the axis. With Q - C = (30, -80) the vertical axis
            ' wins, and since Y is smaller than the centre's, PosN becomes N. Equal offsets fall
            ' to the vertical branch.
            If Math.Abs(Q.X - C.X) > Math.Abs(Q.Y - C.Y) Then
                If Q.X > C.X Then PosN = "E" Else PosN = "W"
            Else
                If Q.Y > C.Y Then PosN = "S" Else PosN = "N"
            End If
            DisegnaPosN(False)
        End If
    End Sub

    ''' <summary>
    ''' Starting the timer hands all pointer tracking to tmrHover_Tick, which returns at once
    ''' whenever the pointer is outside picFoto.
    ''' </summary>
    Private Sub picFoto_MouseEnter(sender As Object, e As EventArgs) Handles picFoto.MouseEnter
        tmrHover.Enabled = True
    End Sub

    Private Sub picFoto_MouseLeave(sender As Object, e As EventArgs) Handles picFoto.MouseLeave
        ' A frozen magnifier stays as it is while the pointer goes into it.
        If picStones.ClientRectangle.Contains(picStones.PointToClient(Control.MousePosition)) And Not IsNothing(fraPartita.Tag) Then
            ' The restore is deferred. picStones_MouseLeave clears this flag and calls
            ' RipristinaMiniGoban when the pointer later leaves the magnifier.
            AnnullaRipristinoMiniGoban = True
        Else
            EliminaToolTip()
            ' UltimoZoom of (-1, -1) means no zoom has been drawn, so there is nothing to restore.
            If UltimoZoom <> New Point(-1, -1) Then RipristinaMiniGoban()
        End If
    End Sub

    Private Sub picStones_MouseDown(sender As Object, e As MouseEventArgs) Handles picStones.MouseDown
        If cmdConferma.Visible And UltimoZoom <> New Point(-1, -1) Then
            ' The magnifier (centred in picStones) shows the image 5 times larger, centred on UltimoZoom.
            Dim P As Point = UltimoZoom + New Size((e.X - picStones.Width \ 2) \ Zoom, (e.Y - picStones.Height \ 2) \ Zoom)
            Ricalibra(P)
            ' The new image point is scaled back to control coordinates for DisegnaZoom, the
            ' inverse of the scaling in picFoto_Click.
            DisegnaZoom(New PointF(CSng(P.X * picFoto.Width / picFoto.Image.Width), CSng(P.Y * picFoto.Height / picFoto.Image.Height)), True, True)
        End If
    End Sub

    Private Sub picStones_MouseLeave(sender As Object, e As EventArgs) Handles picStones.MouseLeave
        If AnnullaRipristinoMiniGoban Then
            AnnullaRipristinoMiniGoban = False
            RipristinaMiniGoban()
        End If
    End Sub

    Private Sub tabContenitore_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles tabContenitore.Selecting
        ' The error tab opens only in error state (Enabler sets TabSelezionabili).
        If e.TabPage Is tabErrori And Not TabSelezionabili Then e.Cancel = True
    End Sub

    Private Sub tabErrori_Resize(sender As Object, e As EventArgs) Handles tabErrori.Resize
        ' The visible error buttons share the free width right of lblSituazione.
        Dim Bottoni() As Button = {cmdPasso, cmdIgnora, cmdPrimaMossa, cmdSecondaMossa, cmdDueMosse, cmdPrimaSequenza, cmdSecondaSequenza,
            cmdPrimaSeq4, cmdSecondaSeq4, cmdTerzaSeq4, cmdQuartaSeq4, cmdPassoMossa, cmdMossa1PassoMossa2, cmdMossa2PassoMossa1,
            cmdScarta, cmdRicalibra, cmdRianalizza}
        Dim Visibili As New List(Of Button)
        For Each b As Button In Bottoni
            If b.Visible Then Visibili.Add(b)
        Next
        ' With no visible button the width division below would divide by zero, so nothing is laid
        ' out.
        If Visibili.Count = 0 Then Exit Sub
        Dim x As Integer = lblSituazione.Right + 2
        ' With a client width of 900, lblSituazione.Right = 198 and three visible buttons, x = 200
        ' and w = (900 - 200 - 2) \ 3 = 232. The buttons start at 200, 432 and 664, each 230 wide,
        ' leaving 2-pixel gaps.
        Dim w As Integer = (tabErrori.ClientSize.Width - x - 2) \ Visibili.Count
        For i As Integer = 0 To Visibili.Count - 1
            Visibili(i).SetBounds(x + i * w, 6, w - 2, tabErrori.ClientSize.Height - 11)
        Next
    End Sub

    Private Sub tmrArresta_Tick(sender As Object, e As EventArgs) Handles tmrArresta.Tick
        ' Hold-to-stop: cmdArresta counts -5 up to 0, one step an interval since the press (a busy
        ' run may tick late), then the run is stopped.
        Static Premuto As DateTime
        ' A text of "-5" marks the first tick after the press. The reference time is set one
        ' interval back, so both terms below give -4 on that tick.
        If cmdArresta.Text = "-5" Then Premuto = Now.AddMilliseconds(-tmrArresta.Interval)
        ' n is the larger of one step past the shown count and the count that elapsed time calls
        ' for, so late ticks catch up. If the button shows -4 and 3.2 intervals have passed, n =
        ' max(-3, -5 + 3) = -2.
        Dim n As Integer = Math.Max(CInt(Val(cmdArresta.Text)) + 1, -5 + CInt(Int((Now - Premuto).TotalMilliseconds / tmrArresta.Interval)))
        If n >= 0 Then
            tmrArresta.Enabled = False : cmdArresta.Text = ""
            Semaforo = Rosso
        Else
            cmdArresta.Text = Format(n)
        End If
    End Sub

    ''' <summary>
    ''' While Status is "Error", each tick swaps the image between bottom left and bottom right,
    ''' with Tag holding the current side. A Tag that is neither "&lt;" nor "&gt;" goes to the left
    ''' first. Any other status stops the timer and centres the image.
    ''' </summary>
    Private Sub tmrLabel_Tick(sender As Object, e As EventArgs) Handles tmrLabel.Tick
        If Status <> "Error" Then
            tmrLabel.Enabled = False : lblSituazione.ImageAlign = ContentAlignment.BottomCenter
        ElseIf CStr(lblSituazione.Tag) = "<" Then
            lblSituazione.Tag = ">" : lblSituazione.ImageAlign = ContentAlignment.BottomRight
        Else
            lblSituazione.Tag = "<" : lblSituazione.ImageAlign = ContentAlignment.BottomLeft
        End If
    End Sub

    ''' <summary>
    ''' Pointer position from the previous tmrHover tick, in picFoto client coordinates. The same
    ''' value on two ticks means the pointer is resting.
    ''' </summary>
    Private UltimoPuntatore As Point

    Private Sub tmrHover_Tick(sender As Object, e As EventArgs) Handles tmrHover.Tick
        ' Follows the pointer over picFoto: the magnifier during calibration, otherwise the tooltip
        ' of the grid point once the pointer rests.
        Dim P As Point = picFoto.PointToClient(Control.MousePosition)
        ' On these early exits UltimoPuntatore keeps its old value.
        If Not picFoto.ClientRectangle.Contains(P) Or IsNothing(picFoto.Image) Or NxN <= 0 Then Exit Sub
        If cmdConferma.Visible Then
            ' Redraws only when the pointer has moved since the last tick, and passes both flags
            ' as False, unlike the click handlers.
            If P <> UltimoPuntatore And Not IsNothing(FileAttuale) Then DisegnaZoom(P, False, False)
        ElseIf CStr(lblToolTip.Tag) = "Show" And P = UltimoPuntatore Then
            Dim Q As New Point(CInt(P.X * picFoto.Image.Width / picFoto.Width), CInt(P.Y * picFoto.Image.Height / picFoto.Height))
            ' When chkRettifica is checked, the image point goes through FotoDaQ before
            ' PdVGobanDaFoto turns it into the grid point given to ToolTipFoto.
            If chkRettifica.Checked Then Q = FotoDaQ(Q)
            ToolTipFoto(PdVGobanDaFoto(Q, LatoOrtogonale))
            ' The label is placed 16 pixels right of and below the pointer in form coordinates,
            ' then clamped inside the form. On an 800-wide form with a 120-wide label, X = 750
            ' becomes 680, and negative values become 0.
            ToolTipP = PointToClient(Control.MousePosition) + New Size(16, 16)
            ToolTipP.X = Math.Max(0, Math.Min(ToolTipP.X, ClientSize.Width - lblToolTip.Width))
            ToolTipP.Y = Math.Max(0, Math.Min(ToolTipP.Y, ClientSize.Height - lblToolTip.Height))
            lblToolTip.Location = Point.Round(ToolTipP) : lblToolTip.BringToFront()
        End If
        ' Stored after the checks, so the next tick can compare against this position.
        UltimoPuntatore = P
    End Sub

    Private Sub trbPausa_ValueChanged(sender As Object, e As EventArgs) Handles trbPausa.ValueChanged
        ' Slider value v gives 2^(v-1)/2 seconds: 1 gives 0.5, 2 gives 1 and 4 gives 4. Only v = 2
        ' yields exactly one, hence the singular text.
        lblPausa.Text = D("Pause between pictures: ", -1) & Format(CInt(2 ^ (trbPausa.Value - 1)) / 2)
        If trbPausa.Value = 2 Then lblPausa.Text &= D(" second.", -1) Else lblPausa.Text &= D(" seconds.", -1)
    End Sub

    Private Sub trbMosse_Scroll(sender As Object, e As EventArgs) Handles trbMosse.Scroll
        ' As cmdMiniGoban_Click, for the photo the slider points at.
        Numero = trbMosse.Value : Mosse = If(Numero = NumeroAttuale, MossaAttuale, Partita.Precedenti(Numero) + 1)
        MostraCella(Mosse)
        cmdMiniGoban_Click(trbMosse, e)
    End Sub

#Region "File"
    ''' <summary>
    ''' The first file may also be a .pk analysis, which txtPrimoFile_TextChanged loads. The last
    ''' file accepts images only.
    ''' </summary>
    Private Sub txtPrimoFile_DoubleClick(sender As Object, e As EventArgs) Handles txtPrimoFile.DoubleClick
        dlgBrowser.Filter = D("JPEG images|*.jpg;*.jpeg|PhotoKifu analyses|*.pk|All files|*.*", -1)
        If txtPrimoFile.Enabled AndAlso dlgBrowser.ShowDialog() = DialogResult.OK Then txtPrimoFile.Text = dlgBrowser.FileName
    End Sub
    Private Sub txtUltimoFile_DoubleClick(sender As Object, e As EventArgs) Handles txtUltimoFile.DoubleClick
        dlgBrowser.Filter = D("JPEG images|*.jpg;*.jpeg|All files|*.*", -1)
        If txtUltimoFile.Enabled AndAlso dlgBrowser.ShowDialog() = DialogResult.OK Then txtUltimoFile.Text = dlgBrowser.FileName
    End Sub

    Private Sub txtFile_DragEnter(sender As Object, e As DragEventArgs) Handles txtPrimoFile.DragEnter, txtUltimoFile.DragEnter
        ' Data other than files leaves Effect at None, so no drop follows.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.All
    End Sub
    ''' <summary>
    ''' Drops count only while Status is "Start". If the data is not a string array, On Error Resume
    ''' Next skips the assignment, t stays empty and the box keeps its text. Of several dropped
    ''' files, only the first is used.
    ''' </summary>
    Private Sub txtFile_DragDrop(sender As Object, e As DragEventArgs) Handles txtPrimoFile.DragDrop, txtUltimoFile.DragDrop
        Dim t As String = ""
        If Status <> "Start" Then Exit Sub
        On Error Resume Next
        t = CType(e.Data.GetData(DataFormats.FileDrop), String())(0)
        On Error GoTo 0
        If t <> "" Then CType(sender, TextBox).Text = t
    End Sub

    Private Sub txtPrimoFile_TextChanged(sender As Object, e As EventArgs) Handles txtPrimoFile.TextChanged
        FileChanged(True)
        ' The extension test ignores case, and the path must already exist before CaricaPK runs.
        ' FileChanged(True) comes first on every edit.
        If txtPrimoFile.Text.ToLower.EndsWith(".pk") AndAlso File.Exists(txtPrimoFile.Text) Then CaricaPK(txtPrimoFile.Text)
    End Sub
    Private Sub txtUltimoFile_TextChanged(sender As Object, e As EventArgs) Handles txtUltimoFile.TextChanged
        FileChanged(True)
    End Sub
    Private Sub txtFile_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPrimoFile.KeyPress, txtUltimoFile.KeyPress
        ' Characters that no file path holds are dropped.
        If InStr("""*?<>|", e.KeyChar) > 0 Then e.KeyChar = ChrW(0)
    End Sub
#End Region

#Region "Dettagli della partita"
    ''' <summary>
    ''' Selecting all on entry means typing replaces the whole value.
    ''' </summary>
    Private Sub txt_Enter(sender As Object, e As EventArgs) Handles txtBianco.Enter, txtByoyomi.Enter, txtDPI.Enter, txtData.Enter, txtEvento.Enter,
            txtLarghezza.Enter, txtLuogo.Enter, txtNero.Enter, txtTeamBianco.Enter, txtTeamNero.Enter, txtTempo.Enter, txtTitolo.Enter, txtTurno.Enter,
            txtPrimoFile.Enter, txtUltimoFile.Enter
        CType(sender, TextBox).SelectAll()
    End Sub

    ''' <summary>
    ''' Backspace (ChrW(8)) passes untouched. Any other key is replaced by what NoCaratteriVietati
    ''' returns, and vbNullChar drops the key.
    ''' </summary>
    Private Sub txtNomeFile_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBianco.KeyPress, txtNero.KeyPress, txtLuogo.KeyPress,
            txtEvento.KeyPress, txtTurno.KeyPress, txtTitolo.KeyPress
        ' These details name the output files.
        If e.KeyChar <> ChrW(8) Then e.KeyChar = NoCaratteriVietati(e.KeyChar)
    End Sub
    Private Sub txtSGF_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTeamBianco.KeyPress, txtTeamNero.KeyPress, txtByoyomi.KeyPress
        ' Brackets delimit SGF property values.
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = ChrW(0)
    End Sub
    ''' <summary>
    ''' Only digits and Backspace pass. Replacing KeyChar with ChrW(0) drops the key. Pasted text
    ''' does not go through KeyPress, so txtTempo_Leave checks the whole value.
    ''' </summary>
    Private Sub txtTempo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTempo.KeyPress
        If e.KeyChar <> ChrW(8) And (e.KeyChar < "0" Or e.KeyChar > "9") Then e.KeyChar = ChrW(0)
    End Sub
    Private Sub txtData_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtData.KeyPress
        ' Allows the "-" separators of the yyyy-MM-dd form that txtData_Leave checks.
        If e.KeyChar <> ChrW(8) And e.KeyChar <> "-" And (e.KeyChar < "0" Or e.KeyChar > "9") Then e.KeyChar = ChrW(0)
    End Sub
    Private Sub txtKifu_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLarghezza.KeyPress, txtDPI.KeyPress
        Dim t As TextBox = CType(sender, TextBox)
        ' The comma is mapped first, so both decimal keys give the same dot, and the next test
        ' sees it as a dot. A second dot is refused: in "12.5", typing "," adds nothing.
        If e.KeyChar = "," Then e.KeyChar = "."
        If e.KeyChar <> ChrW(8) And e.KeyChar <> "." And (e.KeyChar < "0" Or e.KeyChar > "9") Then e.KeyChar = ChrW(0)
        If e.KeyChar = "." And InStr(t.Text, ".") > 0 Then e.KeyChar = ChrW(0)
    End Sub

    Private Sub txt_Leave(sender As Object, e As EventArgs) Handles txtBianco.Leave, txtNero.Leave, txtLuogo.Leave, txtEvento.Leave, txtTurno.Leave,
            txtTitolo.Leave, txtTeamBianco.Leave, txtTeamNero.Leave, txtByoyomi.Leave
        Dim t As TextBox = CType(sender, TextBox)
        ' Assigning a different Text raises TextChanged, so the file-naming fields refresh chkSGF
        ' again.
        t.Text = Trim(t.Text)
    End Sub
    Private Sub txtKifu_Leave(sender As Object, e As EventArgs) Handles txtLarghezza.Leave, txtDPI.Leave
        CheckDimensioneKifu()
    End Sub
    Private Sub txtTempo_Leave(sender As Object, e As EventArgs) Handles txtTempo.Leave
        ' A whole number of seconds, or nothing.
        txtTempo.Text = Trim(txtTempo.Text)
        ' The Like pattern has one # per character, so "120" passes, while "1 2" or "12a" is
        ' cleared with a beep.
        If txtTempo.Text <> "" And Not txtTempo.Text Like New String("#"c, Len(txtTempo.Text)) Then Beep() : txtTempo.Text = ""
    End Sub
    Private Sub txtData_Leave(sender As Object, e As EventArgs) Handles txtData.Leave
        Dim d As Date
        txtData.Text = Trim(txtData.Text)
        ' Only an exact invariant yyyy-MM-dd value that is a real day passes. A one-digit month,
        ' or a day past the end of its month, clears the field.
        If txtData.Text <> "" And Not Date.TryParseExact(txtData.Text, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
            Beep() : txtData.Text = ""
        End If
        ' chkSGF is refreshed after the value may have been cleared.
        chkSGF.Text = WriteTo()
    End Sub

    ''' <summary>
    ''' The details that name the output files drop what NoCaratteriVietati rejects and refresh
    ''' the SGF path shown by chkSGF.
    ''' </summary>
    Private Sub DettaglioNomeFile(ByVal t As TextBox)
        Dim s As String = ""
        For Each c As Char In t.Text
            If NoCaratteriVietati(c) <> vbNullChar Then s &= c
        Next
        ' Resetting Text raises TextChanged once more, which finds nothing left to remove and
        ' stops there. The caret goes to the end because the whole text is replaced.
        If s <> t.Text Then t.Text = s : t.SelectionStart = Len(s)
        chkSGF.Text = WriteTo()
    End Sub
    ''' <summary>
    ''' Each file-naming field goes through DettaglioNomeFile, which also catches pasted characters
    ''' that KeyPress never sees.
    ''' </summary>
    Private Sub txtBianco_TextChanged(sender As Object, e As EventArgs) Handles txtBianco.TextChanged
        DettaglioNomeFile(txtBianco)
    End Sub
    Private Sub txtNero_TextChanged(sender As Object, e As EventArgs) Handles txtNero.TextChanged
        DettaglioNomeFile(txtNero)
    End Sub
    Private Sub txtLuogo_TextChanged(sender As Object, e As EventArgs) Handles txtLuogo.TextChanged
        DettaglioNomeFile(txtLuogo)
    End Sub
    Private Sub txtEvento_TextChanged(sender As Object, e As EventArgs) Handles txtEvento.TextChanged
        DettaglioNomeFile(txtEvento)
    End Sub
    Private Sub txtTurno_TextChanged(sender As Object, e As EventArgs) Handles txtTurno.TextChanged
        DettaglioNomeFile(txtTurno)
    End Sub
    Private Sub txtTitolo_TextChanged(sender As Object, e As EventArgs) Handles txtTitolo.TextChanged
        DettaglioNomeFile(txtTitolo)
    End Sub
    ''' <summary>
    ''' Only the path is refreshed here; the date itself is checked on Leave.
    ''' </summary>
    Private Sub txtData_TextChanged(sender As Object, e As EventArgs) Handles txtData.TextChanged
        chkSGF.Text = WriteTo()
    End Sub
    Private Sub txtTeamBianco_TextChanged(sender As Object, e As EventArgs) Handles txtTeamBianco.TextChanged
        ' Removes pasted brackets. The assignment raises TextChanged again, which then finds none.
        If txtTeamBianco.Text.IndexOfAny({"["c, "]"c}) >= 0 Then txtTeamBianco.Text = txtTeamBianco.Text.Replace("[", "").Replace("]", "")
    End Sub
    Private Sub txtTeamNero_TextChanged(sender As Object, e As EventArgs) Handles txtTeamNero.TextChanged
        If txtTeamNero.Text.IndexOfAny({"["c, "]"c}) >= 0 Then txtTeamNero.Text = txtTeamNero.Text.Replace("[", "").Replace("]", "")
    End Sub
#End Region
End Class
