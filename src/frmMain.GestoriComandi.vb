' Event handlers of the main form that tidy typed game data (result, komi, ranks, handicap), keep
' the output and save buttons enabled in step with the checkboxes and the processing Status, and
' pass user choices to the processing loop through shared fields. Most analysis buttons only set
' Risposta to a code, and only after RegoleImpostate() passes. cmdRestart_Click is bound to the
' same Click events and always refreshes the display caption and jumps back to the current photo.
' Status values "Start", "Run", "Pause", "Error" and "End" decide what cmdElabora, chkPK,
' chkVisualizzazione and cmdCreate do. Photo navigation goes through cmdMiniGoban_Click, which
' other handlers call with cmd0 as sender to return to NumeroAttuale.
Imports System.Math

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rewrites the typed result into a standard form when focus leaves. The text is lowercased,
    ''' its spaces are removed, and then it is matched by leading letters against the strings D
    ''' returns for the result words. Input it can't match beeps, clears the box and takes focus
    ''' back, so the user can't leave with a bad value.
    ''' </summary>
    Private Sub cboEsito_Leave(sender As Object, e As EventArgs) Handles cboEsito.Leave
        Dim T As String, X As Double

        T = cboEsito.Text.ToLower.Replace(" ", "")
        If T = "" Then Exit Sub
        ' Empty text and the "?" and "0" strings are left exactly as typed.
        If T = D("?", -1) Or T = D("0", -1) Then Exit Sub
        ' Only the first letter is compared, so any word that starts like the draw string becomes
        ' it. The draw test runs before the void test, so it wins if both strings share a first
        ' letter.
        If Strings.Left(T, 1) = Strings.Left(D("Draw", -1).ToLower, 1) Then
            cboEsito.Text = D("Draw", -1)

        ElseIf Strings.Left(T, 1) = Strings.Left(D("Void", -1).ToLower, 1) Then
            cboEsito.Text = D("Void", -1)

        ElseIf Strings.Left(T.ToUpper, 2) = D("B", -1) & "+" Or Strings.Left(T.ToUpper, 2) = D("W", -1) & "+" Then
            ' A bare prefix such as "b+" is only uppercased.
            If Len(T) = 2 Then
                cboEsito.Text = T.ToUpper
                Exit Sub
            End If

            ' Val reads the leading number after the prefix. A word suffix gives 0, which sends
            ' control to the suffix checks below.
            X = Val(Strings.Right(T, Len(T) - 2))
            If X > 0.0# Then
                ' Writes the integer part, and the next line adds ".5" for any fraction. For
                ' example "w+6.3" gives X = 6.3, which becomes "W+6" and then "W+6.5". A value
                ' such as 6.8 also ends in ".5".
                cboEsito.Text = T.ToUpper.Substring(0, 2) & Format(Int(X), "")
                If Not X = Int(X) Then cboEsito.Text &= ".5"

            ElseIf Len(T) = 3 AndAlso Strings.Right(T, 1) = CStr(D("W+F", -1).Chars(2)).ToLower Then
                cboEsito.Text = (T.Substring(0, 2) & CStr(D("W+F", -1).Chars(2))).ToUpper

            ElseIf Len(T) = 3 AndAlso Strings.Right(T, 1) = CStr(D("W+R", -1).Chars(2)).ToLower Then
                cboEsito.Text = (T.Substring(0, 2) & CStr(D("W+R", -1).Chars(2))).ToUpper

            ElseIf Len(T) = 3 AndAlso Strings.Right(T, 1) = CStr(D("W+T", -1).Chars(2)).ToLower Then
                cboEsito.Text = (T.Substring(0, 2) & CStr(D("W+T", -1).Chars(2))).ToUpper

            ElseIf Mid(T, 3, 2) = CStr(D("W+Forfeit", -1)).Substring(2, 2).ToLower Then
                cboEsito.Text = Strings.Left(T, 2).ToUpper & Strings.Right(D("W+Forfeit", -1), Len(D("W+Forfeit", -1)) - 2)

            ElseIf Mid(T, 3, 2) = CStr(D("W+Resign", -1)).Substring(2, 2).ToLower Then
                cboEsito.Text = Strings.Left(T, 2).ToUpper & Strings.Right(D("W+Resign", -1), Len(D("W+Resign", -1)) - 2)

            ElseIf Mid(T, 3, 2) = CStr(D("W+Time", -1)).Substring(2, 2).ToLower Then
                cboEsito.Text = Strings.Left(T, 2).ToUpper & Strings.Right(D("W+Time", -1), Len(D("W+Time", -1)) - 2)

            Else
                Beep() : cboEsito.Text = "" : cboEsito.Focus()
            End If
        Else
            Beep() : cboEsito.Text = "" : cboEsito.Focus()
        End If
    End Sub

    Private Sub cboHandicap_Leave(sender As Object, e As EventArgs) Handles cboHandicap.Leave
        ' Index 0 is treated as no selection and reset to -1.
        If cboHandicap.SelectedIndex = 0 Then cboHandicap.SelectedIndex = -1
    End Sub

    Private Sub cboKomi_Enter(sender As Object, e As EventArgs) Handles cboKomi.Enter
        ' Selects the whole text so the first key typed replaces the old komi.
        cboKomi.SelectAll()
    End Sub
    Private Sub cboKomi_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboKomi.KeyPress
        ' Setting KeyChar to ChrW(0) cancels the key. Backspace, digits, comma, dot and minus get
        ' through this filter; the lines below then narrow them further.
        If Not e.KeyChar = ChrW(8) And Not e.KeyChar = "," And Not e.KeyChar = "-" And Not e.KeyChar = "." And
           (e.KeyChar < "0" Or e.KeyChar > "9") Then e.KeyChar = ChrW(0)
        ' A comma is turned into a dot, so the decimal separator is always a dot.
        If e.KeyChar = "," Then e.KeyChar = "."
        ' Allows only one minus sign and one dot in the text. A minus is also accepted only when
        ' the caret is at position 0.
        If e.KeyChar = "-" And InStr(cboKomi.Text, "-") > 0 Then e.KeyChar = ChrW(0)
        If e.KeyChar = "." And InStr(cboKomi.Text, ".") > 0 Then e.KeyChar = ChrW(0)
        If e.KeyChar = "-" And Not cboKomi.SelectionStart = 0 Then e.KeyChar = ChrW(0)
    End Sub
    Private Sub cboKomi_Leave(sender As Object, e As EventArgs) Handles cboKomi.Leave
        If Not cboKomi.Text = "" Then
            ' Rounds to the nearest half point by doubling, rounding with CInt and halving. For
            ' example "6.7" gives 13.4, then 13, then "6.5". CInt rounds halves to even, so "6.25"
            ' gives 12.5, then 12, then "6". Any comma in the formatted output is replaced by a
            ' dot.
            cboKomi.Text = Format(CInt(Val(cboKomi.Text) * 2.0#) / 2.0#, "0.#").Replace(",", ".")
            ' For a whole value such as 7, the "0.#" pattern can leave a trailing separator
            ' ("7."), which is removed here.
            If cboKomi.Text.EndsWith(".") Then cboKomi.Text = Strings.Left(cboKomi.Text, Len(cboKomi.Text) - 1)
        End If
    End Sub

    Private Sub cboLarghezza_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLarghezza.SelectedIndexChanged
        DimensioniKifu()
    End Sub

    Private Sub cboRankBianco_Leave(sender As Object, e As EventArgs) Handles cboRankBianco.Leave
        cboRankBianco.Text = Trim(cboRankBianco.Text)
    End Sub
    Private Sub cboRankBianco_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboRankBianco.KeyPress
        ' Square brackets are cancelled here, as in the White rank box. In SGF property values a
        ' closing bracket ends the value.
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = ChrW(0)
    End Sub

    Private Sub cboRankNero_Leave(sender As Object, e As EventArgs) Handles cboRankNero.Leave
        cboRankNero.Text = Trim(cboRankNero.Text)
    End Sub
    Private Sub cboRankNero_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboRankNero.KeyPress
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = ChrW(0)
    End Sub

    Private Sub cboRegole_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboRegole.SelectedIndexChanged
        ' Resets the colours to the system defaults once a rule set is chosen.
        cboRegole.BackColor = SystemColors.Window
        cboRegole.ForeColor = SystemColors.ControlText
    End Sub

    ''' <summary>
    ''' Checking the box enables the width controls and calls DimensioniKifu. Unchecking disables
    ''' them along with the DPI controls, which this handler never enables.
    ''' </summary>
    Private Sub chkKifu_CheckedChanged(sender As Object, e As EventArgs) Handles chkKifu.CheckedChanged
        If chkKifu.Checked Then
            lblLarghezza.Enabled = True
            txtLarghezza.Enabled = True
            cboLarghezza.Enabled = True
            DimensioniKifu()
            ' Any error raised while moving focus is ignored.
            On Error Resume Next
            txtLarghezza.Focus()
            On Error GoTo 0
        Else
            lblLarghezza.Enabled = False
            txtLarghezza.Enabled = False
            cboLarghezza.Enabled = False
            lblDPI.Enabled = False
            txtDPI.Enabled = False
        End If
        ' Create is enabled only when the move list has more than one row and at least one output
        ' (SGF or kifu) is checked. chkSGF_CheckedChanged applies the same rule.
        If lstMosse.Rows.Count > 1 Then cmdCreate.Enabled = chkSGF.Checked Or chkKifu.Checked Else cmdCreate.Enabled = False
    End Sub


    Private Sub chkPK_CheckedChanged(sender As Object, e As EventArgs) Handles chkPK.CheckedChanged
        ' Saving is possible only in the Pause, Error or End state, and only when the box is
        ' checked.
        If Status = "Pause" Or Status = "Error" Or Status = "End" Then
            cmdSavePK.Enabled = chkPK.Checked
        Else
            cmdSavePK.Enabled = False
        End If
    End Sub

    Private Sub chkSGF_CheckedChanged(sender As Object, e As EventArgs) Handles chkSGF.CheckedChanged
        If lstMosse.Rows.Count > 1 Then cmdCreate.Enabled = chkSGF.Checked Or chkKifu.Checked Else cmdCreate.Enabled = False
    End Sub


    Private Sub chkVisualizzazione_CheckedChanged(sender As Object, e As EventArgs) _
          Handles chkMostraFoto.CheckedChanged, chkRettifica.CheckedChanged, chkDecorazioni.CheckedChanged
        ' In Error or Pause, the Tag holds a snapshot of the three display checkboxes joined as
        ' text, for example "TrueFalseTrue". If the current states differ from it, the caption
        ' asks for a restart. In other states the snapshot is simply refreshed.
        If Status = "Error" Or Status = "Pause" Then
            If CStr(fraVisualizzazione.Tag) = chkMostraFoto.Checked.ToString &
                             chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString Then
                fraVisualizzazione.Text = D("Display (enabling these options will slow down PhotoKifu)", -1)
            Else
                fraVisualizzazione.Text = D("Restart processing to refresh the display", -1)
            End If
        Else
            fraVisualizzazione.Tag = chkMostraFoto.Checked.ToString &
                             chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString
        End If
        ' Decorations can be changed only while photos are shown.
        chkDecorazioni.Enabled = chkMostraFoto.Checked

    End Sub


    ''' <summary>
    ''' In the Start state with cmdTogli disabled, this button opens an SGF file. Otherwise it
    ''' inserts a row into lstMosse above the single selected cell.
    ''' </summary>
    Private Sub cmdAggiungi_Click(sender As Object, e As EventArgs) Handles cmdAggiungi.Click
        Dim S As String, K As Integer, F As Boolean

        If Status = "Start" And Not cmdTogli.Enabled Then
            With dlgBrowser
                .Filter = D("SGF files|*.sgf|All files|*.*", -1)
                ' A file name is kept as the dialog default only if it ends in ".sgf".
                If Len(.FileName) > 4 Then
                    If Not LCase(Strings.Right(.FileName, 4)) = ".sgf" Then .FileName = ""
                Else
                    .FileName = ""
                End If
                If .ShowDialog() = DialogResult.OK Then LoadSGF(.FileName)
            End With
            Exit Sub
        End If

        If lstMosse.SelectedCells.Count = 1 Then
            CopiaLista()
            ' K is the move number in column 0 of the current row. When K is 1 or less (or the
            ' cell isn't a number), F chooses an unnumbered row that keeps the current row's
            ' colour prefix.
            K = CInt(Val(lstMosse(0, lstMosse.CurrentCell.RowIndex).Value))
            F = K <= 1
            If lstMosse.Rows.Count = 1 Then F = False

            ' On the last row a numbered row is always inserted. Its number is one more than the
            ' previous row's, or 1 if the list has no other rows.
            If lstMosse.CurrentCell.RowIndex = lstMosse.Rows.Count - 1 Then
                F = False
                If lstMosse.CurrentCell.RowIndex > 0 Then
                    K = CInt(Val(lstMosse(0, lstMosse.CurrentCell.RowIndex - 1).Value)) + 1
                Else
                    K = 1
                End If
            End If

            If F Then
                ' The first three characters of the text, in uppercase, are compared with " " plus
                ' the White letter plus ":" to copy the current row's colour.
                If Strings.Left(UCase(CStr(lstMosse(1, lstMosse.CurrentCell.RowIndex).Value)), 3) = " " & D("W", -1) & ":" Then
                    S = " " & D("W", -1) & ": "
                Else
                    S = " " & D("B", -1) & ": "
                End If
                ' Inserting at the current index pushes the current row down by one. That is why
                ' the new row is reached at RowIndex - 1.
                lstMosse.Rows.Insert(lstMosse.CurrentCell.RowIndex)
                lstMosse.CurrentCell = lstMosse.Rows(lstMosse.CurrentCell.RowIndex - 1).Cells(1)
                lstMosse.FirstDisplayedScrollingRowIndex = Max(0, lstMosse.CurrentCell.RowIndex - 1)
                lstMosse.CurrentCell.Value = S
            Else
                S = " " & ColoreMossa(K) & ": "
                lstMosse.Rows.Insert(lstMosse.CurrentCell.RowIndex)
                lstMosse.CurrentCell = lstMosse.Rows(lstMosse.CurrentCell.RowIndex - 1).Cells(0)
                ' K is padded to three digits after two spaces, so 7 becomes "  007.". Only this
                ' branch adds to Mosse and MossaAttuale.
                lstMosse.CurrentCell.Value = Format(K, "  000") & "."
                lstMosse.CurrentCell = lstMosse.Rows(lstMosse.CurrentCell.RowIndex).Cells(1)
                lstMosse.FirstDisplayedScrollingRowIndex = lstMosse.CurrentCell.RowIndex
                lstMosse.CurrentCell.Value = S
                Mosse += 1 : MossaAttuale += 1
            End If

            ' The new row's Tag comes from the row after it. When the new row is second to last,
            ' the Tag is 0 for the first row and Numero for any other row.
            If lstMosse.CurrentCell.RowIndex = lstMosse.Rows.Count - 2 Then
                If lstMosse.CurrentCell.RowIndex = 0 Then
                    lstMosse.Rows(lstMosse.CurrentCell.RowIndex).Tag = 0
                Else
                    lstMosse.Rows(lstMosse.CurrentCell.RowIndex).Tag = Numero
                End If
            Else
                lstMosse.Rows(lstMosse.CurrentCell.RowIndex).Tag = lstMosse.Rows(lstMosse.CurrentCell.RowIndex + 1).Tag
            End If

            ' After the edit, the list is checked again for syntax and overlaps.
            CheckSintassiLista(False)
            CheckSovrapposizioni()
        End If
    End Sub

    Private Sub cmdArresta_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdArresta.MouseDown
        If e.Button = MouseButtons.Left Then
            ' Holding the left button starts tmrArresta and shows "-5". Releasing the button or
            ' moving off it stops the timer and clears the text.
            cmdArresta.Text = "-5" : tmrArresta.Enabled = True
        End If
    End Sub
    Private Sub cmdArresta_MouseLeave(sender As Object, e As EventArgs) Handles cmdArresta.MouseLeave
        tmrArresta.Enabled = False : cmdArresta.Text = ""
    End Sub
    Private Sub cmdArresta_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdArresta.MouseUp
        tmrArresta.Enabled = False : cmdArresta.Text = ""
    End Sub

    Private Sub cmdConferma_Click(sender As Object, e As EventArgs) Handles cmdConferma.Click
        ' Order matters here: the calibration grid is drawn before the confirm button hides, then
        ' the crops, mini board and grid are rebuilt. The global variables are reset before
        ' InizializzaBirapporti, and PdV7D takes the value of PdV() last.
        DisegnaGrigliaCalibrazione(False, True)
        cmdConferma.Visible = False
        InizializzaRitagli() : RipristinaMiniGoban() : CalcolaGriglia(True)
        H2ImpostaVariabiliGlobali(Nothing, Nothing, Nothing, -1, 0, 0)
        InizializzaBirapporti()
        PdV7D = PdV()
    End Sub

    Private Sub cmdCreate_Click(sender As Object, e As EventArgs) Handles cmdCreate.Click
        Dim R As String, S As String, VP As Boolean
        ' For photo input in the End state, NumeroAttuale moves to Numero2 before the jump to the
        ' current photo.
        If Not txtPrimoFile.Text.ToLower().EndsWith(".sgf") AndAlso Status = "End" Then NumeroAttuale = Numero2
        If Not txtPrimoFile.Text.ToLower().EndsWith(".sgf") Then cmdMiniGoban_Click(cmd0, EventArgs.Empty)
        lblToolTip.Tag = ""
        VP = prbWork.Visible : prbWork.Visible = True
        ' The current photo is kept in ErrorImage while the kifu is built and is put back
        ' afterwards. The progress bar visibility and the tooltip Tag are also restored at the
        ' end.
        picFoto.ErrorImage = picFoto.Image
        R = CreazioneKifuSGF()
        ' This is a single-line If, so all three statements run only in the End state. A result
        ' from CalcolaEsito is appended after a blank line only when it isn't empty.
        If Status = "End" Then MostraPreRisultati(R) : S = CalcolaEsito() : If Not S = "" Then R &= vbNewLine & vbNewLine & S
        MostraRisultati(R)
        picFoto.Image = picFoto.ErrorImage : picFoto.ErrorImage = Nothing
        prbWork.Visible = VP : lblToolTip.Tag = "Show"
    End Sub

    Private Sub cmdDueMosse_Click(sender As Object, e As EventArgs) Handles cmdDueMosse.Click
        If Not RegoleImpostate() Then Exit Sub
        ' With NMosse = 6, the choice is refused when the Incrocio entry for the colour of move
        ' Mosse has X other than 99. Risposta is then 0 instead of 5.
        If NMosse = 6 And ((ColoreMossa(Mosse) = D("W", -1) And Not Incrocio(2).X = 99) _
            Or (ColoreMossa(Mosse) = D("B", -1) And Not Incrocio(1).X = 99)) Then
            If Incrocio(2).X <> 99 Then
                MsgBox(D("It is not ###'s turn anymore.", -1).Replace("###", D("Black", -1)), MsgBoxStyle.Critical, D("PhotoKifu - Elaboration", -1))
            Else
                MsgBox(D("It is not ###'s turn anymore.", -1).Replace("###", D("White", -1)), MsgBoxStyle.Critical, D("PhotoKifu - Elaboration", -1))
            End If
            Risposta = 0

        Else
            Risposta = 5
        End If
    End Sub

    ''' <summary>
    ''' Acts on Status. Start begins processing with editing locked. Run asks for a pause through
    ''' Semaforo. Error and Pause return to the current photo and resume, through Risposta or
    ''' through Semaforo with Elaborazione when CaricatoPK is set.
    ''' </summary>
    Private Sub cmdElabora_Click(sender As Object, e As EventArgs) Handles cmdElabora.Click
        If Not RegoleImpostate() Then Exit Sub

        Select Case Status
            Case "Start"
                cmdElabora.Enabled = False : cmdElabora.ImageKey = "cmdPause.png" : Status = "Run"
                cmdCreate.Enabled = False : lstMosse.Enabled = False
                lstMosse.DefaultCellStyle.BackColor = SystemColors.Control : lstMosse.AllowDrop = False
                cmdAggiungi.Enabled = False
                ' DoEvents lets the disabled controls repaint before the long Elaborazione call.
                Application.DoEvents() : Elaborazione()

            Case "Run"
                cmdElabora.Enabled = False : cmdElabora.ImageKey = "cmdPlay.png"
                ' Exit Select skips only the Semaforo reset. The code after End Select still runs.
                If Numero >= Numero2 Then Exit Select
                Semaforo = 0

            Case "Error"
                If Not Numero = NumeroAttuale Then cmdMiniGoban_Click(cmd0, EventArgs.Empty)
                cmdElabora.Enabled = True : cmdElabora.ImageKey = "cmdPause.png" : Status = "Run"
                cmdCreate.Enabled = False : Risposta = R_Elabora

            Case "Pause"
                If Not Numero = NumeroAttuale Then cmdMiniGoban_Click(cmd0, EventArgs.Empty)
                cmdElabora.Enabled = True : cmdElabora.ImageKey = "cmdPause.png" : Status = "Run"
                cmdCreate.Enabled = False : Enabler(False, False)
                Semaforo = 1 : If CaricatoPK Then Elaborazione()
        End Select
        cmdSavePK.Enabled = False
        ' Stores a new snapshot of the display options, so later checkbox changes are compared
        ' against this run.
        fraVisualizzazione.Tag = chkMostraFoto.Checked.ToString &
                             chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString
        fraVisualizzazione.Text = D("Display (enabling these options will slow down PhotoKifu)", -1)
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        If MsgBox(D("Exit PhotoKifu", -1) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "PhotoKifu") = MsgBoxResult.Yes Then
            ' After confirmation (No is the default button), files are cleaned, settings saved and
            ' controls cleared before End stops the process.
            PuliziaFile(False) : SaveINI() : PuliziaControlli() : End
        End If
    End Sub

    Private Sub cmdIgnora_Click(sender As Object, e As EventArgs) Handles cmdIgnora.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = 2
    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        frmAbout.Tag = True : frmAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' cmdSX and cmdDX move Numero by one photo and cmd0 returns to NumeroAttuale. Mosse is
    ''' MossaAttuale on the current photo; on any other photo it is Partita.Precedenti(Numero) + 1.
    ''' </summary>
    Private Sub cmdMiniGoban_Click(sender As Object, e As EventArgs) Handles cmd0.Click, cmdSX.Click, cmdDX.Click
        Dim X As Integer, Y As Integer
        Select Case CType(sender, Control).Name
            Case "cmdSX"
                Numero -= 1 : Mosse = If(Numero = NumeroAttuale, MossaAttuale, Partita.Precedenti(Numero) + 1)
                ' Going back to a photo whose move count is 1 shows cell 0, except on the first
                ' photo Numero1.
                If Mosse = 1 And Not Numero = Numero1 Then MostraCella(0) Else MostraCella(Mosse)
            Case "cmd0" : Numero = NumeroAttuale : Mosse = MossaAttuale : MostraCella(MossaAttuale)
            Case "cmdDX" : Numero += 1 : Mosse = If(Numero = NumeroAttuale, MossaAttuale, Partita.Precedenti(Numero) + 1)
                If Mosse > 1 Then MostraCella(Mosse) Else MostraCella(-1)
        End Select
        EvitareAMR = True : Text = D("Photo ") & Format(Numero) & ": " & Files(Numero) &
                                    " - PhotoKifu by Sample Author & Other Author"
        LoadFoto(Files(Numero), True)
        ' The trackbar value is clamped into its range, so a Numero outside it can't raise an
        ' error.
        trbMosse.Value = Min(Max(Numero, trbMosse.Minimum), trbMosse.Maximum)
        ' Photos up to the current one have stored corners. The four corners Goban(0,0) to
        ' Goban(NN1,NN1) are copied from Partita.Vertici before the grid is computed again. Later
        ' photos get an empty mini board.
        If Numero <= NumeroAttuale Then
            For X = 0 To 1
                For Y = 0 To 1
                    Goban(X * NN1, Y * NN1) = Partita.Vertici(X, Y, Numero)
                Next
            Next
            CalcolaGriglia(True)
            DisegnaDecorazioniGoban(True, True)
            DisegnaMiniGoban(Numero)
        Else
            DisegnaMiniGoban(-1, -1, -1, True)
        End If
        Enabler(True)
    End Sub

    Private Sub cmdMossa1PassoMossa2_Click(sender As Object, e As EventArgs) Handles cmdMossa1PassoMossa2.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = R_Mossa1PassoMossa2
    End Sub

    Private Sub cmdMossa2PassoMossa1_Click(sender As Object, e As EventArgs) Handles cmdMossa2PassoMossa1.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = R_Mossa2PassoMossa1
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        cmdOK.Visible = False
    End Sub

    Private Sub cmdPasso_Click(sender As Object, e As EventArgs) Handles cmdPasso.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = 1
    End Sub

    Private Sub cmdPassoMossa_Click(sender As Object, e As EventArgs) Handles cmdPassoMossa.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = R_PassoMossa
    End Sub

    Private Sub cmdPosizioneNero_Click(sender As Object, e As EventArgs) Handles cmdPosizioneNero.Click
        cmdPosizioneNero.Visible = False
    End Sub

    Private Sub cmdPrimaMossa_Click(sender As Object, e As EventArgs) Handles cmdPrimaMossa.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = 3
    End Sub

    Private Sub cmdPrimaSeq4_Click(sender As Object, e As EventArgs) Handles cmdPrimaSeq4.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = 8
    End Sub

    Private Sub cmdPrimaSequenza_Click(sender As Object, e As EventArgs) Handles cmdPrimaSequenza.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = 6
    End Sub

    Private Sub cmdQuartaSeq4_Click(sender As Object, e As EventArgs) Handles cmdQuartaSeq4.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = R_QuartaSeq4
    End Sub

    ''' <summary>
    ''' Bound to the same Click events as the analysis buttons. It runs even when RegoleImpostate
    ''' stops those handlers, so the caption and the jump to the current photo always happen.
    ''' </summary>
    Private Sub cmdRestart_Click(sender As Object, e As EventArgs) Handles cmdSecondaMossa.Click, cmdSecondaSequenza.Click,
              cmdPrimaSequenza.Click, cmdTerzaSeq4.Click, cmdQuartaSeq4.Click, cmdPrimaSeq4.Click, cmdSecondaSeq4.Click,
              cmdPasso.Click, cmdPassoMossa.Click, cmdMossa1PassoMossa2.Click, cmdMossa2PassoMossa1.Click,
              cmdRianalizza.Click, cmdScarta.Click, cmdDueMosse.Click, cmdRicalibra.Click, cmdIgnora.Click, cmdPrimaMossa.Click
        fraVisualizzazione.Tag = chkMostraFoto.Checked.ToString &
                             chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString
        fraVisualizzazione.Text = D("Display (enabling these options will slow down PhotoKifu)", -1)
        cmdMiniGoban_Click(cmd0, EventArgs.Empty)
    End Sub
    Private Sub cmdRianalizza_Click(sender As Object, e As EventArgs) Handles cmdRianalizza.Click
        If Not RegoleImpostate() Then Exit Sub
        Risposta = R_Rianalizza
    End Sub

    Private Sub cmdRicalibra_Click(sender As Object, e As EventArgs) Handles cmdRicalibra.Click
        If Not RegoleImpostate() Then Exit Sub
        ' Each button here only sets a Risposta code, either a number or an R_ constant, which the
        ' processing loop reads.
        Risposta = 16
    End Sub

End Class
