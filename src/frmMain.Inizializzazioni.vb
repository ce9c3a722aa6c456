Option Explicit On

Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.IO
Imports System.Math

Partial Public Class frmMain
    Inherits Form

    Private Sub H2Raffinamento(ByVal RaffinaVertici As Boolean)

        ' Calcola in modo ultra-preciso le intersezioni del Goban
        ' RaffinaVertici = True richiede che i 4 vertici siano già stati valutati

        Dim RL(NN1), RC(NN1) As RettaPerDuePunti
        Dim L, C As Integer

        For L = 0 To NN1
            If RaffinaVertici Or ((L > 0) And (L < NN1)) Then
                ' Border lines are refined only when RaffinaVertici is True. Otherwise they pass
                ' through the current corner points unchanged.
                RL(L) = RaffinamentoRegressivo(Goban(0, L), Goban(NN1, L), -1)
                RC(L) = RaffinamentoRegressivo(Goban(L, 0), Goban(L, NN1), -1)
            Else
                RL(L).P1 = Goban(0, L)
                RL(L).P2 = Goban(NN1, L)
                RC(L).P1 = Goban(L, 0)
                RC(L).P2 = Goban(L, NN1)
            End If
        Next

        For L = 0 To NN1
            For C = 0 To NN1
                If RaffinaVertici Or ((L > 0) And (L < NN1) Or (C > 0 Or C < NN1)) Then
                    ' Each intersection is column line L crossed with row line C, rounded to whole
                    ' pixels.
                    Goban(L, C) = Point.Round(DuRette(RC(L).P1, RC(L).P2, RL(C).P1, RL(C).P2))
                End If
            Next
        Next

    End Sub

    Private Function H2RettaInHS1(ByVal Retta As PointF, ByRef SemiRawLines() As PointF, ByVal Tolleranza As PointF, ByVal NMax As Integer) As RettaHS

        ' Prova ad approssimare le rette per l'origine (o per detta) introducendo una
        ' tolleranza (se le rette sono approssimazione di classe 1, includono 0.95 delle rette reali)

        Dim R As Integer
        Dim dX, dY, E0 As Double

        E0 = Double.PositiveInfinity
        For R = 0 To NMax
            ' Distances are scaled by the tolerance, so a value below 1 is within tolerance. For
            ' example, X 100 against 103 with Tolleranza.X = 5 gives 0.6.
            dX = Abs(Retta.X - SemiRawLines(R).X) / Tolleranza.X
            dY = Abs(Retta.Y - SemiRawLines(R).Y) / Tolleranza.Y
            If dX < 1 AndAlso dY < 1 Then
                H2RettaInHS1.RH = SemiRawLines(R)
                ' Pn is the match position as a fraction of NMax: R = 4 with NMax = 10 gives 0.4.
                ' The scan stops at the first line within tolerance, not at the nearest one.
                H2RettaInHS1.Pn = R / NMax
                H2RettaInHS1.E = dX + dY
                Exit Function
            ElseIf dX + dY < E0 Then
                E0 = dX + dY
            End If
        Next

        H2RettaInHS1.RH = Retta
        ' Pn = 2 lies outside the 0..1 range a match can give, so it marks that nothing was found.
        ' E then holds the best combined scaled distance.
        H2RettaInHS1.Pn = 2
        H2RettaInHS1.E = E0

    End Function

    Private Function H2TriAngolo(ByVal P2 As PointF, ByVal P1 As PointF, ByVal P0 As PointF) As Double

        ' This is the cosine of the turn from P0→P1 to P1→P2. Min clamps rounding above 1, which
        ' would make Acos return NaN. Collinear points going the same way give 0.
        H2TriAngolo = Acos(Min(((P2.X - P1.X) * (P1.X - P0.X) + (P2.Y - P1.Y) * (P1.Y - P0.Y)) / (Modulo(P2, P1) * Modulo(P1, P0)), 1))

    End Function

    Private Sub HandicapCheck(ByRef Nere As Integer, ByRef Jap As Boolean)

        Dim Riga As String

        ' Riga starts as the bare warning. The box at the end appears only if some case appended
        ' text to it.
        Riga = D("Warning!", -1)

        Select Case Nere

            Case 0
                ' Se il Bianco ha già mosso, o il Nero passa, o sono presenti Pietre Neutrali
                If MsgBox(D("Warning!", -1) & vbCrLf & vbCrLf & D("White moved first. Did Black pass?", -1), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, D("PhotoKifu - Elaboration", -1)) = MsgBoxResult.Yes Then
                    ' 998 and 999 are markers passed back through ByRef Nere; both lie above any
                    ' real stone count.
                    Nere = 998
                Else
                    If IndiceElemento(cboRegole, cboRegole.Text) >= 0 Then
                        ' Siamo nei casi Cinese (o simile) e Komi != 0
                        Riga = Riga & vbCrLf & vbCrLf & D("White moved first and this is not compatible with declared rules (that will be ignored).", -1)
                        Riga = Riga & vbCrLf & D("Please, select a suitable set of rules.", -1)
                        cboRegole.SelectedIndex = -1 ' "", che non serve più a un accidente
                        Nere = 999
                    End If
                End If

            Case 1
                ' Giapponesi senza Handicap e Nero non ha cliccato nemmeno gli Hoshi
                If cboHandicap.SelectedIndex <> -1 Then
                    Riga = Riga & vbCrLf & vbCrLf & Format(cboHandicap.SelectedIndex + 1) & D(" handicap stones were declared, yet none was found.", -1)
                    cboHandicap.SelectedIndex = -1 ' Ovvero, l'effetto di resettaHandicap
                End If

            Case Else
                ' SelectedIndex + 1 is the declared number of stones, so index -1 means none. On a
                ' mismatch the combo takes the count that was found.
                If cboHandicap.SelectedIndex + 1 <> Nere Then
                    Riga = Riga & vbCrLf & vbCrLf & Format(cboHandicap.SelectedIndex + 1) & D(" handicap stones were declared, yet they are ", -1) & Format(Nere) & "."
                    SetHandicap(Nere)
                End If
                ' Se Handicap non standard ma regole Giapponesi senza Handicap e non rilevati due Handicap, l'Handicap non è ammissibile
                If (cboRegole.Text = D("Japanese", -1) Or cboRegole.Text = D("AGA", -1)) And Not Jap Then
                    Riga = Riga & vbCrLf & vbCrLf & D("### rules were declared, yet handicap stones are not placed on hoshi points.", -1).Replace("###", cboRegole.Text)
                    Riga = Riga & vbCrLf & D("Declared rules will be ignored.", -1)
                    Riga = Riga & vbCrLf & D("Please, select a suitable set of rules.", -1)
                    cboRegole.SelectedIndex = -1 ' "", che non serve più a un accidente
                End If

        End Select

        If Riga <> D("Warning!", -1) Then MsgBox(Riga, MsgBoxStyle.Exclamation, D("PhotoKifu - Elaboration", -1))

    End Sub

    Private Function HandicapDaLista() As Integer

        ' Date regole e lista mosse, ritorna il valore corretto per l'Handicap

        HandicapDaLista = 0
        If (cboRegole.Text = D("Japanese", -1)) Or (cboRegole.Text = D("AGA", -1)) Then
            ' Regole Giapponesi o AGA con Handicap > 0
            For R = 0 To lstMosse.Rows.Count - 2
                ' Under Japanese or AGA rules, only leading Black rows without a move number count
                ' as handicap. Under any other rules, every leading Black row counts.
                If CStr(lstMosse.Rows(R).Cells(0).Value) = "" And Strings.Left(Trim(UCase(lstMosse.Rows(R).Cells(1).Value)), 1) = D("B", -1) Then
                    HandicapDaLista += 1
                Else
                    Exit For
                End If
            Next
        Else
            ' Regole Cinesi o simili
            For R = 0 To lstMosse.Rows.Count - 2
                If Strings.Left(Trim(UCase(lstMosse.Rows(R).Cells(1).Value)), 1) = D("B", -1) Then
                    HandicapDaLista += 1
                Else
                    Exit For
                End If
            Next
        End If

        ' A single leading Black stone is an ordinary first move, so it gives no handicap.
        If HandicapDaLista <= 1 Then HandicapDaLista = 0 ' Ignora eventuali "errori" di un punto
        ' The handicap combo is updated here as well as returned.
        SetHandicap(HandicapDaLista)

    End Function

    Private Function IndiceElemento(ByRef cbo As ComboBox, ByVal riga As String) As Integer

        ' Cerca l'elemento corrispondente nella lista combobox
        ' Ritorna -1 se non trovato

        Dim i As Integer

        IndiceElemento = -1
        riga = LCase(Trim(riga))

        For i = 0 To cbo.Items.Count - 1
            ' There is no Exit For, so with duplicate items the last match wins. The comparison
            ' ignores case and surrounding spaces.
            If LCase(Trim(cbo.Items(i))) = riga Then IndiceElemento = i
        Next

    End Function

    Private Sub InizializzaBirapporti()

        ' Inizializza BirapportoVertici e BVToll usati per l'esclusione dei moduli (punto 2)

        Dim I, J As Integer
        Dim IV(3) As Point

        ' Corners are taken in the order (0,0), (NN1,0), (NN1,NN1), (0,NN1); IV keeps the same
        ' order below.
        BirapportoVertici = AMRBirapporto(Goban(0, 0), Goban(NN1, 0), Goban(NN1, NN1), Goban(0, NN1))
        BVToll = Double.PositiveInfinity
        For I = 0 To 3
            For J = 0 To 2
                If I = 0 Then
                    IV(0) = Goban((3 - J) \ 2, (J + 1) \ 2)
                Else
                    IV(0) = Goban(0, 0)
                End If
                If I = 1 Then
                    IV(1) = Goban(NN1 - (3 - J) \ 2, (J + 1) \ 2)
                Else
                    IV(1) = Goban(NN1, 0)
                End If
                If I = 2 Then
                    IV(2) = Goban(NN1 - (3 - J) \ 2, NN1 - (J + 1) \ 2)
                Else
                    IV(2) = Goban(NN1, NN1)
                End If
                If I = 3 Then
                    IV(3) = Goban((3 - J) \ 2, NN1 - (J + 1) \ 2)
                Else
                    IV(3) = Goban(0, NN1)
                End If
                ' Replaces one corner at a time with one of its three inward neighbours. For I =
                ' 0, the values J = 0, 1, 2 give Goban(1,0), Goban(1,1) and Goban(0,1).
                BVToll = Min(BVToll, (BirapportoVertici - AMRBirapporto(IV(0), IV(1), IV(2), IV(3))).Magnitude)
            Next
        Next
        ' Keeping 42% of the smallest one-step change means that moving a single corner by one
        ' grid line always falls outside the tolerance.
        BVToll *= 0.42

    End Sub

    Private Sub InizializzaGoban()

        Dim Centro As Point

        ' Inizializza la griglia di analisi

        Centro = New Point(FotoBN.Width \ 2, FotoBN.Height \ 2)

        ' A negative NN1 means the board size is not yet known, so it defaults to 19x19.
        If NN1 < 0 Then
            NN1 = 18
            NxN = 19
        End If

        ' The starting guess is a trapezoid wider at the bottom. On a 1600x1200 photo the corners
        ' are (400,200), (1200,200), (1400,1050) and (200,1050).
        Goban(0, 0).X = Centro.X \ 2
        Goban(0, 0).Y = Centro.Y \ 3

        Goban(NN1, 0).X = 3 * Centro.X \ 2
        Goban(NN1, 0).Y = Centro.Y \ 3

        Goban(NN1, NN1).X = 7 * Centro.X \ 4
        Goban(NN1, NN1).Y = 7 * Centro.Y \ 4

        Goban(0, NN1).X = Centro.X \ 4
        Goban(0, NN1).Y = 7 * Centro.Y \ 4

        CalcolaGriglia(True)

    End Sub

    Private Sub InizializzaMiniGoban()

        Dim OX, OY, DB As Integer
        Dim X0, X1, Y0 As Integer
        Dim T As String
        Dim BW(1) As SolidBrush
        Dim GobanFont As New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular)
        Dim MGoban As New Bitmap(picStones.Width, picStones.Height)
        Dim gMG As Graphics = Graphics.FromImage(MGoban)
        Dim pMG As Pen = New Pen(Color.Black)
        Dim Dim_Goban, NoHoshi As Integer
        Dim FotoTmp As Image(Of Bgr, Byte)

        ' Prepara la griglia per la visualizzazione delle pietre
        ' Inizializza MG e MGPietre

        Dim_Goban = 247 \ NxN
        ' Cells are 247 \ NxN pixels: 13 for 19x19, 19 for 13x13, 27 for 9x9. OX centres the
        ' leftover width; for 9x9 that gives 20 + 13 + 2 = 35.
        OX = 20 + Dim_Goban \ 2 + (247 - NxN * Dim_Goban) \ 2
        OY = 20 + Dim_Goban \ 2

        FotoTmp = New Image(Of Bgr, Byte)(picStones.ErrorImage.Width, picStones.ErrorImage.Height)
        FotoTmp.Bitmap = picStones.ErrorImage
        For X0 = 0 To FotoTmp.Width - 1
            For Y0 = 0 To FotoTmp.Height - 1
                ' Pixels of exactly B 0, G 0, R 128 in the sprite sheet are background and take
                ' the board colour. Emgu stores the channels in B, G, R order.
                If FotoTmp.Data(Y0, X0, 0) = 0 AndAlso FotoTmp.Data(Y0, X0, 1) = 0 AndAlso FotoTmp.Data(Y0, X0, 2) = 128 Then
                    FotoTmp.Data(Y0, X0, 0) = GobanRGB.B
                    FotoTmp.Data(Y0, X0, 1) = GobanRGB.G
                    FotoTmp.Data(Y0, X0, 2) = GobanRGB.R
                End If
            Next
        Next

        ' Each size takes its two stone sprites from its own column of ErrorImage, one above the
        ' other. Any other size leaves MGPietre unset and NoHoshi at 0.
        Select Case NxN
            Case 9
                FotoTmp.ROI = New Rectangle(32, 0, Dim_Goban, Dim_Goban)
                MGPietre(0) = FotoTmp.Copy
                FotoTmp.ROI = New Rectangle(32, Dim_Goban, Dim_Goban, Dim_Goban)
                MGPietre(1) = FotoTmp.Copy
                NoHoshi = 2
            Case 13
                FotoTmp.ROI = New Rectangle(13, 0, Dim_Goban, Dim_Goban)
                MGPietre(0) = FotoTmp.Copy
                FotoTmp.ROI = New Rectangle(13, Dim_Goban, Dim_Goban, Dim_Goban)
                MGPietre(1) = FotoTmp.Copy
                NoHoshi = 3
            Case 19
                FotoTmp.ROI = New Rectangle(0, 0, Dim_Goban, Dim_Goban)
                MGPietre(0) = FotoTmp.Copy
                FotoTmp.ROI = New Rectangle(0, Dim_Goban, Dim_Goban, Dim_Goban)
                MGPietre(1) = FotoTmp.Copy
                NoHoshi = 3
        End Select

        gMG.Clear(SystemColors.Control)

        BW(0) = New SolidBrush(GobanRGB)
        gMG.FillRectangle(BW(0), OX - Dim_Goban \ 2 - 1, OY - Dim_Goban \ 2 - 1, NxN * Dim_Goban + 2, NxN * Dim_Goban + 2)
        For J = 0 To NN1
            T = Mid(Coord, J + 1, 1)
            gMG.DrawString(T, GobanFont, Brushes.Black, OX + 2 + J * Dim_Goban - TextRenderer.MeasureText(T, GobanFont).Width \ 2, OY + NN1 * Dim_Goban + Dim_Goban \ 2 + 5)
            gMG.DrawString(T, GobanFont, Brushes.Black, OX + 2 + J * Dim_Goban - TextRenderer.MeasureText(T, GobanFont).Width \ 2, OY - TextRenderer.MeasureText(Coord, GobanFont).Height - Dim_Goban \ 2 - 4)
            T = Format(NxN - J)
            ' Single-digit row numbers are padded by DB so they line up with two-digit ones. DB is
            ' reused further down for the hoshi spacing.
            If NxN - J > 9 Then DB = 0 Else DB = (TextRenderer.MeasureText("10", GobanFont).Width - TextRenderer.MeasureText(T, GobanFont).Width) \ 2 - 1
            gMG.DrawString(T, GobanFont, Brushes.Black, OX - DB + NoHoshi - Dim_Goban \ 2 + NxN * Dim_Goban + TextRenderer.MeasureText("10", GobanFont).Width - TextRenderer.MeasureText(T, GobanFont).Width, OY + J * Dim_Goban - TextRenderer.MeasureText(Coord, GobanFont).Height \ 2)
            gMG.DrawString(T, GobanFont, Brushes.Black, OX - DB - 1 - TextRenderer.MeasureText(T, GobanFont).Width - Dim_Goban \ 2, OY + J * Dim_Goban - TextRenderer.MeasureText(Coord, GobanFont).Height \ 2)
        Next

        For J = 0 To NN1
            gMG.DrawLine(pMG, OX, OY + J * Dim_Goban, OX + NN1 * Dim_Goban, OY + J * Dim_Goban)
            gMG.DrawLine(pMG, OX + J * Dim_Goban, OY, OX + J * Dim_Goban, OY + NN1 * Dim_Goban)
        Next

        DB = (NxN * NxN - 12 * NxN + 107) \ 40
        ' Hoshi dots go on a 3x3 lattice spaced DB lines either side of the centre.
        For X0 = -DB To DB Step DB
            For X1 = -DB To DB Step DB
                gMG.FillRectangle(Brushes.Black, OX + (X0 + NN1 \ 2) * Dim_Goban - 1, OY + (X1 + NN1 \ 2) * Dim_Goban - 1, 3, 3)
            Next
        Next
        MG(1) = New Image(Of Bgr, Byte)(MGoban)
        gMG.Dispose() : pMG.Dispose() : GobanFont.Dispose() : BW(0).Dispose() : MGoban.Dispose() : FotoTmp.Dispose()

    End Sub

    Private Sub InizializzaRitagli()

        Dim I, X0, Y0 As Integer
        Dim RitDim As Size

        ' Inizializza gli array di ritagli e coordinate del Ritaglio, 
        ' usati per la rilevazione delle Pietre

        For I = 0 To 3
            If I = 0 Or I = 3 Then X0 = 0 Else X0 = NN1
            If I < 2 Then Y0 = 0 Else Y0 = NN1
            If IsNothing(FotoBN) Then
                Ritaglio(I) = Nothing
                RitaglioROI(I) = Nothing
            Else
                ' The half-size of the crop is 75% of the stone size minus one. The full crop is 1
                ' + 2 * half wide, so it stays centred on the corner. A 40x36 stone gives a 59x53
                ' crop.
                RitDim = New Size(CInt(DimensionePietra(X0, Y0, 4) * 0.75) - 1, CInt(DimensionePietra(X0, Y0, 5) * 0.75) - 1)   ' 75% della Pietra
                FotoBN.ROI = New Rectangle(Goban(X0, Y0) - RitDim, New Size(1 + 2 * RitDim.Width, 1 + 2 * RitDim.Height))
                Ritaglio(I) = FotoBN.Copy
                ' The top-left of the crop is kept as an offset from its corner, so a match of the
                ' crop in a later photo maps back to the corner.
                RitaglioROI(I) = FotoBN.ROI.Location - New Size(Goban(X0, Y0))
            End If
        Next
        ' The ROI is reset so later work on FotoBN sees the whole image.
        If Not IsNothing(FotoBN) Then FotoBN.ROI = Rectangle.Empty

    End Sub

    Private Sub InizializzaSliderMosse()

        ' Inizializza lo slider delle Mosse

        trbMosse.Maximum = Numero2
        trbMosse.Minimum = Numero1

        If Numero2 - Numero1 > 200 Then
            trbMosse.TickFrequency = 20
            trbMosse.LargeChange = 20
        Else
            trbMosse.TickFrequency = 10
            trbMosse.LargeChange = 10
        End If

        ' TrackBar.Value throws if set outside Minimum..Maximum, so the move number is clamped
        ' first.
        trbMosse.Value = Min(Max(Numero, trbMosse.Minimum), trbMosse.Maximum)

    End Sub

    Private Function LibGruppo(ByVal X As Integer, ByVal Y As Integer, ByVal n As Integer, Optional ByVal LGInit As Boolean = True) As Integer

        ' Se LGInit = True, il punto (X,Y) viene considerato la pietra che origina glia analisi, e le Libertà vengono calcolate. 
        ' Se LGInit = False, le Libertà non vengono ricalcolate, ma aumentate se il gruppo include (X,Y).
        ' Quindi, se è LGInit = True, si dovrà impostare (X, Y) come una pietra dello stesso colore della mano n, o una Libertà
        ' Se è LGInit = False, si deve passare un pietra dello stesso colore dell'origine.
        ' In ogni caso una eventuale mano V viene considerata come una libertà
        ' Ritorna il numero di Libertà del Gruppo, o -1 se il punto iniziale è vuoto

        Dim C, L As Integer,  PColor As Integer
        ' LGColore and LGTotL are Static, so every recursive call shares one colour and one
        ' running liberty count. Only a call with LGInit = True resets them, so two groups cannot
        ' be counted at the same time.
        Static LGColore As Integer, LGTotL As Integer

        If LGInit Then
            LGColore = Partita.Stones(X, Y, n)
            LGTotL = 0
            For C = 0 To NN1
                For L = 0 To NN1
                    Gruppo(C, L) = 0
                Next
            Next
            If LGColore = 0 Then
                LibGruppo = -1
                Exit Function
            End If
        End If

        PColor = Partita.Stones(X, Y, n)
        If PColor = LGColore Then
            ' Gruppo marks 1 for a stone already in the group and 2 for an empty point already
            ' counted. Each liberty is therefore counted once, however many stones of the group
            ' touch it. Stones of the other colour are skipped.
            If Gruppo(X, Y) = 0 Then
                Gruppo(X, Y) = 1
                If Y > 0 Then LibGruppo(X, Y - 1, n, False)
                If Y < NN1 Then LibGruppo(X, Y + 1, n, False)
                If X > 0 Then LibGruppo(X - 1, Y, n, False)
                If X < NN1 Then LibGruppo(X + 1, Y, n, False)
            End If
        ElseIf PColor = 0 Then
            If Gruppo(X, Y) = 0 Then
                LGTotL += 1
                Gruppo(X, Y) = 2
            End If
        End If

        ' Inner calls throw their result away; only the top-level value matters, and 0 means the
        ' group has no liberties left.
        LibGruppo = LGTotL

    End Function

    Private Sub Lista2SGF()

        ' Converte lo Storico delle mosse (la Lista lstMosse) nelle stringhe MosseSGF, BiancheSGF e HandicapSGF

        Dim R As Integer
        Dim T, CL, MS As String

        ' Analizza la lista delle mosse e genera MosseSGF (Mossa dopo mossa), HandicapSGF e BiancheSGF

        HandicapSGF = ""
        BiancheSGF = ""
        MosseSGF = ""
        ' Rows.Count - 2 leaves out the last grid row.
        For R = 0 To lstMosse.Rows.Count - 2
            T = UCase(Trim(lstMosse(1, R).Value))
            If Strings.Left(T, 2) = D("W", -1) & ":" Then CL = "W" Else CL = "B"
            ' Drops the two-character colour prefix, leaving the coordinate or Pass.
            T = Trim(Strings.Right(T, Len(T) - 2))
            If T = D("Pass", -1) Or T = "" Then
                MS = ""
            Else
                ' SGF letters: the 1-based position of the column letter in Coord plus 96 gives
                ' 'a' for the first column. Rows count from the top, so on 19x19 row 19 gives 'a'
                ' and row 4 gives 'p'.
                MS = ChrW(InStr(Coord, Strings.Left(T, 1), CompareMethod.Binary) + 96)
                MS &= ChrW(97 + NxN - CInt(Val(Strings.Right(T, Len(T) - 1))))
            End If
            ' Rows with no move number are setup stones: White ones go to BiancheSGF, Black ones
            ' to HandicapSGF.
            If CStr(lstMosse(0, R).Value) = "" Then
                If CL = "W" Then
                    ' La mossa è nella griglia delle pietre Bianche di partenza
                    BiancheSGF &= "[" & RotazioneSGF(MS) & "]"
                Else
                    ' La mossa è di preparazione dello Handicap
                    HandicapSGF &= "[" & RotazioneSGF(MS) & "]"
                End If
            Else
                MosseSGF &= ";" & CL & "[" & RotazioneSGF(MS) & "]"
            End If
        Next

        ' Each trailing pass is exactly four characters, ";B[]" or ";W[]". Every pass at the end
        ' of the game is removed.
        While MosseSGF.EndsWith(";B[]") Or MosseSGF.EndsWith(";W[]")
            MosseSGF = Strings.Left(MosseSGF, Len(MosseSGF) - 4)
        End While

    End Sub

    Private Sub LoadFoto(ByVal NomeFile As String, Optional ByVal Mostra As Boolean = True)

        ' Carica file NomeFile in FileAttuale (Cv) e FotoBN
        ' Carica FileAttuale H&L in FileHLS (Cv)
        ' Aggiorna il Tag del controllo picFoto
        ' Mostra la foto in picFoto

        FileAttuale = New Image(Of Bgr, Byte)(NomeFile)
        ' Manual calibration is kept only when the same file is reloaded, compared without regard
        ' to case.
        EffettuataCalibrazioneManuale = (LCase(picFoto.Tag) = LCase(NomeFile)) And EffettuataCalibrazioneManuale
        If Not IsNothing(FotoBN) Then FotoBNOld = FotoBN.Clone

        If Not IsNothing(CannyQ) Then CannyQ = Nothing

        If NxN < 0 Then
            ' Siamo in fase di Test, con R_Rettangolo<>0
            ' Autocorregge il Gamma della FileAttuale
            CV_Autogamma(FileAttuale)
            FotoBN = CV_DifferenceOfGaussians(FileAttuale)
            ' Ridimensiona la Foto per evitare elaborazioni troppo lunghe
            If FileAttuale.Width > LatoMax Or FileAttuale.Height > LatoMax Then FileAttuale = FileAttuale.Resize(Min(LatoMax / FileAttuale.Width, LatoMax / FileAttuale.Height), Inter.Area)
            ' In fase di Test, quando R_Rettangolo<>0, la foto è ancora rettangolare e non è nota NN1,
            ' quindi si salta AMR
            FotoRettRosso = FileAttuale.Clone
        Else

            ' Siamo in elaborazione (anche errata, ma senza R_Elabora forzato);
            ' Ridimensiona la Foto e ne autocorregge il gamma
            If FileAttuale.Width > LatoMax Or FileAttuale.Height > LatoMax Then FileAttuale = FileAttuale.Resize(Min(LatoMax / FileAttuale.Width, LatoMax / FileAttuale.Height), Inter.Area)
            CV_Autogamma(FileAttuale)
            ' Se è attiva, applica A.M.R.
            FotoBN = CV_DifferenceOfGaussians(FileAttuale)
            ' The Sigmoid LUT is applied after FotoBN is built, so FotoBN comes from the image
            ' before the LUT.
            CvInvoke.LUT(FileAttuale, Sigmoid, FileAttuale)
            ' EvitareAMR is a one-shot flag: it skips AMR for this load only.
            If EvitareAMR Then
                ' Non lancia A.M.R. sulla foto, ma lo farà dopo il precaricamento
                ' utilizzando questo flag, per forzatura del Goban
                EvitareAMR = False
            Else
                ' Applica A.M.R.
                AMR()
            End If

        End If

        ' FileHLS is built from the final adjusted image.
        FileHLS = FileAttuale.Convert(Of Hls, Byte)
        picFoto.Tag = NomeFile

        If NxN > 0 And chkRettifica.Checked Then CalcolaRettificazione(True)
        ' Status is matched as a substring of "Start|Error|Pause".
        If Mostra And (chkMostraFoto.Checked Or InStr("Start|Error|Pause", Status) > 0) Then
            If NxN > 0 And chkRettifica.Checked Then
                picFoto.Image = FileAttualeQ.ToBitmap
            Else
                picFoto.Image = FileAttuale.ToBitmap
            End If
            picFoto.Refresh()
        End If

        ' DoEvents lets the form repaint before processing goes on.
        Application.DoEvents()

    End Sub

    Private Sub LoadINI()

        ' Carica PhotoKifu.ini

        Dim PKini As StreamReader

        lblStatus.Text = D("Data entry.", -1)
        ' A missing file gets default settings, with the language taken from the Windows culture,
        ' and is written out at once.
        If Not IO.File.Exists(HomePath & "PhotoKifu.ini") Then
            ' PhotoKifu.ini non trovato, Default:
            If Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName = "it" Then
                optIT.Checked = True
            Else
                optEN.Checked = True
            End If
            chkMassimizza.Checked = False
            chkPK.Checked = True
            chkSGF.Checked = True
            chkKifu.Checked = True
            chkDecorazioni.Checked = False
            chkMostraFoto.Checked = True
            chkRettifica.Checked = False
            cboLarghezza.SelectedIndex = 1
            txtLarghezza.Text = "8"
            txtDPI.Text = "300"
            CheckDimensioneKifu()
            SaveINI()
            Exit Sub
        End If

        ' With On Error Resume Next, a failing read leaves that setting as it was and carries on.
        On Error Resume Next
        Dim IniOK As Boolean = True
        PKini = New StreamReader(HomePath & "PhotoKifu.ini")

        ' IniOK starts True and turns False at any mismatch, including a header with
        ' another version. When it ends up False, the file is rewritten at the end.
        If PKini.ReadLine <> "[PhotoKifu v" & Versione & " by Luca Ferri & Paolo Gatti]" Then IniOK = False
        ' Lines are read in a fixed order with no key lookup, so a missing or extra line shifts
        ' every value after it.
        Select Case VRead(PKini.ReadLine, "Language=", "EN", IniOK, Integer.MinValue, Integer.MinValue)
            Case "EN" : optEN.Checked = True
            Case "IT" : optIT.Checked = True
            Case Else
                If Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName = "it" Then
                    optIT.Checked = True
                Else
                    optEN.Checked = True
                End If
                IniOK = False
        End Select
        chkMassimizza.Checked = VRead(PKini.ReadLine, "MaximiseOnError=", False, IniOK, Integer.MinValue, Integer.MinValue)
        chkPK.Checked = VRead(PKini.ReadLine, "SavePK=", True, IniOK, Integer.MinValue, Integer.MinValue)
        chkSGF.Checked = VRead(PKini.ReadLine, "SaveSGF=", True, IniOK, Integer.MinValue, Integer.MinValue)
        chkKifu.Checked = VRead(PKini.ReadLine, "SaveKifu=", True, IniOK, Integer.MinValue, Integer.MinValue)
        chkDecorazioni.Checked = VRead(PKini.ReadLine, "ShowCoordinates=", False, IniOK, Integer.MinValue, Integer.MinValue)
        chkMostraFoto.Checked = VRead(PKini.ReadLine, "ShowElaboration=", True, IniOK, Integer.MinValue, Integer.MinValue)
        chkRettifica.Checked = VRead(PKini.ReadLine, "ShowRectification=", False, IniOK, Integer.MinValue, Integer.MinValue)
        If PKini.ReadLine <> "" Then IniOK = False
        If PKini.ReadLine <> "[Kifu]" Then IniOK = False
        Select Case VRead(PKini.ReadLine, "Unit=", "in", IniOK, Integer.MinValue, Integer.MinValue)
            Case "cm" : cboLarghezza.SelectedIndex = 0
            Case "in" : cboLarghezza.SelectedIndex = 1
            Case "px" : cboLarghezza.SelectedIndex = 2
            Case Else
                IniOK = False
                cboLarghezza.SelectedIndex = 1
        End Select
        txtLarghezza.Text = VRead(PKini.ReadLine, "Width=", "8", IniOK, Integer.MinValue, Integer.MinValue)
        ' Only the first comma is turned into a dot.
        If InStr(txtLarghezza.Text, ",") > 0 Then Mid(txtLarghezza.Text, InStr(txtLarghezza.Text, ","), 1) = "."
        txtDPI.Text = VRead(PKini.ReadLine, "DPI=", "300", IniOK, Integer.MinValue, Integer.MinValue)

        PKini.Close()
        On Error GoTo 0

        CheckDimensioneKifu()

        If Not IniOK Then
            Beep()
            SaveINI()
        End If

    End Sub

End Class
