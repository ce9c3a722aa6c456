' Handles the main window's events: answer buttons that set Risposta, saving of the game analysis,
' flat repainting of group box frames, layout on resize, keyboard control of the grid calibration
' and the zoomed corner, and editing of the move list grid. Load stores design-time sizes in
' control Tags and in the DR array, which fraInformazioni_Resize later reads, and builds cosine,
' sine and 0–255 curve tables. The handlers share form-level state such as Numero, NxN, NN1,
' Goban, Status and Evidenzia. Begin-edit snapshots the move list so end-edit can detect a change
' and rebuild the structure.
Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SavePK reports through its return value and its ByRef flag: a leading space marks a message
    ''' rather than a file path, and esiste is set when the analysis was already in the file.
    ''' </summary>
    Private Sub cmdSavePK_Click(sender As Object, e As EventArgs) Handles cmdSavePK.Click
        Dim esiste As Boolean = False
        Dim s As String = SavePK(True, esiste)
        If s.StartsWith(" ") Then
            ' A user cancellation is the one message not shown; any other space-prefixed result is
            ' an error, shown with the leading space trimmed.
            If s <> D(" Game analysis saving was cancelled by user.", -1) Then
                MsgBox(Trim(s), MsgBoxStyle.Exclamation, D("PhotoKifu - Elaboration", -1))
            End If
        Else
            If esiste Then
                MsgBox(D("Game analysis already existing in the file:", -1) & vbCrLf & Chr(34) & s & Chr(34), MsgBoxStyle.Information, D("PhotoKifu - Elaboration", -1))
            Else
                MsgBox(D("Game analysis saved in the file:", -1) & vbCrLf & Chr(34) & s & Chr(34), MsgBoxStyle.Information, D("PhotoKifu - Elaboration", -1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each answer button sets Risposta only when RegoleImpostate() returns True, so a click has no
    ''' effect until that check passes.
    ''' </summary>
    Private Sub cmdScarta_Click(sender As Object, e As EventArgs) Handles cmdScarta.Click
        If RegoleImpostate() Then Risposta = R_Scarta
    End Sub

    Private Sub cmdSecondaMossa_Click(sender As Object, e As EventArgs) Handles cmdSecondaMossa.Click
        If RegoleImpostate() Then Risposta = 4
    End Sub

    Private Sub cmdSecondaSeq4_Click(sender As Object, e As EventArgs) Handles cmdSecondaSeq4.Click
        If RegoleImpostate() Then Risposta = 9
    End Sub

    Private Sub cmdSecondaSequenza_Click(sender As Object, e As EventArgs) Handles cmdSecondaSequenza.Click
        If RegoleImpostate() Then Risposta = 7
    End Sub

    Private Sub cmdTerzaSeq4_Click(sender As Object, e As EventArgs) Handles cmdTerzaSeq4.Click
        If RegoleImpostate() Then Risposta = R_TerzaSeq4
    End Sub

    Private Sub cmdTogli_Click(sender As Object, e As EventArgs) Handles cmdTogli.Click
        ' r is overwritten after the removal; this first read only requires a current cell to
        ' exist.
        Dim r As Integer = lstMosse.CurrentCell.RowIndex
        ' And evaluates every test. The last grid row is the new row, so only a single selected
        ' cell on a real move row can be removed.
        If lstMosse.SelectedCells.Count = 1 And lstMosse.Rows.Count > 1 And _
        lstMosse.CurrentCell.RowIndex <= lstMosse.Rows.Count - 2 Then
            lstMosse.Rows.RemoveAt(lstMosse.CurrentCell.RowIndex)
            ' After RemoveAt the current cell sits on the row that followed the removed one, which
            ' becomes the row to reselect and scroll to.
            r = lstMosse.CurrentCell.RowIndex
            Mosse -= 1 : MossaAttuale -= 1
            ' Both counters drop by one before the rebuild, so RicostruzioneStruttura sees the
            ' shortened list.
            RicostruzioneStruttura()
            lstMosse.CurrentCell = lstMosse.Rows(r).Cells(1)
            lstMosse.FirstDisplayedScrollingRowIndex = r
            ' Calling the selection and click handlers directly refreshes the views as if the user
            ' had clicked the new current row's column 1.
            lstMosse_SelectionChanged(Me, System.EventArgs.Empty)
            lstMosse_CellClick(Me, New DataGridViewCellEventArgs(1, r))
        End If
    End Sub

    Private Sub fraFlusso_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles fraFlusso.Paint
        Dim g As Graphics = e.Graphics

        ' The frame is redrawn by DrawFlattedGroupBox in black with width 1; the other group boxes
        ' use the same call.
        DrawFlattedGroupBox(g, Me.fraFlusso, Color.Black, 1)
    End Sub

    Private Sub fraFoto_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles fraFoto.Paint
        Dim g As Graphics = e.Graphics

        DrawFlattedGroupBox(g, Me.fraFoto, Color.Black, 1)
    End Sub

    Private Sub fraInformazioni_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles fraInformazioni.Paint
        Dim g As Graphics = e.Graphics

        DrawFlattedGroupBox(g, Me.fraInformazioni, Color.Black, 1)
    End Sub

    Private Sub fraInformazioni_Resize(sender As Object, e As System.EventArgs) Handles fraInformazioni.Resize
        Dim w(4), x As Integer

        ' DR holds the design-time positions and widths taken in frmMain_Load; x is the width
        ' gained since then. The two must use the same DR indices. Before Load (Mono scales the
        ' form for its font in InitializeComponent) there is nothing to add to.
        If DR(0) = 0 Then Exit Sub
        ' Worked example for x = 120: the first row gives 40, 20, 40 and a remainder of 20, so the
        ' widths grow by exactly x. Integer division truncates, and the last field takes the
        ' remainder.
        x = fraInformazioni.Width - DR(0)
        w(0) = x \ 3 : w(1) = x \ 6 : w(2) = x \ 3
        w(3) = x - w(0) - w(1) - w(2)
        txtBianco.Left = DR(3) : txtBianco.Width = DR(2) + w(0)
        lblBianco.Left = txtBianco.Left + DR(1)
        cboRankBianco.Left = DR(4) + w(0)
        txtTeamBianco.Left = DR(6) + w(0) : txtTeamBianco.Width = DR(5) + w(1)
        lblTeamBianco.Left = txtTeamBianco.Left + DR(1)
        txtNero.Left = DR(8) + w(0) + w(1) : txtNero.Width = DR(7) + w(2)
        lblNero.Left = txtNero.Left + DR(1)
        cboRankNero.Left = DR(9) + w(0) + w(1) + w(2)
        txtTeamNero.Left = DR(11) + w(0) + w(1) + w(2) : txtTeamNero.Width = DR(10) + w(3)
        lblTeamNero.Left = txtTeamNero.Left + DR(1)

        ' Second row with x = 120: 12, 12, 24, 12 and a remainder of 60 for txtByoyomi. Each
        ' field's left edge moves by the sum of the gains of the fields before it.
        w(0) = x \ 10 : w(1) = x \ 10 : w(2) = x \ 5 : w(4) = x \ 10
        w(3) = x - w(0) - w(1) - w(2) - w(4)
        cboKomi.Left = DR(12) : cboKomi.Width = DR(13) + w(0)
        lblKomi.Left = cboKomi.Left + DR(1)
        cboHandicap.Left = DR(14) + w(0)
        lblHandicap.Left = cboHandicap.Left + DR(1)
        cboRegole.Left = DR(15) + w(0) : cboRegole.Width = DR(16) + w(1)
        lblRegole.Left = cboRegole.Left + DR(1)
        txtTempo.Left = DR(17) + w(0) + w(1) : txtTempo.Width = DR(18) + w(2)
        lblTempo.Left = txtTempo.Left + DR(1)
        txtByoyomi.Left = DR(19) + w(0) + w(1) + w(2) : txtByoyomi.Width = DR(20) + w(3)
        lblByoyomi.Left = txtByoyomi.Left + DR(1)
        cboEsito.Left = DR(21) + w(0) + w(1) + w(2) + w(3) : cboEsito.Width = DR(22) + w(4)
        lblEsito.Left = cboEsito.Left + DR(1)

        ' Third row with x = 120: 12, 24, 24, 12 and a remainder of 48 for txtTitolo. Labels stay
        ' DR(1) to the right of their box in all rows.
        w(0) = x \ 10 : w(1) = x \ 5 : w(2) = x \ 5 : w(3) = x \ 10
        w(4) = x - w(0) - w(1) - w(2) - w(3)
        txtLuogo.Left = DR(23) : txtLuogo.Width = DR(24) + w(0)
        lblLuogo.Left = txtLuogo.Left + DR(1)
        txtData.Left = DR(25) + w(0) : txtData.Width = DR(26) + w(1)
        lblData.Left = txtData.Left + DR(1)
        txtEvento.Left = DR(27) + w(0) + w(1) : txtEvento.Width = DR(28) + w(2)
        lblEvento.Left = txtEvento.Left + DR(1)
        txtTurno.Left = DR(29) + w(0) + w(1) + w(2) : txtTurno.Width = DR(30) + w(3)
        lblTurno.Left = txtTurno.Left + DR(1)
        txtTitolo.Left = DR(31) + w(0) + w(1) + w(2) + w(3) : txtTitolo.Width = DR(32) + w(4)
        lblTitolo.Left = txtTitolo.Left + DR(1)
    End Sub

    Private Sub fraPartita_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles fraPartita.Paint
        Dim g As Graphics = e.Graphics

        DrawFlattedGroupBox(g, Me.fraPartita, Color.Black, 1)
    End Sub

    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' The first-file box gets focus each time the window is activated, and again when it is
        ' first shown.
        txtPrimoFile.Focus()
    End Sub

    ''' <summary>
    ''' End terminates the whole process, so nothing after the form closes keeps running.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user asks for confirmation, and No is the default button.
        ' Other close reasons skip the question and the cleanup below.
        If e.CloseReason = CloseReason.UserClosing Then
            If MsgBox(D("Exit PhotoKifu", -1) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "PhotoKifu") = MsgBoxResult.No Then
                e.Cancel = True
            Else
                ' Cleanup order: files first, then settings, then controls.
                PuliziaFile(False)
                SaveINI()
                PuliziaControlli()
            End If
        End If
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' HSee and FHTee follow the Control and Alt keys while a key is held; KeyUp puts them back
        ' to False and True.
        HSee = e.Control
        FHTee = Not e.Alt

        If e.KeyCode = Keys.F1 Then
            Try
                ' F1 opens the PDF in HomePath; if starting it fails, a beep replaces the error.
                Process.Start(HomePath & D("ReadMe.EN", -1) & ".pdf")
            Catch ex As Exception
                Beep()
            End Try
        End If
        If e.KeyCode = Keys.F2 Then Call cmdInfo_Click(Me, System.EventArgs.Empty)
    End Sub

    Private Sub frmMain_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape matters only while the calibration button is visible. With Hoshi empty it cycles
        ' the grid; otherwise it only changes the prompt and restores the grid.
        If Asc(e.KeyChar) = 27 And cmdConferma.Visible Then
            If Hoshi = "" Then
                RipristinaMiniGoban()
                ' NN1 is the board size minus one. The cases cycle 9→13→19→9. When computed
                ' spacing is on, the first Escape turns it off and keeps the size; the next one
                ' changes the size.
                Select Case NN1
                    Case 8
                        If SpaziaturaHT Then
                            SpaziaturaHT = False
                        Else
                            NxN = 13
                            ' Computed spacing is turned on for the new size only when SpaziHT(19,
                            ' 0) equals that size and all four entries of row NxN-1 are positive.
                            ' And evaluates every test.
                            SpaziaturaHT = SpaziHT(19, 0) = NxN And SpaziHT(NxN - 1, 0) > 0 And SpaziHT(NxN - 1, 1) > 0 And SpaziHT(NxN - 1, 2) > 0 And SpaziHT(NxN - 1, 3) > 0
                        End If
                    Case 12
                        If SpaziaturaHT Then
                            SpaziaturaHT = False
                        Else
                            NxN = 19
                            SpaziaturaHT = SpaziHT(19, 0) = NxN And SpaziHT(NxN - 1, 0) > 0 And SpaziHT(NxN - 1, 1) > 0 And SpaziHT(NxN - 1, 2) > 0 And SpaziHT(NxN - 1, 3) > 0
                        End If
                    Case 18
                        If SpaziaturaHT Then
                            SpaziaturaHT = False
                        Else
                            NxN = 9
                            SpaziaturaHT = SpaziHT(19, 0) = NxN And SpaziHT(NxN - 1, 0) > 0 And SpaziHT(NxN - 1, 1) > 0 And SpaziHT(NxN - 1, 2) > 0 And SpaziHT(NxN - 1, 3) > 0
                        End If
                End Select
                ' NN1 must follow NxN before the corners below are copied, because they are placed
                ' at indices 0 and NN1.
                NN1 = NxN - 1
                cmdConferma.Text = D("&Verify alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys.", -1) & " " & D("<Esc> to change the grid (at the moment: ", -1) & Format(NxN, "") & "x" & Format(NxN, "")
                If SpaziaturaHT Then cmdConferma.Text &= D(", computed spacing).", -1) Else cmdConferma.Text &= D(", projective spacing).", -1)
                InizializzaMiniGoban() : DisegnaMiniGoban(0, -1, -1, True)
            Else
                cmdConferma.Text = D("&Verify alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys.", -1) & vbCrLf & D("<Esc> to restore the grid.", -1)
            End If
            ' The four grid corners come back from the stored vertices of photo Numero, then
            ' CalcolaGriglia rebuilds the grid between them.
            For i As Integer = 0 To 1
                For j As Integer = 0 To 1
                    Goban(i * NN1, j * NN1) = Partita.Vertici(i, j, Numero)
                Next j
            Next i
            CalcolaGriglia(False)
            DisegnaGrigliaCalibrazione(True, True)
        End If
    End Sub

    Private Sub frmMain_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' j starts as the current photo number and names the snapshot file.
        Dim pp As Point, j As Integer = Numero
        HSee = False : FHTee = True
        ' A Point in fraPartita.Tag means a grid corner is being adjusted; without one, the arrows
        ' slide the whole board inside the extended grid during calibration.
        If IsNothing(fraPartita.Tag) Then
            If cmdConferma.Visible Then
                Select Case e.KeyCode
                    Case Keys.Right
                        ' A slide is allowed only while the window stays within the 35 extended
                        ' positions and the next extended line has a nonzero point. If the shifted
                        ' board leaves the photo, the index is put back.
                        If GobanEstInd.X < 35 - NN1 AndAlso GobanEsteso(NxN + GobanEstInd.X, 0).RH <> New PointF(0, 0) Then
                            GobanEstInd.X += 1 : Call ShiftGoban()
                            If Not CheckGobanDentroFoto() Then GobanEstInd.X -= 1 Else DisegnaGrigliaCalibrazione(True, True)
                        End If
                    Case Keys.Up
                        If GobanEstInd.Y > 0 AndAlso GobanEsteso(GobanEstInd.Y - 1, 1).RH <> New PointF(0, 0) Then
                            GobanEstInd.Y -= 1 : Call ShiftGoban()
                            If Not CheckGobanDentroFoto() Then GobanEstInd.Y += 1 Else DisegnaGrigliaCalibrazione(True, True)
                        End If
                    Case Keys.Left
                        If GobanEstInd.X > 0 AndAlso GobanEsteso(GobanEstInd.X - 1, 0).RH <> New PointF(0, 0) Then
                            GobanEstInd.X -= 1 : Call ShiftGoban()
                            If Not CheckGobanDentroFoto() Then GobanEstInd.X += 1 Else DisegnaGrigliaCalibrazione(True, True)
                        End If
                    Case Keys.Down
                        If GobanEstInd.Y < 35 - NN1 AndAlso GobanEsteso(GobanEstInd.Y + NxN, 1).RH <> New PointF(0, 0) Then
                            GobanEstInd.Y += 1 : Call ShiftGoban()
                            If Not CheckGobanDentroFoto() Then GobanEstInd.Y -= 1 Else DisegnaGrigliaCalibrazione(True, True)
                        End If
                End Select
                cmdConferma.Select()
            End If
        Else
            ' The Tag holds grid indices; Goban turns them into the photo pixel that the arrows
            ' move by one, clamped to the image bounds.
            pp = CType(fraPartita.Tag, Point)
            pp = Goban(pp.X, pp.Y)
            Select Case e.KeyCode
                Case Keys.Right : If pp.X < FileAttuale.Width - 1 Then pp.X += 1
                Case Keys.Up : If pp.Y > 0 Then pp.Y -= 1
                Case Keys.Left : If pp.X > 0 Then pp.X -= 1
                Case Keys.Down : If pp.Y < FileAttuale.Height - 1 Then pp.Y += 1
            End Select
            cmdConferma.Select() : Call Ricalibra(pp)
            ' Photo pixels are scaled to picture box coordinates. For example, x = 1000 in a
            ' 2000-pixel-wide image shown 500 wide gives 250.
            DisegnaZoom(New PointF(CSng(pp.X * picFoto.Width / picFoto.Image.Width), CSng(pp.Y * picFoto.Height / picFoto.Image.Height)), True, True)
        End If

        ' While the black-position button is visible, the arrow keys also set PosN to a compass
        ' letter.
        If cmdPosizioneNero.Visible Then
            Select Case e.KeyCode
                Case Keys.Right : PosN = "E"
                Case Keys.Down : PosN = "S"
                Case Keys.Left : PosN = "W"
                Case Keys.Up : PosN = "N"
            End Select
            DisegnaPosN(False)
        End If

        If e.KeyCode = Keys.Snapshot Then ' Print screen
            Try
                If Status <> "Kifu" Then
                    Cursor = Cursors.WaitCursor
                    ' In Pause or Error the snapshot is numbered one below the current photo.
                    If Status = "Pause" Or Status = "Error" Then j -= 1
                    ' NomeFileNuovo gets the base name and extension. Backslashes become the
                    ' platform's separator, so the path also works on Unix-like systems.
                    picFoto.Image.Save(NomeFileNuovo(HomePath & "temp\Snapshot [" & D("Photo ", -1) & Format(j, ""), ".png").Replace("\", IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Png)
                Else
                    Beep()
                End If
            Catch ex As Exception
            End Try
            ' Any failure while saving is ignored silently, and the cursor is always restored.
            Cursor = Cursors.Default
        End If
    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim s As Double, y As Double = Math.Exp(2.5), i As Integer
        Dizionari()
        HomePath = Application.StartupPath
        If Strings.Right(HomePath, 1) <> "\" Then HomePath &= "\"  ' Paranoia.

        ' Tables indexed by whole degrees 0 to 360, converted through RadToDeg.
        For i = 0 To 360 : Cos(i) = Math.Cos(i / RadToDeg) : Sin(i) = Math.Sin(i / RadToDeg) : Next i
        ' Dprb keeps the form's width minus the progress bar's width, so Resize can hold that
        ' margin fixed.
        Dprb = Me.Width - prbWork.Width
        picStones.Image = New Bitmap(287, 287)
        picFoto.Image = picFoto.InitialImage
        chkSGF.Text = WriteTo()

        Call EarReddeningMove()

        ' Each top-level control and each direct child of a group box gets its design size as
        ' "width-height" in Tag; the group boxes themselves are not tagged.
        For Each c As Control In Me.Controls
            If TypeOf c Is GroupBox Then
                For Each g As Control In c.Controls
                    g.Tag = Format(g.Width, "") & "-" & Format(g.Height, "")
                Next
            Else
                c.Tag = Format(c.Width, "") & "-" & Format(c.Height, "")
            End If
        Next c

        ' Curve check: s = 0 gives log(y)/5 = 0.5, so 0; s = 1 gives log(1/y)/5 = -0.5, so 255; s
        ' = 0.5 gives log(1) = 0, so 127.5, which Math.Round makes 128.
        For i = 0 To 255
            s = i / 255
            Sigmoid(i, 0) = Math.Round(255 * (1 / 2 - Math.Log((1 + y) / (1 + (y - 1) * s) - 1) / 5))
        Next i

        ' These captures must run before any fraInformazioni resize that should rearrange the
        ' fields, since that handler does nothing while DR(0) is zero.
        DR(0) = fraInformazioni.Width
        DR(1) = lblBianco.Left - txtBianco.Left
        DR(2) = txtBianco.Width
        DR(3) = txtBianco.Left
        DR(4) = cboRankBianco.Left
        DR(5) = txtTeamBianco.Width
        DR(6) = txtTeamBianco.Left
        DR(7) = txtNero.Width
        DR(8) = txtNero.Left
        DR(9) = cboRankNero.Left
        DR(10) = txtTeamNero.Width
        DR(11) = txtTeamNero.Left

        DR(12) = cboKomi.Left : DR(13) = cboKomi.Width
        DR(14) = cboHandicap.Left
        DR(15) = cboRegole.Left : DR(16) = cboRegole.Width
        DR(17) = txtTempo.Left : DR(18) = txtTempo.Width
        DR(19) = txtByoyomi.Left : DR(20) = txtByoyomi.Width
        DR(21) = cboEsito.Left : DR(22) = cboEsito.Width

        DR(23) = txtLuogo.Left : DR(24) = txtLuogo.Width
        DR(25) = txtData.Left : DR(26) = txtData.Width
        DR(27) = txtEvento.Left : DR(28) = txtEvento.Width
        DR(29) = txtTurno.Left : DR(30) = txtTurno.Width
        DR(31) = txtTitolo.Left : DR(32) = txtTitolo.Width

        MG(0) = New Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black))
        MG(1) = New Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black))
        ' Three black Emgu images sized like picStones are created before PuliziaFile(True) runs.
        MG(2) = New Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black)) : PuliziaFile(True)
        ' The rules box is set after LoadINI, so any value loaded into it earlier is replaced.
        LoadINI() : FileChanged(True) : cboRegole.Text = D("Japanese", -1)
        fraVisualizzazione.Text = D("Display (enabling these options will slow down PhotoKifu)", -1)
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Dim z As Integer
        ' Worked example: a 300-pixel-high picFoto gives (600+393)/1765 ≈ 0.56, clamped to 0.6, so
        ' FontRatio = 0.96 × image height / 300. At 686 pixels or more the factor reaches 1.6.
        If WindowState <> FormWindowState.Minimized And InStr("Run|Error|Pause", Status) > 0 Then
            FontRatio = 1.6 * Math.Min(Math.Max((2 * picFoto.Height + 393) / 1765, 0.6), 1) * picFoto.Image.Height / picFoto.Height
        End If
        If Dprb > 0 Then prbWork.Width = Me.Width - Dprb
        ' z is the gap between fraPartita and the tab container. For z = 40 the icon is 20 by 20,
        ' with its top 21 pixels below the frame.
        z = tabContenitore.Top - fraPartita.Top - fraPartita.Height
        If z > 24 Then
            picIcona.Width = z \ 2 : picIcona.Height = z \ 2
            picIcona.Left = fraPartita.Left + (fraPartita.Width - picIcona.Width) \ 2
            picIcona.Top = fraPartita.Top + fraPartita.Height + (z - picIcona.Height) \ 2 + 11
            If picIcona.Visible = False Then picIcona.Visible = True
        Else
            If picIcona.Visible Then picIcona.Visible = False
        End If

        cmdPosizioneNero.Top = (picFoto.Height - cmdPosizioneNero.Height) \ 2
        cmdPosizioneNero.Left = (picFoto.Width - cmdPosizioneNero.Width) \ 2
        ' A pixel readout ("Px: ") is placed at the top right of the photo; any other prompt is
        ' centred over it. Both use form coordinates built from the fraFoto and picFoto offsets.
        If cmdConferma.Text.StartsWith("Px: ") Then
            cmdConferma.Top = fraFoto.Top + picFoto.Top
            cmdConferma.Left = fraFoto.Left + picFoto.Left + picFoto.Width - cmdConferma.Width
        Else
            cmdConferma.Top = (picFoto.Height - cmdConferma.Height) \ 2 + fraFoto.Top + picFoto.Top
            cmdConferma.Left = (picFoto.Width - cmdConferma.Width) \ 2 + fraFoto.Left + picFoto.Left
        End If
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        txtPrimoFile.Focus()
    End Sub

    Private Sub lblSituazione_Click(sender As Object, e As EventArgs) Handles lblSituazione.Click
        ' A click toggles the label timer and resets the label image to bottom centre.
        tmrLabel.Enabled = Not tmrLabel.Enabled : lblSituazione.ImageAlign = ContentAlignment.BottomCenter
    End Sub

    Private Sub lstMosse_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles lstMosse.CellBeginEdit
        ' The list is copied before editing so CellEndEdit can tell whether anything changed.
        ' Hover highlighting is off until the edit ends.
        ' The grid's new row is not edited: Mono's grid would commit it as an empty row.
        If e.RowIndex = lstMosse.NewRowIndex Then e.Cancel = True : Exit Sub
        ' Evidenzia stays False until an accepted edit sets it back to True in CellEndEdit.
        Call CopiaLista() : Evidenzia = False : Call EvidenziaCella(e.RowIndex, True)
    End Sub

    Private Sub lstMosse_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellClick
        Dim p As Point
        ' Row -1 is the header and the last row is the new row, so both are ignored.
        If e.RowIndex >= 0 And e.RowIndex <> lstMosse.Rows.Count - 1 Then
            ' Column 0 of a photo-based game loads the photo whose number is stored in the row's
            ' Tag, restores its grid corners and recomputes the grid.
            If e.ColumnIndex = 0 And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then
                Numero = lstMosse.Rows(e.RowIndex).Tag
                Mosse = Partita.Precedenti(Numero) + 1
                EvitareAMR = True
                Text = D("Photo ", -1) & Format(Numero, "") & ": " & Files(Numero) & " - PhotoKifu by Ettore Pini & Dario Lenti"
                LoadFoto(Files(Numero), True)
                ' The trackbar value is clamped so a photo number outside its range cannot raise
                ' an error.
                trbMosse.Value = Math.Min(Math.Max(Numero, trbMosse.Minimum), trbMosse.Maximum)
                For i As Integer = 0 To 1
                    For j As Integer = 0 To 1
                        Goban(i * NN1, j * NN1) = Partita.Vertici(i, j, Numero)
                    Next j
                Next i
                CalcolaGriglia(True)
            End If
            ' Column 1 holds the move; Go2XY turns it into board coordinates. On 19×19, point (3,
            ' 15) gives index 3 + 15·19 = 288.
            p = Go2XY(lstMosse.Rows(e.RowIndex).Cells(1).Value)
            ' An SGF game has no photos, so the mini board is drawn for number 0.
            If txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then Numero = 0
            DisegnaDecorazioniGoban(True, True, FontStyle.Bold, p.X + p.Y * NxN)
            DisegnaMiniGoban(Numero, p.X, p.Y, False)
        End If
    End Sub

    Private Sub lstMosse_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellContentClick
        If e.ColumnIndex <> 0 And e.RowIndex >= 0 Then
            ' Every column except 0 becomes editable on click (Mono's grid reads the column's flag).
            lstMosse(e.ColumnIndex, e.RowIndex).ReadOnly = False : lstMosse.Columns(e.ColumnIndex).ReadOnly = False
            lstMosse.BeginEdit(True)
        End If
    End Sub

    Private Sub lstMosse_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellEndEdit
        Dim Modificato As Boolean = False, i As Integer
        ' And evaluates both checks. The edit is refused when either returns False.
        If Not (CheckSintassiLista(True) And CheckSovrapposizioni()) Then
            Beep() : Exit Sub
        Else
            Evidenzia = True : Call EvidenziaCella(lstMosse.CurrentCell.RowIndex, True)
            ' The last row is the new row, so it is skipped. The structure is rebuilt only when a
            ' value in column 0 or 1 differs from the CopiaMosse snapshot.
            For i = 0 To lstMosse.Rows.Count - 2
                If Not Equals(CopiaMosse(0, i), CStr(lstMosse(0, i).Value)) Or Not Equals(CopiaMosse(1, i), CStr(lstMosse(1, i).Value)) Then Modificato = True
            Next i
        End If
        If Modificato Then Call RicostruzioneStruttura()
    End Sub

    Private Sub lstMosse_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellEnter
        ' Entering a cell highlights its row only while Evidenzia is on; leaving always removes
        ' the highlight.
        If Evidenzia Then Call EvidenziaCella(e.RowIndex, True)
    End Sub

    Private Sub lstMosse_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellLeave
        Call EvidenziaCella(e.RowIndex, False)
    End Sub

    Private Sub lstMosse_CellMouseEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellMouseEnter
        If Evidenzia Then Call EvidenziaCella(e.RowIndex, True)
    End Sub

    Private Sub lstMosse_CellMouseLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellMouseLeave
        Call EvidenziaCella(e.RowIndex, False)
    End Sub

    Private Sub lstMosse_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles lstMosse.DragDrop
        Dim t As String = ""
        ' Drops are accepted only in the Start status. Only the first dropped file is used, and
        ' its extension is not checked.
        If Status <> "Start" Then Exit Sub
        On Error Resume Next
        ' If reading the dropped data fails, t keeps its initial value and LoadSGF is still
        ' called.
        t = CType(e.Data.GetData(DataFormats.FileDrop), String())(0)
        On Error GoTo 0
        LoadSGF(t)
    End Sub

    Private Sub lstMosse_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles lstMosse.DragEnter
        ' Any drag that carries files is accepted; other data gets no effect, so it cannot be
        ' dropped.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.All
    End Sub

End Class
