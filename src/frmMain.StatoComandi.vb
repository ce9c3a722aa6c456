' Keeps the main form's controls in step with the processing state held in the shared Status
' string, and converts moves and times into displayable or board-relative values. Enabler sets
' which buttons, tabs and navigation controls are usable from an editing flag and a
' manual-calibration flag, and repaints the move grid. EliminaToolTip and EvidenziaCella recolour
' single cells. FileChanged checks the first and last file pair before processing may start.
' FineElaborazione ends a run: it moves Status through "Pause", "Kifu" and "End", calls Enabler
' around kifu creation, and builds the summary message.
Imports Emgu.CV
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub EliminaToolTip()
        tmrHover.Enabled = False
        lblToolTip.Visible = False
        ' The tooltip text is kept while cmdConferma is shown, so a pending confirmation keeps its
        ' message.
        If Not cmdConferma.Visible Then lblToolTip.Text = ""

        ' The loop stops before the last grid row, so that row keeps its colours; with no rows the
        ' loop body never runs.
        For a As Integer = 0 To lstMosse.Rows.Count - 2
            lstMosse(0, a).Style.BackColor = lstMosse.DefaultCellStyle.BackColor
            lstMosse(0, a).Style.ForeColor = SystemColors.ControlText

            lstMosse(1, a).Style.BackColor = ColoreEvidenziazione(a)
            lstMosse(1, a).Style.ForeColor = SystemColors.ControlText
        Next a
    End Sub
    Private Sub Enabler(ByVal AttivaEditing As Boolean, Optional ByVal CalibrazioneManualeInCorso As Boolean = False)
        ' TabSelezionabili is True while the tab switches below run, and stays True only in the
        ' error branch.
        TabSelezionabili = True

        ' In the error state, a request to edit or calibrate opens the errors tab instead of the
        ' normal layout.
        If (AttivaEditing Or CalibrazioneManualeInCorso) And Status = "Error" Then
            tmrLabel.Enabled = True
            tabContenitore.SelectTab("tabErrori")
            tabErrori.Focus()
        Else
            If tabContenitore.SelectedIndex = tabContenitore.TabCount - 1 Then tabContenitore.SelectTab("tabOpzioni")

            TabSelezionabili = False
        End If

        ' The calibration buttons change only during manual calibration; otherwise they keep their
        ' current state.
        If CalibrazioneManualeInCorso Then
            cmdPasso.Enabled = AttivaEditing
            cmdIgnora.Enabled = AttivaEditing

            cmdPrimaMossa.Enabled = AttivaEditing
            cmdSecondaMossa.Enabled = AttivaEditing
            cmdDueMosse.Enabled = AttivaEditing

            cmdPrimaSequenza.Enabled = AttivaEditing
            cmdSecondaSequenza.Enabled = AttivaEditing

            cmdPrimaSeq4.Enabled = AttivaEditing
            cmdSecondaSeq4.Enabled = AttivaEditing
            cmdTerzaSeq4.Enabled = AttivaEditing
            cmdQuartaSeq4.Enabled = AttivaEditing

            cmdPassoMossa.Enabled = AttivaEditing
            cmdMossa1PassoMossa2.Enabled = AttivaEditing
            cmdMossa2PassoMossa1.Enabled = AttivaEditing

            cmdScarta.Enabled = AttivaEditing
            cmdRicalibra.Enabled = AttivaEditing
            cmdRianalizza.Enabled = AttivaEditing

            cmdElabora.Enabled = AttivaEditing
            cmdArresta.Enabled = AttivaEditing
        End If
        ' Create needs three things: no calibration, an SGF or Kifu output checked, and more than
        ' one grid row.
        cmdCreate.Enabled = Not CalibrazioneManualeInCorso And (chkSGF.Checked Or chkKifu.Checked) And lstMosse.Rows.Count > 1

        lstMosse.Enabled = AttivaEditing

        If AttivaEditing Then
            lstMosse.DefaultCellStyle.BackColor = SystemColors.Window
        Else
            lstMosse.DefaultCellStyle.BackColor = SystemColors.Control
        End If

        ' Unlike EliminaToolTip, this pass covers every row and gives column 0 the highlight
        ' colour too.
        For a As Integer = 0 To lstMosse.Rows.Count - 1
            lstMosse(0, a).Style.BackColor = ColoreEvidenziazione(a)
            lstMosse(0, a).Style.ForeColor = SystemColors.ControlText

            lstMosse(1, a).Style.BackColor = ColoreEvidenziazione(a)
            lstMosse(1, a).Style.ForeColor = SystemColors.ControlText
        Next a

        cmdAggiungi.Enabled = AttivaEditing

        ' Frame navigation is disabled when the first file ends in ".sgf", compared
        ' case-insensitively.
        trbMosse.Enabled = AttivaEditing And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf")
        cmdSX.Enabled = AttivaEditing And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf")
        cmd0.Enabled = AttivaEditing And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf")
        cmdDX.Enabled = AttivaEditing And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf")

        ' Numero1 and Numero2 bound Numero: at Numero = Numero1 the left button is disabled, and
        ' at Numero = Numero2 the right button is disabled.
        If AttivaEditing And Numero - 1 < Numero1 Then cmdSX.Enabled = False
        If AttivaEditing And Numero + 1 > Numero2 Then cmdDX.Enabled = False
    End Sub
    Private Sub EvidenziaCella(ByVal LI As Integer, Optional ByVal Mostra As Boolean = True)
        ' Nothing is repainted for a negative row, while Status is "Run" or "Kifu", or under the
        ' wait cursor. In both branches a red cell is never recoloured.
        If LI >= 0 AndAlso Not (Status = "Run" Or Status = "Kifu") AndAlso Not Cursor = Cursors.WaitCursor Then
            If Not Mostra Then
                If lstMosse(1, LI).Style.BackColor <> Color.Red Then
                    lstMosse(1, LI).Style.BackColor = ColoreEvidenziazione(LI)
                    lstMosse(1, LI).Style.ForeColor = SystemColors.ControlText
                End If
            Else
                Dim Mossa As String = UCase(Trim(CStr(lstMosse.Rows(LI).Cells(1).Value)))
                ' The double negative means the cell is highlighted only when the text starts with
                ' one of the two prefixes built from D and a colon, and text follows it.
                If Not (Strings.Left(Mossa, 2) <> D("W", -1) & ":" And Strings.Left(Mossa, 2) <> D("B", -1) & ":") Then
                    If Trim(Strings.Right(Mossa, Len(Mossa) - 2)) <> "" Then
                        If lstMosse(1, LI).Style.BackColor <> Color.Red Then
                            lstMosse(1, LI).Style.BackColor = SystemColors.GradientInactiveCaption
                            lstMosse(1, LI).Style.ForeColor = SystemColors.ControlText
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub FileChanged(ByVal AbilitaPlay As Boolean)
        ' The Tag is reset on every call; it becomes True below only for a valid file pair when
        ' play is not enabled at once.
        cmdElabora.Tag = False

        If txtPrimoFile.BackColor = Color.Red Then
            txtPrimoFile.BackColor = SystemColors.Window
            txtPrimoFile.ForeColor = SystemColors.ControlText
        End If
        If txtUltimoFile.BackColor = Color.Red Then
            txtUltimoFile.BackColor = SystemColors.Window
            txtUltimoFile.ForeColor = SystemColors.ControlText
        End If

        Dim PrimoPath As String
        Dim UltimoPath As String
        ' Path.GetDirectoryName throws on malformed paths; the catch blanks both paths, which
        ' disables processing.
        Try
            If txtPrimoFile.Text = "" Then PrimoPath = "" Else PrimoPath = LCase(Path.GetDirectoryName(txtPrimoFile.Text))
            If txtUltimoFile.Text = "" Then UltimoPath = "" Else UltimoPath = LCase(Path.GetDirectoryName(txtUltimoFile.Text))
        Catch ex As Exception
            PrimoPath = ""
            UltimoPath = ""
        End Try

        ' Both files must exist and share one directory, compared in lower case.
        If PrimoPath = "" Or UltimoPath = "" Or PrimoPath <> UltimoPath Or Not File.Exists(txtPrimoFile.Text) Or Not File.Exists(txtUltimoFile.Text) Then
            cmdElabora.Enabled = False
        Else
            If AbilitaPlay Then
                cmdElabora.Enabled = True
            Else
                cmdElabora.Tag = True
            End If

            cmdCreate.Enabled = False

            ' The grid is cleared only for a valid pair, so an invalid edit leaves earlier moves
            ' in place.
            lstMosse.Rows.Clear()
            EliminaToolTip()

            lblToolTip.Tag = ""
        End If
        chkSGF.Text = WriteTo()
    End Sub
    Private Sub FineElaborazione()
        Dim Messaggio As String
        Dim Kifu As String
        Dim ErroreGrave As Boolean = False

        ' Mosse goes down by one for the message, up by one while CreazioneKifuSGF runs, and is
        ' one lower on exit. For example, entering with 51 reports 50 moves, the kifu call sees
        ' 51, and 50 remains.
        Mosse -= 1

        lblToolTip.Tag = ""

        Text = "PhotoKifu by Jordan Vale & Casey Morn"

        cmdElabora.Enabled = False
        cmdElabora.ImageKey = "cmdPlay.png"

        cmdArresta.Enabled = False

        cmdSavePK.Enabled = chkPK.Checked

        Status = "Pause"

        Messaggio = D("PhotoKifu completed the processing of the game.", -1) & vbCrLf
        If Foto = 1 Then
            Messaggio &= D("1 picture has been examined", -1)
        Else
            Messaggio &= Format(Foto, "") & D(" pictures has been examined", -1)
        End If
        Messaggio &= D(" making a total of ", -1) & Format(Mosse, "") & " "
        If Mosse = 1 Then
            Messaggio &= LCase(D("Move", -1))
        Else
            Messaggio &= D("moves", -1)
        End If
        Messaggio &= "."

        Status = "Kifu"
        ' With Status "Kifu", Enabler takes its non-error branch and EvidenziaCella does nothing
        ' during kifu creation.
        Enabler(True, False)
        Mosse += 1
        Kifu = CreazioneKifuSGF()
        Mosse -= 1
        Enabler(False, False)
        ' This overrides the Create state that Enabler just computed.
        cmdCreate.Enabled = False

        If Kifu <> "" Then Messaggio &= vbCrLf & vbCrLf & Kifu

        If chkPK.Checked Then
            Kifu = SavePK(False, ErroreGrave)
            ' A result starting with a space is cut at its first blank line. For " ab" + CRLF +
            ' CRLF + "cd", InStr gives 4, so the last 5 characters are kept, starting with LF. Any
            ' other result is treated as a file name.
            If Kifu.StartsWith(" ") Then
                Messaggio &= Strings.Right(Kifu, Len(Kifu) - InStr(Kifu, vbCrLf & vbCrLf))
            Else
                If ErroreGrave Then
                    Messaggio &= vbCrLf & vbCrLf & D("Game analysis already existing in the file:", -1) & vbCrLf & """" & Kifu & """"
                Else
                    Messaggio &= vbCrLf & vbCrLf & D("Game analysis saved in the file:", -1) & vbCrLf & """" & Kifu & """"
                End If
            End If
        End If

        ' The preliminary display gets the message before the CalcolaEsito text is appended.
        MostraPreRisultati(Messaggio)
        Messaggio &= vbCrLf & vbCrLf & CalcolaEsito()

        Status = "End"
        lblStatus.Text = D("Processing completed.", -1)
        prbWork.Visible = False

        MostraRisultati(Messaggio)
    End Sub
    Private Function FormattaTempo(ByVal sec As Double) As String
        Dim Risultato As String

        ' Hours are not wrapped. For example, 90000 s gives "25:00:00".
        Risultato = Format(Int(sec / 3600), "0") & ":" & Format((Int(sec / 60) Mod 60), "00") & ":" & Format((Int(sec) Mod 60), "00")

        ' Leading zeros are trimmed in two steps: 125 s goes "0:02:05" → "02:05" → "2:05", and 30
        ' s becomes "0:30".
        If Risultato.StartsWith("0:") Then Risultato = Mid(Risultato, 3)
        If Risultato.StartsWith("00") Then Risultato = Mid(Risultato, 2)

        Return Risultato
    End Function
    Private Function FormattaPunti(ByVal Punti As Double) As String
        Dim Risultato As String

        ' The comma is replaced so output uses a dot in any locale. If the text ends in "0", the
        ' last two characters are dropped: 6.0 gives "6", 10.0 gives "10", and 6.5 stays "6.5".
        Risultato = Format(Punti, "0.0").Replace(",", ".")
        If Risultato.EndsWith("0") Then Risultato = Strings.Left(Risultato, Len(Risultato) - 2)

        Return Risultato
    End Function
    Private Function FotoDaQ(ByVal Q As Point) As Point
        Dim P() As PointF = New PointF(0) {}
        Dim Q0() As PointF = New PointF(0) {}

        ' Without an inverse matrix the point passes through unchanged; otherwise it is mapped by
        ' Emgu's perspective transform and rounded to whole pixels.
        If IsNothing(MatriceInversa) Then
            FotoDaQ = Q
        Else
            Q0(0) = Q
            P = CvInvoke.PerspectiveTransform(Q0, MatriceInversa)
            FotoDaQ = Point.Round(P(0))
        End If
    End Function
    Private Function Go2XY(ByVal mossa As String) As Point
        Dim Risultato As Point

        ' Only text after the first colon is used; with no colon InStr returns 0 and the whole
        ' string is kept.
        mossa = UCase(Trim(Strings.Right(mossa, Len(mossa) - InStr(mossa, ":"))))
        If mossa = UCase(D("Pass", -1)) Or mossa = "" Then
            Risultato.X = -1
            Risultato.Y = -1
        Else
            ' X is the zero-based position of the letter in Coord, and -1 if the letter is absent.
            Risultato.X = InStr(Coord, Strings.Left(mossa, 1)) - 1
            ' Rows count down from NxN. If NxN is 19, a move numbered 4 gives Y = 15; a letter
            ' with no number gives Val("") = 0, so Y = NxN.
            Risultato.Y = NxN - Val(Strings.Right(mossa, Len(mossa) - 1))
        End If

        Return Risultato
    End Function
End Class
