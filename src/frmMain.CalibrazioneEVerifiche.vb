' Part of the main form that covers manual grid calibration, checks on the move list, Go rule
' helpers and output creation. CalibrazioneManuale validates the four corner points in Goban, may
' reset them, then waits in a DoEvents loop while the user adjusts the grid. CheckSintassiLista,
' CheckSovrapposizioni and CheckDimensioneKifu normalise and validate user input, marking bad
' cells in red and gating cmdCreate. The rule helpers share Partita.Stones, whose third index
' selects a board layer (1000 is a scratch layer), plus the cboHandicap and cboRegole settings.
' Image helpers sample or adjust Emgu CV images taken from FileAttuale.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.IO
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Math

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tag is cleared here and set back to "Show" at the end, so tooltip display stays off for the
    ''' whole calibration session.
    ''' </summary>
    Private Sub CalibrazioneManuale(ByVal ChiamaH2CercaGoban As Boolean)
        Dim x As Integer
        Dim y As Integer
        Dim Reinizializza As Boolean

        lblToolTip.Tag = ""                 'handled manually

        cmdConferma.Text = D("&Verify alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys.", -1)

        If ChiamaH2CercaGoban Then
            cmdConferma.Text &= vbCrLf & D("<Esc> to restore the grid.", -1)
        Else
            cmdConferma.Text &= " " & D("<Esc> to change the grid (at the moment: ", -1) & Format(NxN, "") & "x" & Format(NxN, "")
            If SpaziaturaHT Then
                cmdConferma.Text &= D(", computed spacing).", -1)
            Else
                cmdConferma.Text &= D(", projective spacing).", -1)
            End If
        End If

        ' The resize runs before the photo is assigned, so the layout is settled before the image
        ' is set and the grid is drawn.
        frmMain_Resize(Me, System.EventArgs.Empty)             'rappresentazione va in picFoto

        picFoto.Image = FileAttuale.ToBitmap()                     'facendo asse1 = FileAttuale non funziona: trattasi di dispose protetta

        ' A reset is needed if any two of the four corners coincide, since the grid would then be
        ' degenerate. All six corner pairs are compared.
        Reinizializza = False
        If Goban(0, 0) = Goban(0, NN1) Then Reinizializza = True
        If Goban(0, 0) = Goban(NN1, 0) Then Reinizializza = True
        If Goban(0, 0) = Goban(NN1, NN1) Then Reinizializza = True
        If Goban(0, NN1) = Goban(NN1, 0) Then Reinizializza = True
        If Goban(0, NN1) = Goban(NN1, NN1) Then Reinizializza = True
        If Goban(NN1, 0) = Goban(NN1, NN1) Then Reinizializza = True

        If Not CheckGobanDentroFoto() Then Reinizializza = True
        ' VB And does not short-circuit, so H2CercaGoban(False) runs whenever ChiamaH2CercaGoban
        ' is True. A reset then happens only if a corner problem was found and the automatic
        ' search also returns False.
        If ChiamaH2CercaGoban Then Reinizializza = Reinizializza And Not H2CercaGoban(False)

        If Reinizializza Then
            InizializzaGoban()
        End If

        ' Corners map to Vertici by (x*NN1, y*NN1). For example, with NN1=18, Vertici(1,0) takes
        ' Goban(18,0).
        For x = 0 To 1
            For y = 0 To 1
                Partita.Vertici(x, y, Numero) = Goban(x * NN1, y * NN1)
            Next
        Next

        cmdConferma.Focus()

        DisegnaGrigliaCalibrazione(True, True)

        If ChiamaH2CercaGoban Then
            cmdConferma.BackColor = Color.FromArgb(255, 240, 192)
        Else
            cmdConferma.BackColor = Color.FromArgb(224, 255, 192)
        End If
        cmdConferma.Visible = True

        ' Waits like a modal dialog: events keep being processed until something during DoEvents
        ' hides cmdConferma. Pausa sets the polling interval.
        Do While cmdConferma.Visible
            Application.DoEvents()
            System.Threading.Thread.Sleep(Pausa)
        Loop

        EffettuataCalibrazioneManuale = True

        ' The corners are copied again because the user may have moved them during the wait.
        For x = 0 To 1
            For y = 0 To 1
                Partita.Vertici(x, y, Numero) = Goban(x * NN1, y * NN1)
            Next
        Next

        ' Before the loop this method sets only the two pale colours, so yellow can only come from
        ' event handling during the wait. It triggers a full grid recomputation.
        If cmdConferma.BackColor = Color.Yellow Then
            CalcolaGriglia(True)
        End If

        lblToolTip.Tag = "Show"
    End Sub

    ''' <summary>
    ''' Returns True if placing at (x,y) on layer n leaves any orthogonal enemy group with zero
    ''' liberties. For each such neighbour, the cells marked 1 in Gruppo after the LibGruppo call
    ''' are treated as the captured group. They are cleared only when Rimuovi is set.
    ''' </summary>
    Private Function CheckCatture(ByVal x As Integer, ByVal y As Integer, ByVal n As Integer, ByVal Rimuovi As Boolean) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim p As Integer
        Dim q As Integer

        CheckCatture = False

        For p = x - 1 To x + 1
            For q = y - 1 To y + 1
                ' The Manhattan-distance test keeps only the four orthogonal neighbours of the 3x3
                ' window. The bounds test drops those that fall off the board edge.
                If Abs(p - x) + Abs(q - y) = 1 And p >= 0 And p <= NN1 And q >= 0 And q <= NN1 Then
                    ' Opposite colour means the negated value, so stones are expected to be +1 or
                    ' -1. An empty (x,y) would match empty neighbours as well.
                    If Partita.Stones(p, q, n) = -Partita.Stones(x, y, n) Then
                        If LibGruppo(p, q, n, True) = 0 Then
                            For i = 0 To NN1
                                For j = 0 To NN1
                                    If Gruppo(i, j) = 1 Then
                                        CheckCatture = True
                                        If Rimuovi Then
                                            Partita.Stones(i, j, n) = 0
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Fixes invalid or out-of-range size inputs and stores the resulting kifu width in pixels, as
    ''' text, in cboLarghezza.Tag. CreazioneKifuSGF reads that Tag.
    ''' </summary>
    Private Sub CheckDimensioneKifu()
        Dim DimKifu As Integer
        Dim c As Boolean

        ' A non-positive width or DPI resets all three inputs to index 1, width 8 and 300 DPI,
        ' which gives 2400 pixels.
        If Val(txtLarghezza.Text) <= 0 Or Val(txtDPI.Text) <= 0 Then
            cboLarghezza.SelectedIndex = 1
            txtLarghezza.Text = "8"
            txtDPI.Text = "300"
            c = True
        Else
            c = False
        End If

        Select Case cboLarghezza.SelectedIndex
            Case 0
                If Val(txtDPI.Text) > 0 Then
                    ' The bounds divided by 2.54 become 279.5 and 9600. Every case therefore keeps
                    ' the pixel width near the 280 to 9600 range used directly in case 2.
                    If Val(txtDPI.Text) < 709.93 / Val(txtLarghezza.Text) Then
                        txtDPI.Text = Format(CInt(709.93 / Val(txtLarghezza.Text)), "")
                        c = True
                    End If
                    If Val(txtDPI.Text) > 24384 / Val(txtLarghezza.Text) Then
                        txtDPI.Text = Format(CInt(24384 / Val(txtLarghezza.Text)), "")
                        c = True
                    End If
                End If
                ' Example: 300 DPI and width 20 give 300*20/2.54, about 2362 pixels.
                DimKifu = CInt(Val(txtDPI.Text) * Val(txtLarghezza.Text) / 2.54)

            Case 1
                If Val(txtDPI.Text) > 0 Then
                    ' Example: with width 8, the DPI is clamped between CInt(34.9)=35 and
                    ' 9600/8=1200.
                    If Val(txtDPI.Text) < 279.5 / Val(txtLarghezza.Text) Then
                        txtDPI.Text = Format(CInt(279.5 / Val(txtLarghezza.Text)), "")
                        c = True
                    End If
                    If Val(txtDPI.Text) > 9600 / Val(txtLarghezza.Text) Then
                        txtDPI.Text = Format(CInt(9600 / Val(txtLarghezza.Text)), "")
                        c = True
                    End If
                End If
                DimKifu = CInt(Val(txtDPI.Text) * Val(txtLarghezza.Text))

            Case 2
                If Val(txtLarghezza.Text) < 280 Then
                    txtLarghezza.Text = "280"
                    c = True
                End If
                If Val(txtLarghezza.Text) > 9600 Then
                    txtLarghezza.Text = "9600"
                    c = True
                End If
                DimKifu = CInt(Val(txtLarghezza.Text))
        End Select
        cboLarghezza.Tag = Format(DimKifu, "") ' misura in pixel

        ' A beep signals an altered value, and focus moves to the field the user should check. On
        ' Error Resume Next keeps a Focus failure from aborting the method.
        If c Then
            Beep()
            On Error Resume Next
            If cboLarghezza.SelectedIndex = 2 Then
                txtLarghezza.Focus()
            Else
                txtDPI.Focus()
            End If
            On Error GoTo 0
        End If
    End Sub

    Private Function CheckGobanDentroFoto() As Boolean
        Dim x As Integer
        Dim y As Integer

        For x = 0 To 1
            For y = 0 To 1
                If Goban(x * NN1, y * NN1).X < 0 Then
                    CheckGobanDentroFoto = False
                    Exit Function
                End If
                If Goban(x * NN1, y * NN1).X >= picFoto.Image.Width Then
                    CheckGobanDentroFoto = False
                    Exit Function
                End If
                If Goban(x * NN1, y * NN1).Y < 0 Then
                    CheckGobanDentroFoto = False
                    Exit Function
                End If
                If Goban(x * NN1, y * NN1).Y >= picFoto.Image.Height Then
                    CheckGobanDentroFoto = False
                    Exit Function
                End If
            Next
        Next

        CheckGobanDentroFoto = True
    End Function

    ''' <summary>
    ''' Renumbers column 0 and normalises column 1 of every move row, marking malformed rows red on
    ''' yellow. Returns True only when no row is malformed. The function-name variable is used
    ''' internally as the error flag. ForzaPasso turns a bare colour prefix into an explicit pass.
    ''' </summary>
    Private Function CheckSintassiLista(ByVal ForzaPasso As Boolean) As Boolean
        Dim i As Integer
        Dim Handicap As Integer

        Dim Err As Integer
        Dim FirstErr As Integer
        Dim Linea As String
        Dim Valore As String
        Dim Colore As String

        Handicap = HandicapDaLista()
        FirstErr = -1
        CheckSintassiLista = False
        ' Rows.Count-2 leaves out the last grid row. A row's earlier red marking is cleared before
        ' it is checked again.
        For i = 0 To lstMosse.Rows.Count - 2
            If lstMosse(1, i).Style.BackColor = Color.Red Then
                lstMosse(1, i).Style.BackColor = ColoreEvidenziazione(i)
                lstMosse(1, i).Style.ForeColor = SystemColors.ControlText
            End If
            Colore = ColoreMossaDaLista(i) & ": "
            ' Under Japanese or AGA rules, handicap rows get an empty label and numbering restarts
            ' at 1. Otherwise row i is labelled i+1. For example, "  000" turns 7 into "  007.".
            If cboRegole.Text = D("Japanese", -1) Or cboRegole.Text = D("AGA", -1) Then
                If i < Handicap Then
                    Linea = ""
                Else
                    Linea = Format(i - Handicap + 1, "  000") & "."
                End If
            Else
                Linea = Format(i + 1, "  000") & "."
            End If
            If CStr(lstMosse(0, i).Value) <> Linea Then lstMosse(0, i).Value = Linea

            ' Only the prefix's presence is checked. The rebuilt cell uses the colour from
            ' ColoreMossaDaLista, so a wrong prefix is silently corrected.
            Valore = UCase(Trim(CStr(lstMosse(1, i).Value)))
            If Valore.StartsWith(D("W", -1) & ":") Or Valore.StartsWith(D("B", -1) & ":") Then
                Valore = Trim(Mid(Valore, 3))
                Select Case Valore
                    Case ""
                        If ForzaPasso Then Colore &= D("Pass", -1)
                    Case UCase(D("Pass", -1))
                        Colore &= D("Pass", -1)
                    Case Else
                        If AscW(Strings.Left(Valore, 1)) < 65 Or AscW(Strings.Left(Valore, 1)) > 65 + NxN Or Strings.Left(Valore, 1) = "I" Then
                            CheckSintassiLista = True
                            lstMosse(1, i).Style.BackColor = Color.Red
                            lstMosse(1, i).Style.ForeColor = Color.Yellow
                            If FirstErr < 0 Then FirstErr = i
                            ' On error, Colore takes the original text, so the following
                            ' comparison leaves the cell unchanged.
                            Colore = CStr(lstMosse(1, i).Value)
                        Else
                            Colore &= Strings.Left(Valore, 1)
                            Valore = Trim(Mid(Valore, 2))
                            Err = CInt(Val(Valore))
                            If Err < 1 Or Err > NxN Then
                                CheckSintassiLista = True
                                lstMosse(1, i).Style.BackColor = Color.Red
                                lstMosse(1, i).Style.ForeColor = Color.Yellow
                                If FirstErr < 0 Then FirstErr = i
                                Colore = CStr(lstMosse(1, i).Value)
                            Else
                                ' Val plus Format drop spaces and leading zeros, so "b: d 04"
                                ' becomes "B: D4".
                                Colore &= Format(CInt(Val(Valore)), "")
                            End If
                        End If
                End Select
                If CStr(lstMosse(1, i).Value) <> Colore Then lstMosse(1, i).Value = Colore
            Else
                CheckSintassiLista = True
                lstMosse(1, i).Style.BackColor = Color.Red
                lstMosse(1, i).Style.ForeColor = Color.Yellow
                If FirstErr < 0 Then FirstErr = i
            End If
        Next

        If FirstErr >= 0 Then
            Beep()
            On Error Resume Next
            ' Selecting and scrolling to the first bad row can throw, for instance on a hidden
            ' row, and that error is ignored.
            lstMosse.CurrentCell = lstMosse.Rows(FirstErr).Cells(1)
            lstMosse.FirstDisplayedScrollingRowIndex = FirstErr
            On Error GoTo 0
            cmdCreate.Enabled = False
        End If
        ' Creation is allowed only with at least one move row, no errors and at least one output
        ' selected.
        If lstMosse.Rows.Count > 1 Then
            cmdCreate.Enabled = Not CheckSintassiLista And (chkSGF.Checked Or chkKifu.Checked)
        Else
            cmdCreate.Enabled = False
        End If

        Return Not CheckSintassiLista
    End Function

    ''' <summary>
    ''' Replays the move list on scratch layer 1000 and flags any move that lands on an occupied
    ''' point. Captures are applied after each move, so replaying on a freed point is legal. Returns
    ''' True when no overlap is found.
    ''' </summary>
    Private Function CheckSovrapposizioni() As Boolean
        Dim m As Integer
        Dim n As Integer
        Dim Err As Integer
        Dim DimX As Integer
        Dim DimY As Integer
        Dim pt As Point

        Err = -1

        DimX = NN1
        DimY = NN1
        For m = 0 To DimX
            For n = 0 To DimY
                Partita.Stones(m, n, 1000) = 0
            Next
        Next

        CheckSovrapposizioni = True
        For m = 0 To lstMosse.Rows.Count - 2
            ' Rows holding only a colour prefix, or just ":", are passes and do not touch the
            ' board.
            If Trim(CStr(lstMosse(1, m).Value)) <> D("W", -1) & ":" And Trim(CStr(lstMosse(1, m).Value)) <> D("B", -1) & ":" And Trim(CStr(lstMosse(1, m).Value)) <> ":" Then
                pt = Go2XY(CStr(lstMosse(1, m).Value))
                ' Go2XY results outside 0..NxN-1 are skipped, not reported. The syntax is checked
                ' separately by CheckSintassiLista.
                If pt.X >= 0 And pt.Y >= 0 And pt.X < NxN And pt.Y < NxN Then
                    If Partita.Stones(pt.X, pt.Y, 1000) <> 0 Then
                        lstMosse(1, m).Style.BackColor = Color.Red
                        lstMosse(1, m).Style.ForeColor = Color.Yellow
                        CheckSovrapposizioni = False
                        If Err < 0 Then Err = m
                    End If
                    If Strings.Left(Trim(CStr(lstMosse(1, m).Value)), 1) = D("B", -1) Then
                        Partita.Stones(pt.X, pt.Y, 1000) = 1
                    Else
                        Partita.Stones(pt.X, pt.Y, 1000) = -1
                    End If
                    ' The stone is placed even on a conflict, so later rows are checked against
                    ' the latest position.
                    CheckCatture(pt.X, pt.Y, 1000, True)
                End If
            End If
        Next

        If Err >= 0 Then
            Beep()
            On Error Resume Next
            lstMosse.CurrentCell = lstMosse.Rows(Err).Cells(1)
            lstMosse.FirstDisplayedScrollingRowIndex = Err
            On Error GoTo 0
            cmdCreate.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' Places the colour of move Mosse at (x,y) on layer n and reports suicide when the resulting
    ''' group has no liberties. With Rimuovi set, the stone stays, or its dead group is cleared.
    ''' Without it, a legal trial stone is taken back.
    ''' </summary>
    Private Function CheckSuicidio(ByVal x As Integer, ByVal y As Integer, ByVal n As Integer, ByVal Rimuovi As Boolean) As Boolean
        Dim i As Integer
        Dim j As Integer

        CheckSuicidio = False
        If ColoreMossa(Mosse) = D("W", -1) Then
            Partita.Stones(x, y, n) = -1
        Else
            Partita.Stones(x, y, n) = 1
        End If

        If LibGruppo(x, y, n, True) = 0 Then
            For i = 0 To NN1
                For j = 0 To NN1
                    If Gruppo(i, j) = 1 And Rimuovi Then Partita.Stones(i, j, n) = 0
                Next
            Next
            ' A zero-liberty group counts as illegal suicide only under AGA, Japanese or Chinese
            ' rules. Under any other rule set the function returns False, even though the group
            ' may have been removed.
            If UCase(cboRegole.Text) = UCase(D("AGA", -1)) Or UCase(cboRegole.Text) = UCase(D("Japanese", -1)) Or UCase(cboRegole.Text) = UCase(D("Chinese", -1)) Then
                CheckSuicidio = True
            End If
        End If
        ' A suicide that is not removed leaves the stone on the board when Rimuovi is False.
        If Not CheckSuicidio And Not Rimuovi Then Partita.Stones(x, y, n) = 0
    End Function

    ''' <summary>
    ''' Highlights a row whose move number, read by Val from the column 0 label, falls in the block
    ''' chosen by picStones.Tag. For example, Precedenti=10 and Quante=3 highlight moves 11 to 13. A
    ''' negative Tag highlights nothing.
    ''' </summary>
    Private Function ColoreEvidenziazione(ByVal IndiceRiga As Integer) As Color
        Dim m As Integer
        Dim Uno As Integer

        m = CInt(Val(CStr(lstMosse(0, IndiceRiga).Value)))
        Uno = CInt(Val(CStr(picStones.Tag)))
        If Uno >= 0 Then
            If m >= Partita.Precedenti(Uno) + 1 And m <= Partita.Precedenti(Uno) + Partita.Quante(Uno) Then
                Return SystemColors.Highlight
            Else
                Return lstMosse.DefaultCellStyle.BackColor
            End If
        Else
            Return lstMosse.DefaultCellStyle.BackColor
        End If
    End Function

    ''' <summary>
    ''' Averages the photo colour in a small square at the centre of each grid cell, normalises it
    ''' with NormalizzaHSB and rebuilds the mini board.
    ''' </summary>
    Private Sub ColoreMedioGoban()
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim x As Integer
        Dim y As Integer
        Dim p As PointF
        Dim i As Integer
        Dim j As Integer
        Dim Size As Integer
        Dim temp As Bitmap

        temp = FileAttuale.ToBitmap
        ' The half-side shrinks as the board grows: NN1=8 gives 3, NN1=12 gives 2 and NN1=18 gives
        ' 1.
        Size = (NN1 * NN1 - 50 * NN1 + 696) \ 120
        For x = 1 To NN1
            For y = 1 To NN1
                ' DuRette is given the two diagonals of each cell, and its result is used as the
                ' cell centre.
                p = DuRette(Goban(x - 1, y - 1), Goban(x, y), Goban(x - 1, y), Goban(x, y - 1))
                For i = CInt(p.X - Size) To CInt(p.X + Size)
                    For j = CInt(p.Y - Size) To CInt(p.Y + Size)
                        r += temp.GetPixel(i, j).R
                        g += temp.GetPixel(i, j).G
                        b += temp.GetPixel(i, j).B
                    Next
                Next
            Next
        Next

        ' Size becomes the total number of samples: NN1*NN1 cells each of (2*Size+1)^2 pixels. For
        ' NN1=18 that is (18*3)^2=2916.
        Size = CInt(((NN1 * (2 * Size + 1)) ^ 2))
        r = CInt(r / Size)
        g = CInt(g / Size)
        b = CInt(b / Size)

        temp.Dispose()

        GobanRGB = NormalizzaHSB(Color.FromArgb(r, g, b), 0.42, 0.64)

        InizializzaMiniGoban()
    End Sub

    ''' <summary>
    ''' Returns the colour of 1-based move m. Without handicap, odd moves are black and even moves
    ''' are white.
    ''' </summary>
    Private Function ColoreMossa(ByVal m As Integer) As String
        Dim Cond As Boolean

        Cond = ((m And 1) = 0)
        If Val(cboHandicap.Text) > 0 Then
            ' Japanese and AGA swap the parity, so move 1 is white, as handicap stones are not
            ' counted as moves. Under other rules, with handicap 2, moves 1 and 2 are black, 3 is
            ' white and 4 is black.
            If cboRegole.Text = D("Japanese", -1) Or cboRegole.Text = D("AGA", -1) Then
                Cond = Not Cond
            Else
                If m <= Val(cboHandicap.Text) Then
                    Cond = False
                Else
                    Cond = (((m - CInt(Val(cboHandicap.Text))) And 1) <> 0)
                End If
            End If
        End If

        If Cond Then
            ColoreMossa = D("W", -1)
        Else
            ColoreMossa = D("B", -1)
        End If

    End Function

    ''' <summary>
    ''' Returns the colour for zero-based list row i. Without handicap, row 0 is black. With
    ''' handicap 3, rows 0 to 2 are black, row 3 is white and row 4 is black.
    ''' </summary>
    Private Function ColoreMossaDaLista(ByVal i As Integer) As String
        Dim B As Boolean
        If Val(cboHandicap.Text) > 0 Then
            If i < Val(cboHandicap.Text) Then
                B = False
            Else
                B = ((i - CInt(Val(cboHandicap.Text))) And 1) = 0
            End If
        Else
            B = ((i) And 1) <> 0
        End If

        If B Then
            ColoreMossaDaLista = D("W", -1)
        Else
            ColoreMossaDaLista = D("B", -1)
        End If
    End Function

    ''' <summary>
    ''' Pads img up to at least Lato on each side with a constant border and never crops. The border
    ''' goes on the side facing the picture edge nearest E: right or bottom when E lies past the
    ''' centre of picFoto, otherwise left or top.
    ''' </summary>
    Private Sub CompletaRitaglio(ByRef img As Image(Of Emgu.CV.Structure.Bgr, Byte), ByVal Lato As Integer, ByVal E As PointF)
        Dim blu As New Bgr(0, 0, 128)
        Dim imq As Image(Of Emgu.CV.Structure.Bgr, Byte)

        If img.Width < Lato Then
            imq = New Image(Of Bgr, Byte)(Lato, img.Height)
            If E.X > picFoto.Width \ 2 Then
                CvInvoke.CopyMakeBorder(img, imq, 0, 0, 0, Lato - img.Width, Emgu.CV.CvEnum.BorderType.Constant, blu.MCvScalar)
            Else
                CvInvoke.CopyMakeBorder(img, imq, 0, 0, Lato - img.Width, 0, Emgu.CV.CvEnum.BorderType.Constant, blu.MCvScalar)
            End If
            ' The padded copy replaces img through ByRef, and the temporary buffer is then
            ' disposed.
            img = imq.Clone
            imq.Dispose()
        End If

        If img.Height < Lato Then
            imq = New Image(Of Bgr, Byte)(img.Width, Lato)
            If E.Y > picFoto.Height \ 2 Then
                CvInvoke.CopyMakeBorder(img, imq, 0, Lato - img.Height, 0, 0, Emgu.CV.CvEnum.BorderType.Constant, blu.MCvScalar)
            Else
                CvInvoke.CopyMakeBorder(img, imq, Lato - img.Height, 0, 0, 0, Emgu.CV.CvEnum.BorderType.Constant, blu.MCvScalar)
            End If
            img = imq.Clone
            imq.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Copies both text columns of every row except the last into CopiaMosse, indexed as (column,
    ''' row).
    ''' </summary>
    Private Sub CopiaLista()
        Dim i As Integer

        ReDim CopiaMosse(1, lstMosse.Rows.Count - 2)
        For i = 0 To lstMosse.Rows.Count - 2
            CopiaMosse(0, i) = CStr(lstMosse(0, i).Value)
            CopiaMosse(1, i) = CStr(lstMosse(1, i).Value)
        Next
    End Sub

    ''' <summary>
    ''' Disables the interactive controls, writes the selected SGF and/or kifu, then restores the
    ''' saved control states. Returns a user message built from the results. The message is empty if
    ''' neither output is selected. cmdCreate is not restored and stays disabled.
    ''' </summary>
    Private Function CreazioneKifuSGF() As String
        Dim Risultato1 As String
        Dim Risultato2 As String

        Dim Salva_cmd0 As Boolean
        Dim Salva_cmdDX As Boolean
        Dim Salva_cmdElabora As Boolean
        Dim Salva_lstMosse As Boolean
        Dim Salva_Status As String
        Dim Salva_Style As System.Windows.Forms.ProgressBarStyle
        Dim Salva_cmdSX As Boolean
        Dim Salva_lblStatus As String
        Dim Salva_trbMosse As Boolean

        Salva_cmdElabora = cmdElabora.Enabled
        Salva_lstMosse = lstMosse.Enabled
        Salva_Status = Status
        Salva_Style = prbWork.Style
        Salva_lblStatus = lblStatus.Text
        Salva_trbMosse = trbMosse.Enabled

        cmdCreate.Enabled = False
        cmdElabora.Enabled = False
        trbMosse.Enabled = False

        Salva_cmdSX = cmdSX.Enabled
        Salva_cmd0 = cmd0.Enabled
        Salva_cmdDX = cmdDX.Enabled
        cmdSX.Enabled = False
        cmd0.Enabled = False
        cmdDX.Enabled = False

        lstMosse.Enabled = False

        cmdElabora.ImageKey = "cmdPlay.png"

        ' The point of view and the SGF data are prepared once and shared by both outputs.
        If chkSGF.Checked Or chkKifu.Checked Then
            lblStatus.Text = D("Selecting point of view for SGF file and/or kifu.", -1)
            SceltaPosizioneNero()
            Lista2SGF()
        End If

        If chkSGF.Checked Then
            Risultato1 = SaveSGF()
            ' Success is judged by the returned path existing on disk, not by any error status.
            If File.Exists(Risultato1) Then
                Risultato1 = D("SGF file saved at the address:", -1) & vbCrLf & """" & Risultato1 & """"
            Else
                Risultato1 = D("The SGF file can not be saved.", -1)
            End If
        Else
            Risultato1 = ""
        End If

        If chkKifu.Checked Then
            ' The 3200-pixel threshold on the width stored by CheckDimensioneKifu selects the
            ' longer waiting message.
            If Val(cboLarghezza.Tag) < 3200 Then
                lblStatus.Text = D("Creating kifu.", -1)
            Else
                lblStatus.Text = D("Creating kifu. Please wait...", -1)
            End If

            prbWork.Style = ProgressBarStyle.Marquee
            ' DoEvents lets the status text and the marquee appear before the blocking SaveKifu
            ' call.
            Application.DoEvents()

            Risultato2 = SaveKifu()

            If Risultato1 <> "" Then Risultato1 &= vbCrLf & vbCrLf

            If File.Exists(Risultato2) Then
                Risultato1 &= D("Kifu saved at the address:", -1) & vbCrLf & """" & Risultato2 & """"
            Else
                Risultato1 &= D("The kifu can not be saved.", -1)
            End If
        End If

        cmdElabora.Enabled = Salva_cmdElabora
        cmdElabora.ImageKey = "cmdPlay.png"
        trbMosse.Enabled = Salva_trbMosse

        cmdSX.Enabled = Salva_cmdSX
        cmd0.Enabled = Salva_cmd0
        cmdDX.Enabled = Salva_cmdDX

        lstMosse.Enabled = Salva_lstMosse
        Status = Salva_Status
        lblStatus.Text = Salva_lblStatus
        prbWork.Style = Salva_Style

        Return Risultato1
    End Function

    ''' <summary>
    ''' Picks the gamma exponent from the average brightness. The channel sum over 768 is the mean
    ''' channel divided by 256, so a mean of 64 per channel gives Log(0.5)/Log(0.25)=0.5. A mean of
    ''' 128 gives 1.
    ''' </summary>
    Private Sub CV_Autogamma(ByRef img As Image(Of Bgr, Byte))                            ' l'espressione logaritmica per il gamma è rilevata empiricamente
        Dim avg As Bgr

        avg = img.GetAverage
        img._GammaCorrect(Log(0.5) / Log((avg.Red + avg.Green + avg.Blue) / 768))
    End Sub
End Class
