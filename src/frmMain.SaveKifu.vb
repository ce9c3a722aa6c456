' Renders the current game as a printable kifu image and saves it as a grayscale PNG. SaveKifu
' first replays the setup-stone strings and the move list into a per-point grid. It sorts each
' move into a first play on a point, a play on an occupied point (a repetition) or a pass, and
' uses their counts to size the sections below the board. It then draws the board, coordinates,
' stones, the repetition and pass lists and a footer of game details read from the form's
' controls, all scaled by a unit RK taken from the chosen output width. The bitmap is shown in
' picFoto, padded left and right to that width and saved, and the file name is returned.
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function SaveKifu() As String
        Dim j, m, n, N1, N2, i, resto, MoveZero, Larghezza As Integer
        Dim H, T1, T2, W2, BorderSize As Integer
        Dim RK, ris As Single
        Dim RSO As Double
        Dim NomeFile As String
        Dim DP, S As String
        ' TimeOut(m, n, 0) holds the number of the first move played on a point, with 0 meaning
        ' empty and negative values marking setup stones. TimeOut(m, n, 1) holds its colour: 0 for
        ' black, 1 for white. Each row of REP stores the later move's number and colour, then the
        ' earlier occupant's number and colour. Each row of M2 stores a pass's move number and
        ' colour.
        Dim TimeOut(18, 18, 1) As Integer
        Dim REP(361, 3) As Integer
        Dim M2(361, 1) As Integer
        Dim Rip, ImgPB As Image(Of Gray, Byte)
        Dim NI As Drawing.Graphics

        Cursor = Cursors.WaitCursor
        If Val(cboLarghezza.Tag) < 3200 Then
            lblStatus.Text = D("Creating kifu.", -1)
        Else
            lblStatus.Text = D("Creating kifu. Please wait...", -1)
        End If
        Larghezza = CInt(Val(cboLarghezza.Tag))
        ' RK is the pixel size of one board cell, and the page is laid out 21.5 RK wide. For
        ' example, a width of 3000 gives RK = Int(139.53) = 139, and any width under 280 is raised
        ' to the 13 minimum. The line thickness ris is RK/22.5.
        RK = Int(Larghezza / 21.5)
        If RK < 13 Then RK = 13
        ris = RK / 22.5

        Dim Font2 As New Font("Arial", 5 * RK / 17, FontStyle.Bold)
        Dim Font3 As New Font("Arial", 25 * RK / 102, FontStyle.Bold)
        Dim BkgBrush As New SolidBrush(Color.FromArgb(224, 224, 224))
        Dim BkgBrush2 As New SolidBrush(Color.FromArgb(128, 128, 128))
        Dim PenBlack As New Pen(Color.Black, ris)
        PenBlack.Alignment = Drawing.Drawing2D.PenAlignment.Center
        Dim StatusTextBrush As Brush

        If HandicapSGF <> "" Then
            ' Each setup stone takes four characters, and the second and third are column and row
            ' letters with 'a' as 0.
            For j = 1 To Len(HandicapSGF) \ 4
                m = AscW(Mid(HandicapSGF, (j - 1) * 4 + 2, 1)) - 97
                n = AscW(Mid(HandicapSGF, (j - 1) * 4 + 3, 1)) - 97
                ' Setup stones are stored as (n - NN1) * NxN - m - 1, which is negative while n ≤
                ' NN1, so the numbered-stone loop further down skips them. Any nonzero value
                ' still sends a later move on that point to the repetition list.
                TimeOut(m, n, 0) = (n - NN1) * NxN - m - 1
                TimeOut(m, n, 1) = 0
            Next
        End If
        If BiancheSGF <> "" Then
            For j = 1 To Len(BiancheSGF) \ 4
                m = AscW(Mid(BiancheSGF, (j - 1) * 4 + 2, 1)) - 97
                n = AscW(Mid(BiancheSGF, (j - 1) * 4 + 3, 1)) - 97
                TimeOut(m, n, 0) = (n - NN1) * NxN - m - 1
                TimeOut(m, n, 1) = 1
            Next
        End If
        j = 0 : N1 = 0 : MoveZero = 0
        ' The appended ';' makes the last move end like the others. Each pass of the loop cuts one
        ' ";B[..]" or ";W[..]" piece off the front of S, and j counts pieces, so j + 1 is the
        ' 1-based move number.
        S = MosseSGF & ";"
        Do Until S = ""
            ' Searching from position 2 skips the ';' that starts the current piece and finds the
            ' start of the next one.
            resto = InStr(2, S, ";")
            If resto > 1 Then
                DP = Strings.Left(S, resto - 1)
                S = Strings.Right(S, Len(S) - Len(DP))
                If Strings.Left(DP, 3) = ";B[" Then i = 0 Else i = 1
                ' A piece ending in "[]" is a pass. It goes to M2 and never touches the board
                ' grid.
                If Strings.Right(DP, 2) = "[]" Then
                    M2(MoveZero, 0) = j + 1
                    M2(MoveZero, 1) = i
                    MoveZero += 1
                Else
                    m = AscW(Mid(DP, 4, 1)) - 97
                    n = AscW(Mid(DP, 5, 1)) - 97
                    ' Only the first play on a point is drawn on the board. Any later play there
                    ' is listed as a pair with whatever first occupied it, which may be a setup
                    ' stone with its negative code.
                    If TimeOut(m, n, 0) = 0 Then
                        TimeOut(m, n, 0) = j + 1
                        TimeOut(m, n, 1) = i
                    Else
                        REP(N1, 0) = j + 1
                        REP(N1, 1) = i
                        REP(N1, 2) = TimeOut(m, n, 0)
                        REP(N1, 3) = TimeOut(m, n, 1)
                        N1 += 1
                    End If
                End If
            Else
                ' When no further ';' is found, the lone trailing ';' is all that remains and the
                ' loop ends.
                S = ""
            End If
            j += 1
        Loop
        ' H marks the bottom of the board area. The repetition and pass heights are added to it
        ' later to place those sections.
        H = (3 + NxN) * RK - 1
        ' This threshold decides whether repetitions fit as drawn stone pairs, five per row. For a
        ' 19 board it is (361 - 2128 + 2127) \ 24 = 15, or 10 when there are passes. For a 9 board
        ' it is 50. The same test picks the drawing branch further down.
        If N1 <= (NxN * NxN - 112 * NxN + 2127) \ 24 - 5 * Math.Sign(MoveZero) Then
            ' For example, N1 = 7 gives (7 - 1) \ 5 = 1 extra row, so T1 = CInt(2.45 * RK).
            ' Sign(N1) makes the height 0 when there are no repetitions.
            T1 = CInt((1.2 + 1.25 * ((N1 - 1) \ 5)) * RK) * Math.Sign(N1)
        Else
            ' Above the threshold, repetitions are written as text, eight per row, with rows 1.25
            ' text lines tall.
            T1 = 1.25 * ((N1 - 1) \ 8 + 1.8 + Math.Sign(MoveZero) / 2) * TextRenderer.MeasureText("0,", Font2).Height
        End If

        ' Passes are laid out 14 per row. For example, 15 passes take two rows, 2.75 RK.
        T2 = CInt((1.5 + 1.25 * ((MoveZero - 1) \ 14)) * RK) * Math.Sign(MoveZero)

        W2 = Int(21.5 * RK)
        ' Giving W2 the same parity as the target width makes BorderSize exact, so the padded
        ' image ends up exactly Larghezza wide. For example, 3000 gives W2 = 2988 and a 6-pixel
        ' border on each side.
        If (W2 And 1) <> (Larghezza And 1) Then W2 += 1
        BorderSize = (Larghezza - W2) \ 2

        ' The height is the board area plus the repetition and pass sections plus the 4.97 RK
        ' footer.
        Dim NewImmBmp As New Bitmap(W2, CInt((3 + NxN + 4.97) * RK + T1 + T2))

        NI = Drawing.Graphics.FromImage(NewImmBmp)
        NI.Clear(Color.White)
        ' The grey board square is (NxN + 0.25) RK wide, centred horizontally, with its top at 9/8
        ' RK.
        NI.FillRectangle(BkgBrush, CInt((W2 - (1 + 4 * NxN) * RK / 4) / 2), CInt(9 * RK / 8), CInt((1 + 4 * NxN) * RK / 4), CInt((1 + 4 * NxN) * RK / 4))

        For m = 0 To NN1
            ' The grid origin (45 - 2·NxN)·RK/4 is 1.75 RK for a 19 board, so nine cells later the
            ' centre line falls at 10.75 RK, half of the 21.5 RK page.
            NI.DrawLine(PenBlack, (45 - 2 * NxN) * RK / 4 + m * RK, 7 * RK / 4, (45 - 2 * NxN) * RK / 4 + m * RK, 7 * RK / 4 + NN1 * RK)
            NI.DrawLine(PenBlack, (45 - 2 * NxN) * RK / 4, 7 * RK / 4 + m * RK, (45 - 2 * NxN) * RK / 4 + NN1 * RK, 7 * RK / 4 + m * RK)
        Next

        ' N2 is the star-point offset from the centre: 6 for a 19 board, 3 for a 13 board and 2
        ' for a 9 board. The loops draw the 3 × 3 grid of points at -N2, 0 and +N2.
        N2 = (NxN * NxN - 12 * NxN + 107) \ 40
        For m = -N2 To N2 Step N2
            For n = -N2 To N2 Step N2
                NI.FillEllipse(Brushes.Black, (43 + 4 * m) * RK / 4 - 2 * ris, (5 + 2 * NxN + 4 * n) * RK / 4 - 2 * ris, 4 * ris, 4 * ris)
            Next
        Next
        For j = 0 To NN1
            ' RSO nudges single-digit row numbers right by ris/4.
            If NxN - j > 9 Then RSO = 0 Else RSO = ris / 4
            ' Column letters are drawn above and below the grid, each centred on its line using
            ' its own measured width.
            NI.DrawString(Mid(Coord, j + 1, 1), Font2, Brushes.Black, ris / 2 + (45 - 2 * NxN + 4 * j) * RK / 4 - TextRenderer.MeasureText(Mid(Coord, j + 1, 1), Font2).Width / 2, 0.65 * RK - TextRenderer.MeasureText(Coord, Font2).Height / 2)
            NI.DrawString(Mid(Coord, j + 1, 1), Font2, Brushes.Black, ris / 2 + (45 - 2 * NxN + 4 * j) * RK / 4 - TextRenderer.MeasureText(Mid(Coord, j + 1, 1), Font2).Width / 2, (1.85 + NxN) * RK - TextRenderer.MeasureText(Coord, Font2).Height / 2)
            NI.DrawString(Format(NxN - j), Font2, Brushes.Black, RSO + ris / 2 + (20.3 - NxN) * RK / 2 - TextRenderer.MeasureText(Format(NxN - j), Font2).Width / 2, (1.75 + j) * RK - TextRenderer.MeasureText("0123456789", Font2).Height / 2)
            NI.DrawString(Format(NxN - j), Font2, Brushes.Black, RSO + ris / 2 + (22.7 + NxN) * RK / 2 - TextRenderer.MeasureText(Format(NxN - j), Font2).Width / 2, (1.75 + j) * RK - TextRenderer.MeasureText("0123456789", Font2).Height / 2)
        Next
        If HandicapSGF <> "" Then
            For j = 1 To Len(HandicapSGF) \ 4
                m = AscW(Mid(HandicapSGF, (j - 1) * 4 + 2, 1)) - 97
                n = AscW(Mid(HandicapSGF, (j - 1) * 4 + 3, 1)) - 97
                ' Setup stones are drawn first with number 0. The numbered loop below skips them
                ' because their codes are negative.
                Call DisegnaPietra(NI, Font2, PenBlack, (45 - 2 * NxN) * RK / 4 + m * RK, 7 * RK / 4 + n * RK, RK / 2, 0, 0, ris)
            Next
        End If
        ' Disegna bianche
        If BiancheSGF <> "" Then
            For j = 1 To Len(BiancheSGF) \ 4
                m = AscW(Mid(BiancheSGF, (j - 1) * 4 + 2, 1)) - 97
                n = AscW(Mid(BiancheSGF, (j - 1) * 4 + 3, 1)) - 97
                Call DisegnaPietra(NI, Font2, PenBlack, (45 - 2 * NxN) * RK / 4 + m * RK, 7 * RK / 4 + n * RK, RK / 2, 1, 0, ris)
            Next
        End If

        ' Disegna pietre
        For m = 0 To NN1
            For n = 0 To NN1
                ' Only positive codes, meaning real first moves, are drawn here with their move
                ' number and colour.
                If TimeOut(m, n, 0) > 0 Then
                    Call DisegnaPietra(NI, Font2, PenBlack, (45 - 2 * NxN) * RK / 4 + m * RK, 7 * RK / 4 + n * RK, RK / 2, TimeOut(m, n, 1), TimeOut(m, n, 0), ris)
                End If
            Next
        Next
        If N1 > 0 Then
            ' Disegna ripetizioni
            H = H + T1
            ' In the stone-pair layout, each entry shows the later stone, an arrow, then the
            ' earlier stone. Columns are 3.5 RK apart, five per row, starting after the width of
            ' the label.
            If N1 <= (NxN * NxN - 112 * NxN + 2127) \ 24 - 5 * Math.Sign(MoveZero) Then
                NI.DrawString(D("Repetitions:", -1), Font2, Brushes.Black, 33 * RK / 32, H - (0.5 + 1.25 * ((N1 - 1) \ 5)) * RK - TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Height)
                For j = 0 To N1 - 1
                    DisegnaPietra(NI, Font2, PenBlack, (1.94921875 + (j Mod 5) * 3.5) * RK + TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Width, H - (0.5 + 1.25 * ((N1 - 1) \ 5)) * RK + 1.25 * (j \ 5) * RK - TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Height / 2, RK / 2, REP(j, 1), REP(j, 0), ris)
                    DisegnaPietra(NI, Font2, PenBlack, (3.54921875 + (j Mod 5) * 3.5) * RK + TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Width, H - (0.5 + 1.25 * ((N1 - 1) \ 5)) * RK + 1.25 * (j \ 5) * RK - TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Height / 2, RK / 2, REP(j, 3), REP(j, 2), ris)
                    DisegnaFrecciaKifu(NI, Font2, (2.74921875 + (j Mod 5) * 3.5) * RK + TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Width, H - (0.5 + 1.25 * ((N1 - 1) \ 5)) * RK + 1.25 * (j \ 5) * RK - TextRenderer.MeasureText(D("Repetitions:", -1), Font2).Height / 2, ris, False)
                Next
            Else
                ' i is reused as the y of the label line. Entries start one text line below it.
                i = H - 1.25 * ((N1 - 1) \ 8 + 2 + Math.Sign(MoveZero) / 2) * TextRenderer.MeasureText("0,", Font2).Height
                NI.DrawString(D("Repetitions:", -1), Font2, Brushes.Black, 33 * RK / 32, i)
                For j = 0 To N1 - 1
                    If j < N1 - 1 Then
                        DP = ","
                    Else
                        DP = "."
                    End If
                    ' (j And 7) equals j Mod 8 for these non-negative indices, giving eight
                    ' entries per row. The last entry ends with a full stop instead of a comma.
                    DisegnaRipetizioneText(NI, Font2, 843 * RK / 512 + ((j And 7) * 2.3745) * RK, i + 1.25 * ((j \ 8) + 1) * TextRenderer.MeasureText("0,", Font2).Height, REP(j, 1), REP(j, 0), REP(j, 3), REP(j, 2), ris, DP)
                Next
            End If
        End If
        If MoveZero > 0 Then
            H += T2
            'Disegna Passi
            NI.DrawString(D("Passes:", -1), Font2, Brushes.Black, 33 * RK / 32, H - (0.5 + 1.25 * ((MoveZero - 1) \ 14)) * RK - TextRenderer.MeasureText(D("Passes:", -1), Font2).Height)
            For j = 0 To MoveZero - 1
                ' Passes are drawn as numbered stones, 14 per row, 1.2893 RK apart.
                DisegnaPietra(NI, Font2, PenBlack, (1.75 + (j Mod 14) * 1.2893) * RK + TextRenderer.MeasureText(D("Passes:", -1), Font2).Width, H - (0.5 + 1.25 * ((MoveZero - 1) \ 14)) * RK + 1.25 * (j \ 14) * RK - TextRenderer.MeasureText(D("Passes:", -1), Font2).Height / 2, RK / 2, M2(j, 1), M2(j, 0), ris)
            Next
        End If

        ' The footer fills the last 4.97 RK: a black title bar, then three rows of details at H -
        ' 2.804, H - 2.054 and H - 1.304 RK.
        H += 4.97 * RK
        NI.FillRectangle(Brushes.Black, CInt(0.25 * RK), CInt(H - 4.22 * RK), CInt(21 * RK), CInt(0.525 * RK))
        DP = txtTitolo.Text
        If DP <> "" Then NI.DrawString(Ridimensiona(DP, Font2, 20 * RK, False), Font2, Brushes.White, (21.5 * RK - TextRenderer.MeasureText(Ridimensiona(DP, Font2, 20 * RK, False), Font2).Width) / 2, H - 3.945 * RK - TextRenderer.MeasureText(DP, Font2).Height / 2)
        If txtBianco.Text <> "" Then DP = txtBianco.Text Else DP = ""
        ' A player's field reads "name [rank] (team)", and Trim removes the leading space when
        ' only rank or team is present. An empty field is drawn in grey.
        If cboRankBianco.Text <> "" Then DP = DP & " [" & cboRankBianco.Text & "]"
        If txtTeamBianco.Text <> "" Then DP = DP & " (" & txtTeamBianco.Text & ")"
        DP = Trim(DP)
        If DP <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("White", -1) & ": " & DP, Font3, 8 * RK, True), Font3, StatusTextBrush, 0.75 * RK, H - 2.804 * RK)
        If txtNero.Text <> "" Then DP = txtNero.Text Else DP = ""
        If cboRankNero.Text <> "" Then DP = DP & " [" & cboRankNero.Text & "]"
        If txtTeamNero.Text <> "" Then DP = DP & " (" & txtTeamNero.Text & ")"
        DP = Trim(DP)
        If DP <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Black", -1) & ": " & DP, Font3, 8 * RK, True), Font3, StatusTextBrush, 9.25 * RK, H - 2.804 * RK)
        If cboEsito.Text <> "" Then DP = cboEsito.Text : StatusTextBrush = Brushes.Black Else DP = "" : StatusTextBrush = BkgBrush2
        NI.DrawString(SpaziResidui(Ridimensiona(D("Result:", -1) & " " & DP, Font3, 3 * RK, True)), Font3, StatusTextBrush, 17.75 * RK, H - 2.804 * RK)
        If cboKomi.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Komi:", -1) & " " & cboKomi.Text, Font3, 2.5 * RK, True), Font3, StatusTextBrush, 0.75 * RK, H - 2.054 * RK)
        ' Handicap index 0 shows blank, and index k shows k + 1 stones.
        If cboHandicap.SelectedIndex > 0 Then DP = Format(cboHandicap.SelectedIndex + 1) : StatusTextBrush = Brushes.Black Else DP = "" : StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Handicap", -1) & ": " & DP, Font3, 2.5 * RK, True), Font3, StatusTextBrush, 3.75 * RK, H - 2.054 * RK)
        If cboRegole.Text <> "" Then DP = cboRegole.Text : StatusTextBrush = Brushes.Black Else DP = "" : StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Rules:", -1) & " " & DP, Font3, 4 * RK, True), Font3, StatusTextBrush, 6.75 * RK, H - 2.054 * RK)
        If txtTempo.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Time: ", -1) & FormattaTempo(Val(txtTempo.Text)), Font3, 3 * RK, True), Font3, StatusTextBrush, 11.25 * RK, H - 2.054 * RK)
        If txtByoyomi.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(SpaziResidui(Ridimensiona(D("Byo-yomi:", -1) & " " & txtByoyomi.Text, Font3, 6 * RK, True)), Font3, StatusTextBrush, 14.75 * RK, H - 2.054 * RK)

        If txtLuogo.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Place:", -1) & " " & txtLuogo.Text, Font3, 5 * RK, True), Font3, StatusTextBrush, 0.75 * RK, H - 1.304 * RK)
        If txtData.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Date: ", -1) & txtData.Text, Font3, 4.5 * RK, True), Font3, StatusTextBrush, 6.25 * RK, H - 1.304 * RK)
        If txtEvento.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(Ridimensiona(D("Event: ", -1) & txtEvento.Text, Font3, 5 * RK, True), Font3, StatusTextBrush, 11.25 * RK, H - 1.304 * RK)
        If txtTurno.Text <> "" Then StatusTextBrush = Brushes.Black Else StatusTextBrush = BkgBrush2
        NI.DrawString(SpaziResidui(Ridimensiona(D("Round:", -1) & " " & txtTurno.Text, Font3, 4 * RK, True)), Font3, StatusTextBrush, 16.75 * RK, H - 1.304 * RK)
        ' A white block over the three detail rows, from 20.75 RK to the right edge, hides any
        ' text that runs into the right margin.
        NI.FillRectangle(Brushes.White, CInt(20.75 * RK), CInt(H - 2.804 * RK), CInt(RK), CInt(2.804 * RK))

        ' The bitmap stays in use as the picture box image and is not disposed here. DoEvents lets
        ' the form repaint before saving.
        picFoto.Image = NewImmBmp
        Application.DoEvents()
        NI.Dispose()
        lblStatus.Text = D("Saving kifu.", -1)
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' From here on, errors are passed over, so the cursor is still reset and NomeFile is still
        ' returned even if conversion or saving fails.
        On Error Resume Next

        ImgPB = New Image(Of Gray, Byte)(NewImmBmp)
        Rip = New Image(Of Gray, Byte)(NewImmBmp.Width + 2 * BorderSize, NewImmBmp.Height, New Gray(255))
        ' White columns BorderSize wide are added on both sides, widening the grayscale copy from
        ' W2 to the requested width.
        CvInvoke.CopyMakeBorder(ImgPB, Rip, 0, 0, BorderSize, BorderSize, BorderType.Constant, New MCvScalar(255))

        ' The number in the file name is the move count: Mosse when Status is "End", otherwise
        ' Mosse - 1. It is formatted to three digits.
        If Status = "End" Then
            resto = Mosse
        Else
            resto = Mosse - 1
        End If
        NomeFile = NomeFileNuovo(NomeFileDaDettagli() & " [" & Format(resto, "000"), ".png")
        Rip.Save(NomeFile)
        ImgPB.Dispose() : Rip.Dispose()
        Font2.Dispose() : Font3.Dispose() : BkgBrush.Dispose() : BkgBrush2.Dispose() : PenBlack.Dispose()
        On Error GoTo 0
        Cursor = Cursors.Default

        Return NomeFile
    End Function

End Class
