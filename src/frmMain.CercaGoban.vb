' Locates a Go board grid in the black-and-white photo FotoBN. A Hough transform finds the image
' lines, and a second Hough transform over their plotted (rho, theta) points splits them into two
' pencils, each converging on a point at infinity. H2CercaGoban drives the search. It estimates
' both vanishing points and measures the median line pitch along a transversal through the image
' centre. It then extends each pencil slot by slot from predicted positions, picks the board size
' and window with the lowest summed E*Pn, and refines the offset with H2NormaL. Results reach the
' rest of the form through the shared GobanEsteso, GobanEstInd, NxN and NN1;
' H2ImpostaVariabiliGlobali writes them and H2NormaL reads them, so the writer must run first.
Option Strict On
Option Explicit On
Option Infer Off

Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Math

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "---------- <Ricerca del Goban> ----------"
    ''' <summary>
    ''' Returns True only through ShiftGoban at the very end; every earlier exit leaves False with
    ''' the globals as cleared by the reset below. CalcolaNN1 = True tries 19, 13 and 9 lines, while
    ''' False keeps the current NN1. Empty slots in all line arrays are marked by the point (0, 0).
    ''' </summary>
    Private Function H2CercaGoban(ByVal CalcolaNN1 As Boolean) As Boolean
        ' ===================================================================

        Dim IndiciDiag As Point            'Estremi della diagonale
        Dim Tolleranza As PointF           'Tolleranza per la ricerca nello spazio HS1
        Dim Dist As Double                 'Variabile di supporto
        Dim AngoloMin As IndiceValore
        Dim Delta() As Double
        Dim DimG As Integer = -1
        Dim Fascio(1) As PointF
        Dim HS1 As Emgu.CV.Image(Of Gray, Byte)
        Dim h, i, k As Integer
        Dim Conta As Integer = 0
        Dim m(1) As Double
        Dim MaxX As Integer = Integer.MinValue
        Dim ThetaMax As Double = Double.NegativeInfinity
        Dim Mediana As PointF
        Dim MinX As Integer = Integer.MaxValue
        Dim ThetaMin As Double = Double.PositiveInfinity
        Dim NumRette(1) As Integer
        Dim YVicini(4) As Double
        Dim Somme(17) As Double
        Dim Norm(1) As PointF
        Dim Migliore As IndiceValore
        Dim NormaMin(1) As IndiceValore
        Dim OP(1) As Double
        Dim VSec, Orizzontale As Integer
        Dim Orizzontali(34) As RettaHS
        Dim Pdiag() As PointF
        Dim PInfty(2) As PointF
        Dim Intersezioni() As PointF
        Dim Centro As Point = New Point(FotoBN.Width \ 2, FotoBN.Height \ 2)
        Dim RettaCV(127, 1) As PointF
        Dim Q(1) As PointF
        Dim RawLines As Emgu.CV.Util.VectorOfPointF = New Emgu.CV.Util.VectorOfPointF()
        Dim LineeHS As Emgu.CV.Util.VectorOfPointF = New Emgu.CV.Util.VectorOfPointF()
        Dim POK(127, 1) As PointF
        Dim RettaH As PointF
        Dim Linee() As PointF
        Dim ShiftHS1 As Integer = 0
        Dim Norme(4) As Double
        Dim P1 As PointF
        Dim RetteMax As Integer
        Dim P2 As PointF
        Dim Verticali(35) As RettaHS

        H2CercaGoban = False
        Dim Direzione, Trasversale As PointF
        Dim VPr As Integer
        Dim VuotoO() As RettaHS = Nothing
        Dim VuotoV() As RettaHS = Nothing
        Dim VuotoN() As IndiceValore = Nothing
        ' DimG = -1 makes H2ImpostaVariabiliGlobali clear GobanEsteso and set GobanEstInd to (-1,
        ' -1) without touching the Nothing arrays.
        H2ImpostaVariabiliGlobali(VuotoO, VuotoV, VuotoN, -1, 0, 0)

        ' ---------------- <Partita già avanzata: nessuna nuova ricerca> ----------------
        If NxN > 0 AndAlso Numero - Numero1 > NxN * NxN * 0.64 Then
            ' Runs only when more moves have been played than 64% of the intersections; the search
            ' is then skipped if the current position also holds more than 64% stones, e.g. 232 or
            ' more on 19x19 (0.64 * 361 = 231.04).
            For i = 0 To NN1
                For k = 0 To NN1
                    If Partita.Stones(i, k, Numero) <> 0 Then Conta = Conta + 1
                Next k
            Next i
            If Conta > NxN * NxN * 0.64 Then Exit Function
        End If

        ' ---------------- <Trasformata di Hough della foto> ----------------
        Me.Cursor = Cursors.WaitCursor
        ' Each result point holds rho in X and theta in Y. The theta step PI/720 is a quarter
        ' degree, and the vote threshold is a twelfth of the shorter side, e.g. 166 for a 2000 px
        ' side.
        CvInvoke.HoughLines(FotoBN, RawLines, 1, PI / 720, Min(FotoBN.Width, FotoBN.Height) \ 12, 0, 0)
        Me.Cursor = Cursors.Default

        ' All lines are folded into Linee and later searched by H2RettaInHS1, but only the first
        ' 128 feed HS1, the pencils and POK, whose arrays have 128 rows.
        RetteMax = UBound(RawLines.ToArray(), 1)
        ' No line at all (a blank photo): no goban.
        If RetteMax < 0 Then Exit Function
        For i = 0 To Min(127, RetteMax)
            If RawLines(i).Y < ThetaMin Then ThetaMin = RawLines(i).Y
            If RawLines(i).Y > ThetaMax Then ThetaMax = RawLines(i).Y
        Next i
        ' If some line is within 3 degrees of theta 0 or PI, lines from the two ends of the theta
        ' range describe nearly the same directions, so rows in HS1 are shifted by 45 and
        ' high-theta lines are folded below.
        If Min(ThetaMin, PI - ThetaMax) * RadToDeg < 3 Then ShiftHS1 = 45

        ReDim Linee(RetteMax)
        ' ThetaMax is reused as the fold threshold; (-rho, theta - PI) describes the same image
        ' line as (rho, theta).
        ThetaMax = PI - PiQuarti(ShiftHS1 \ 45)
        For i = 0 To RetteMax
            If RawLines(i).Y > ThetaMax Then
                Linee(i) = New PointF(-RawLines(i).X, RawLines(i).Y - CSng(PI))
            Else
                Linee(i) = RawLines(i)
            End If
        Next i

        For i = 0 To Min(127, RetteMax)
            If Linee(i).X < MinX Then MinX = CInt(Floor(Linee(i).X))
            If Linee(i).X > MaxX Then MaxX = CInt(Ceiling(Linee(i).X))
        Next i

        ' ---------------- <Spazio HS1 e ricerca dei due fasci> ----------------
        HS1 = New Emgu.CV.Image(Of Gray, Byte)(MaxX - MinX + 1, 181, New Gray(0))
        ' Each line becomes one white pixel: column rho - MinX, row theta in degrees plus
        ' ShiftHS1, in a 181-row image.
        For i = 0 To Min(127, RetteMax)
            HS1.Data(CInt(ShiftHS1 + Linee(i).Y * RadToDeg), CInt(Linee(i).X - MinX), 0) = 255
        Next i
        ' Lines through one common point satisfy rho = Px*cos(theta) + Py*sin(theta), a smooth
        ' curve in (rho, theta); over a short span it is close to straight, so a second Hough with
        ' 7 votes and half-degree steps finds each pencil as a line in HS1.
        CvInvoke.HoughLines(HS1, LineeHS, 1, PI / 360, 7, 0, 0)
        For i = 0 To Min(UBound(LineeHS.ToArray(), 1), 127)
            ' DeltaX 30 keeps only HS1 lines whose distances differ by at least 30 from those
            ' already taken; the loop ends once Fascio(1) is filled.
            If H2InserisciRettaHS2(LineeHS(i), Fascio, 30, HS1.Width) = 1 Then Exit For
        Next i

        ' The pencil whose HS1 distance lies nearer to 90 + ShiftHS1 becomes Orizzontale; it is
        ' later used to decide how the two pencils map onto the GobanEsteso columns.
        If Abs(90 + ShiftHS1 - Fascio(0).X) < Abs(90 + ShiftHS1 - Fascio(1).X) Then
            Orizzontale = 0
        Else
            Orizzontale = 1
        End If

        ' ---------------- <Punti all'infinito dei due fasci> ----------------
        For k = 0 To 1
            Conta = 0
            For i = 0 To Min(127, RetteMax)
                ' Same HS1 coordinates as above: a line joins pencil k when its pixel lies within
                ' 1 of that pencil's HS1 line; others leave a (0, 0) row so H2PendenzaRegressiva
                ' skips them.
                If Abs((Linee(i).X - MinX) * Math.Cos(Fascio(k).Y) + (ShiftHS1 + Linee(i).Y * RadToDeg) * Math.Sin(Fascio(k).Y) - Fascio(k).X) < 1 Then
                    Q(k).X = Q(k).X + Linee(i).X
                    Q(k).Y = Q(k).Y + Linee(i).Y
                    Conta = Conta + 1
                    RettaCV(i, k) = Linee(i)
                Else
                    RettaCV(i, k) = New PointF(0, 0)
                End If
            Next i
            If Conta > 0 Then
                ' Q(k) is the mean (rho, theta) of the pencil; m(k) is the regression slope of
                ' theta on rho.
                Q(k) = New PointF(Q(k).X / Conta, Q(k).Y / Conta)
                m(k) = H2PendenzaRegressiva(RettaCV, k)
                ' Keeps the sign but avoids a division by zero below; a tiny slope sends the point
                ' at infinity very far away, e.g. 1/1e-24.
                If Abs(m(k)) < 0.000000000001 Then
                    If m(k) < 0 Then
                        m(k) = -1.0E-24
                    Else
                        m(k) = 1.0E-24
                    End If
                End If
                ' Differentiating rho = Px*cos(theta) + Py*sin(theta) gives d(rho)/d(theta) = 1/m
                ' = -Px*sin(theta) + Py*cos(theta); solving both at the mean line Q gives the
                ' common point P of the pencil.
                PInfty(k).X = CSng(Q(k).X * Math.Cos(Q(k).Y) - Math.Sin(Q(k).Y) / m(k))
                PInfty(k).Y = CSng(Q(k).X * Math.Sin(Q(k).Y) + Math.Cos(Q(k).Y) / m(k))
                ' OP(k) is the distance from the origin to that point, used by H2InserisciRettaHS1
                ' as the amplitude of the pencil's curve.
                OP(k) = Modulo(PInfty(k), New PointF)
            End If
        Next k

        Direzione = New PointF(PInfty(1).X - PInfty(0).X, PInfty(1).Y - PInfty(0).Y)
        Dist = Modulo(Direzione, New PointF)
        ' Vanishing points less than 1 pixel apart stop the search with False.
        If Dist > 1 Then
            Direzione = New PointF(CSng(Direzione.X / Dist), CSng(Direzione.Y / Dist))
            Dist = Min(FotoBN.Width, FotoBN.Height) / 3
            ' Trasversale is the Hough form of the line through the image centre parallel to the
            ' line joining the two vanishing points; the second point is a third of the shorter
            ' side away.
            Trasversale = H2HoughDaP1P2(Centro, New PointF(CSng(Centro.X + Dist * Direzione.X), CSng(Centro.Y + Dist * Direzione.Y)), ShiftHS1)
            ' Each side is |cos| of the angle between Direzione and the direction from the centre
            ' to one vanishing point; the pencil with the smaller value becomes the principal VPr
            ' and the other VSec.
            If Abs(Direzione.X * (PInfty(0).X - Centro.X) + Direzione.Y * (PInfty(0).Y - Centro.Y)) / Modulo(Centro, PInfty(0)) _
             < Abs(Direzione.X * (PInfty(1).X - Centro.X) + Direzione.Y * (PInfty(1).Y - Centro.Y)) / Modulo(Centro, PInfty(1)) Then
                VPr = 0
            Else
                VPr = 1
            End If
            VSec = 1 - VPr

            For k = 0 To 1
                Norm(k).Y = CSng(Q(k).Y + PiQuarti(2))
                ' rho is the centre projected on the normal at angle Norm(k).Y, so Norm(k) passes
                ' through the image centre.
                Norm(k).X = CSng(FotoBN.Width * Math.Cos(Norm(k).Y) / 2 + FotoBN.Height * Math.Sin(Norm(k).Y) / 2)
            Next k

            For i = 0 To Min(127, RetteMax)
                ' Duplicates are lines whose crossings with Norm lie closer than max(5, shorter
                ' side / 100) pixels, e.g. 20 px on a 3000x2000 photo.
                k = H2InserisciRettaHS1(Linee(i), POK, Max(5, Min(FotoBN.Width, FotoBN.Height) / 100), Fascio, m, MinX, Norm, OP, Q, ShiftHS1)
                If k >= 0 Then NumRette(k) = NumRette(k) + 1
            Next i

            ' Each pencil needs at least 3 accepted lines, otherwise the result stays False.
            If Not (NumRette(0) < 3 Or NumRette(1) < 3) Then
                ' ---------------- <Ordinamento delle rette di ciascun fascio> ----------------
                For k = 0 To 1
                    ' Exchange sort of each pencil's accepted lines by ascending rho, so
                    ' neighbouring slots hold neighbouring lines.
                    For i = 0 To NumRette(k) - 1
                        For Conta = i + 1 To NumRette(k) - 1
                            If POK(i, k).X > POK(Conta, k).X Then
                                P1 = POK(i, k)
                                POK(i, k) = POK(Conta, k)
                                POK(Conta, k) = P1
                            End If
                        Next Conta
                    Next i
                Next k

                ' ---------------- <Passo mediano lungo la trasversale> ----------------
                ReDim Delta(NumRette(VPr) - 2)
                ' Crossings with Trasversale and the gaps between consecutive ones; the median gap
                ' (X) is the grid pitch and its index (Y) picks the pair of lines that bound it.
                ReDim Intersezioni(NumRette(VPr) - 1)
                For i = 0 To NumRette(VPr) - 1
                    Intersezioni(i) = DuRetteCV(Trasversale, POK(i, VPr))
                    If i > 0 Then Delta(i - 1) = Modulo(Intersezioni(i), Intersezioni(i - 1))
                Next i
                Mediana = H2DistanzaMediana(Delta, VPr, NumRette(VPr))

                ' That pair seeds the middle of the 36-slot Verticali (0 to 35); E = 0 and Pn = 0
                ' make them add nothing to the window sums below.
                Verticali(17).RH = POK(CInt(Mediana.Y), VPr)
                Verticali(17).E = 0
                Verticali(17).Pn = 0
                Verticali(18).RH = POK(CInt(Mediana.Y) + 1, VPr)
                Verticali(18).E = 0
                Verticali(18).Pn = 0

                ' ---------------- <Estensione del fascio principale> ----------------
                Tolleranza.Y = 0.005817764F
                ' Tolleranza.Y stays fixed for every search; Tolleranza.X is recomputed per
                ' predicted line.
                For h = 0 To 1
                    P1 = DuRetteCV(Trasversale, Verticali(18 - h).RH)
                    P2 = DuRetteCV(Trasversale, Verticali(17 + h).RH)
                    ' Gives +1 or -1: for h = 0 the steps go from slot 18 past 17, and for
                    ' h = 1 the other way.
                    Conta = Sign((P2.X - P1.X) * Direzione.X + (P2.Y - P1.Y) * Direzione.Y)
                    ' Each step moves P2 one pitch along Direzione and takes the line through P2
                    ' and PInfty(VPr) as the predicted next grid line. k runs 16 down to 0 for h =
                    ' 0 and 19 up to 35 for h = 1.
                    For i = 1 To 17
                        P2 = New PointF(P2.X + Direzione.X * Mediana.X * Conta, P2.Y + Direzione.Y * Mediana.X * Conta)
                        RettaH = H2HoughDaP1P2(P2, PInfty(VPr), ShiftHS1)
                        ' The tolerance scales with the pitch and with |sin| of the angle between
                        ' the predicted line and the transversal, divided by 18.
                        Tolleranza.X = CSng(Abs(Mediana.X * Math.Sin(RettaH.Y - Trasversale.Y) / 18))
                        k = 17 + h + i * (2 * h - 1)
                        Verticali(k) = H2RettaInHS1(RettaH, Linee, Tolleranza, RetteMax)
                        ' When the returned Pn is at most 1, the next step starts from that line's
                        ' crossing so errors in the pitch do not accumulate; otherwise it keeps
                        ' stepping from the predicted point.
                        If Verticali(k).Pn <= 1 Then P2 = DuRetteCV(Verticali(k).RH, Trasversale)
                    Next i
                Next h

                ' ---------------- <Dimensione del Goban> ----------------
                If CalcolaNN1 Then
                    h = 2
                Else
                    h = 0
                End If
                For Conta = 0 To h
                    NormaMin(VPr).Indice = -1
                    NormaMin(VPr).Valore = Double.PositiveInfinity
                    If CalcolaNN1 Then
                        ' Conta = 0, 1, 2 gives DimG = 18, 12, 8, i.e. boards of 19, 13 and 9
                        ' lines, tried from the largest down.
                        DimG = Conta * Conta - 7 * Conta + 18
                    Else
                        DimG = NN1
                    End If
                    For i = 0 To 17
                        Somme(i) = 0
                        ' Sums E*Pn over DimG + 1 consecutive slots; with i up to 17 and DimG = 18
                        ' the last window ends at slot 35.
                        For k = i To i + DimG
                            Somme(i) = Somme(i) + Verticali(k).E * Verticali(k).Pn
                        Next k
                        If Somme(i) < NormaMin(VPr).Valore Then
                            NormaMin(VPr).Indice = i
                            NormaMin(VPr).Valore = Somme(i)
                        End If
                    Next i
                    ' A size is accepted when its best window sum is below 0.75 * DimG, e.g. 13.5
                    ' for 19x19; otherwise DimG returns to -1 and the next size is tried.
                    If NormaMin(VPr).Valore < 0.75 * DimG Then Exit For
                    DimG = -1
                Next Conta

                If DimG >= 0 Then
                    ' ---------------- <Diagonale del Goban> ----------------
                    ReDim Pdiag(Min(DimG, NumRette(VSec) - 1))
                    ' Pairs the i-th line of the window with the i-th secondary line, centring the
                    ' shorter set: DimG 18 with 15 secondary lines gives 15 points, k = 2 + start
                    ' and Conta = 0; with 25 secondary lines, 19 points, k = start and Conta = 3.
                    k = Max((DimG + 1 - NumRette(VSec)) \ 2, 0) + NormaMin(VPr).Indice
                    Conta = Max((NumRette(VSec) - DimG - 1) \ 2, 0)
                    For i = 0 To UBound(Pdiag, 1)
                        Pdiag(i) = DuRetteCV(Verticali(k + i).RH, POK(Conta + i, VSec))
                    Next i

                    AngoloMin.Indice = -1
                    AngoloMin.Valore = Double.PositiveInfinity
                    ' The consecutive triple with the smallest H2TriAngolo value supplies the
                    ' middle point AngoloMin.Indice; the ends then grow outward while each new
                    ' point keeps H2TriAngolo below PI/120.
                    For i = 2 To UBound(Pdiag, 1)
                        Dist = H2TriAngolo(Pdiag(i), Pdiag(i - 1), Pdiag(i - 2))
                        If Dist < AngoloMin.Valore Then
                            AngoloMin.Indice = i - 1
                            AngoloMin.Valore = Dist
                        End If
                    Next i

                    If AngoloMin.Indice >= 0 Then
                        IndiciDiag.X = AngoloMin.Indice - 1
                        IndiciDiag.Y = AngoloMin.Indice + 1
                        Dist = PI / 120
                        For i = IndiciDiag.X - 1 To 0 Step -1
                            If Not (H2TriAngolo(Pdiag(i), Pdiag(IndiciDiag.X), Pdiag(IndiciDiag.Y)) < Dist) Then Exit For
                            IndiciDiag.X = i
                        Next i
                        For i = IndiciDiag.Y + 1 To UBound(Pdiag, 1)
                            If Not (H2TriAngolo(Pdiag(i), Pdiag(IndiciDiag.Y), Pdiag(IndiciDiag.X)) < Dist) Then Exit For
                            IndiciDiag.Y = i
                        Next i
                        ' PInfty(2) comes from the diagonal's two end points and the two vanishing
                        ' points, and is the target point for the diagonal lines drawn in the
                        ' secondary extension.
                        PInfty(2) = DuRette(Pdiag(IndiciDiag.X), Pdiag(IndiciDiag.Y), PInfty(0), PInfty(1))

                        ' ---------------- <Estensione del fascio secondario> ----------------
                        Conta = AngoloMin.Indice + Max((NumRette(VSec) - DimG - 1) \ 2, 0)
                        ' Maps point AngoloMin.Indice to slot 17 of Orizzontali (0 to 34); Conta
                        ' uses the same POK offset as the Pdiag pairing above.
                        For i = IndiciDiag.X - AngoloMin.Indice To IndiciDiag.Y - AngoloMin.Indice
                            Orizzontali(17 + i).RH = POK(Conta + i, VSec)
                            Orizzontali(17 + i).E = 0
                            Orizzontali(17 + i).Pn = 0
                        Next i
                        For h = 0 To 1
                            k = 2 * h - 1
                            ' For h = 0 (k = -1) slots run down from just below the first filled
                            ' one to 0; for h = 1 (k = +1) up from just above the last filled one
                            ' to 34.
                            For i = IndiciDiag.X * (1 - h) + IndiciDiag.Y * h - AngoloMin.Indice + 17 + k To UBound(Orizzontali, 1) * h Step k
                                ' Crosses the window's centre line with the previous secondary
                                ' line, joins that crossing to PInfty(2), and intersects the
                                ' result with the adjacent line of the window. E.g. start 3, DimG
                                ' 18: slots 12 and 11 or 13. The resulting point should lie on the
                                ' next secondary line.
                                P2 = DuRetteCV(H2HoughDaP1P2(DuRetteCV(Verticali(NormaMin(VPr).Indice + DimG \ 2).RH, Orizzontali(i - k).RH), PInfty(2), ShiftHS1), Verticali(NormaMin(VPr).Indice + DimG \ 2 + k).RH)
                                RettaH = H2HoughDaP1P2(P2, PInfty(VSec), ShiftHS1)
                                ' Uses cos of the angle where the principal extension used sin.
                                Tolleranza.X = CSng(Abs(Mediana.X * Math.Cos(RettaH.Y - Trasversale.Y) / 18))
                                Orizzontali(i) = H2RettaInHS1(RettaH, Linee, Tolleranza, RetteMax)
                            Next i
                        Next h

                        NormaMin(VSec).Indice = -1
                        NormaMin(VSec).Valore = Double.PositiveInfinity
                        ' i stops at 16 so that i + DimG stays within Orizzontali's 35 slots for
                        ' DimG = 18.
                        For i = 0 To 16
                            Somme(i) = 0
                            For k = i To i + DimG
                                Somme(i) = Somme(i) + Orizzontali(k).E * Orizzontali(k).Pn
                            Next k
                            If Somme(i) < NormaMin(VSec).Valore Then
                                NormaMin(VSec).Indice = i
                                NormaMin(VSec).Valore = Somme(i)
                            End If
                        Next i

                        k = 0
                        ' Two sums either side of the best. Out-of-range ones (past slot 16, the last
                        ' this pencil filled) become +Infinity and never qualify.
                        For i = NormaMin(VSec).Indice - 2 To NormaMin(VSec).Indice + 2
                            If i >= 0 And i <= 16 Then
                                YVicini(k) = Somme(i)
                            Else
                                YVicini(k) = Double.PositiveInfinity
                            End If
                            k = k + 1
                        Next i

                        ' Must precede H2NormaL, which reads GobanEsteso, GobanEstInd and NN1 as
                        ' set here.
                        H2ImpostaVariabiliGlobali(Orizzontali, Verticali, NormaMin, DimG, VPr, Orizzontale)

                        ' ---------------- <Correzione dell'Offset> ----------------
                        Norme(2) = -1
                        ' Norme(2) = -1 marks the centre as not yet measured. The offset is
                        ' refined only when the best sum is below 1, and a neighbour offset is
                        ' measured only if its sum is under 4 times the best plus 0.001. The
                        ' centre's own H2NormaL is computed once, on the first such neighbour.
                        If YVicini(2) < 1 Then
                            For i = 0 To 4
                                If i <> 2 Then
                                    If YVicini(i) < 4 * YVicini(2) + 0.001 Then
                                        If Norme(2) < 0 Then Norme(2) = H2NormaL(0, VPr = Orizzontale)
                                        Norme(i) = H2NormaL(i - 2, VPr = Orizzontale)
                                    Else
                                        Norme(i) = Double.PositiveInfinity
                                    End If
                                End If
                            Next i
                        End If

                        Migliore.Indice = -1
                        Migliore.Valore = Double.PositiveInfinity
                        ' If no neighbour was measured, Norme(2) = -1 beats the leftover entries
                        ' (0 from Dim or +Infinity), so the shift is 0.
                        For i = 0 To 4
                            If Norme(i) < Migliore.Valore Then
                                Migliore.Valore = Norme(i)
                                Migliore.Indice = i
                            End If
                        Next i
                        ' Shifts the window start by -2 to +2 slots along the secondary pencil's
                        ' GobanEstInd component.
                        If Migliore.Indice >= 0 Then
                            If VSec = Orizzontale Then
                                GobanEstInd.Y = GobanEstInd.Y + (Migliore.Indice - 2)
                            Else
                                GobanEstInd.X = GobanEstInd.X + (Migliore.Indice - 2)
                            End If
                        End If
                        H2CercaGoban = ShiftGoban()
                    End If
                End If
            End If
        End If
    End Function
#End Region

#Region "---------- <Funzioni> ----------"
    ''' <summary>
    ''' Sorts Delta in place with the gap indices as companion keys. X is the median gap and Y the
    ''' original index of a middle gap. Delta holds NRette - 1 gaps: with an odd gap count the
    ''' middle one is taken, and with an even count the two middle ones are averaged. E.g. gaps 10,
    ''' 12, 50, 11, 13 sort to 10, 11, 12, 13, 50 with indices 0, 3, 1, 4, 2, so X = 12 and Y = 1.
    ''' </summary>
    Private Function H2DistanzaMediana _
     (ByVal Delta() As Double, ByVal VPr As Integer, ByVal NRette As Integer) As PointF
        ' =========================================================================
        Dim Indici(NRette - 2) As Integer
        Dim j As Integer

#Region "---------- <Inizializzazione degli indici> ----------"
        ' ----------------------------------------------------

        For j = 0 To NRette - 2
            Indici(j) = j
        Next j

#End Region

#Region "---------- <Ordinamento e calcolo della mediana> ----------"
        ' --------------------------------------------------------

        Array.Sort(Delta, Indici)

        If NRette Mod 2 = 0 Then
            H2DistanzaMediana.X = CSng(Delta(NRette \ 2 - 1))
            H2DistanzaMediana.Y = CSng(Indici(NRette \ 2 - 1))
        Else
            H2DistanzaMediana.X = CSng((Delta(NRette \ 2 - 1) + Delta(NRette \ 2)) / 2)
            ' Of the two middle gaps, Y takes the one whose original index is nearer NRette \ 2; a
            ' tie keeps the lower one.
            If Abs(Indici(NRette \ 2 - 1) - NRette \ 2) > Abs(Indici(NRette \ 2) - NRette \ 2) Then
                H2DistanzaMediana.Y = CSng(Indici(NRette \ 2))
            Else
                H2DistanzaMediana.Y = CSng(Indici(NRette \ 2 - 1))
            End If
        End If

#End Region

    End Function

    ''' <summary>
    ''' Converts the line through P1 and P2 to (rho, theta) form. A vertical pair gives an infinite
    ''' Single quotient, whose Atan is +/-PI/2.
    ''' </summary>
    Private Function H2HoughDaP1P2 _
     (ByVal P1 As PointF, ByVal P2 As PointF, ByVal ShiftHS1 As Integer) As PointF
        ' ==========================================================================

        H2HoughDaP1P2.Y = CSng(Atan((P2.Y - P1.Y) / (P2.X - P1.X)) + PiQuarti(2))
        ' rho is P1 projected on the normal direction.
        H2HoughDaP1P2.X = CSng(P1.X * Math.Cos(H2HoughDaP1P2.Y) + P1.Y * Math.Sin(H2HoughDaP1P2.Y))
        ' Same fold as Linee in H2CercaGoban, so predicted lines can be compared with detected
        ' ones.
        If H2HoughDaP1P2.Y > PI - PiQuarti(ShiftHS1 \ 45) Then
            H2HoughDaP1P2.Y = H2HoughDaP1P2.Y - CSng(PI)
            H2HoughDaP1P2.X = -H2HoughDaP1P2.X
        End If
    End Function

    ''' <summary>
    ''' Publishes a found grid: with DimG &lt; 0 it clears GobanEsteso and sets GobanEstInd to (-1,
    ''' -1). Otherwise it sets NxN = DimG + 1 and NN1 = DimG. It copies the two pencils so that the
    ''' secondary one goes into column 1 when it is Orizzontale, and into column 0 otherwise.
    ''' </summary>
    Private Sub H2ImpostaVariabiliGlobali _
     (ByRef Orizzontali() As RettaHS, ByRef Verticali() As RettaHS, ByRef NormaMin() As IndiceValore, ByVal DimG As Integer, ByVal VPr As Integer, ByVal Orizzontale As Integer)
        ' =============================================================================================================================================================

        Dim VSec As Integer
        Dim H As RettaHS
        Dim Shift As Boolean
        Dim i, j As Integer

        VSec = 1 - VPr
        Shift = (VSec = Orizzontale)
        If DimG < 0 Then
            For j = 0 To 1
                For i = 0 To UBound(GobanEsteso, 1)
                    GobanEsteso(i, j).E = 0
                    GobanEsteso(i, j).Pn = 0
                    GobanEsteso(i, j).RH = New PointF(0, 0)
                Next i
            Next j
            GobanEstInd = New Point(-1, -1)
            Exit Sub
        End If

        NxN = DimG + 1
        NN1 = DimG
        j = UBound(Verticali, 1)
        For i = 0 To j
            If Shift Then
                GobanEsteso(i, 0) = Verticali(i)
                ' Orizzontali has one slot fewer than Verticali, so its copy stops before j.
                If i < j Then GobanEsteso(i, 1) = Orizzontali(i)
            Else
                If i < j Then GobanEsteso(i, 0) = Orizzontali(i)
                GobanEsteso(i, 1) = Verticali(i)
            End If
        Next i

        If Shift Then
            GobanEstInd = New Point(NormaMin(VPr).Indice, NormaMin(VSec).Indice)
        Else
            GobanEstInd = New Point(NormaMin(VSec).Indice, NormaMin(VPr).Indice)
        End If
        ' If the middle line of column 0 has negative rho, the column is reversed (skipping a
        ' trailing empty slot) and the window start remapped. E.g. j = 34, start 5, DimG 18: old
        ' slots 5 to 23 become 11 to 29, and 34 - 5 - 18 = 11.
        If GobanEsteso(j \ 2, 0).RH.X < 0 Then
            If GobanEsteso(j, 0).RH = New PointF(0, 0) Then j = j - 1
            For i = 0 To (j - 1) \ 2
                H = GobanEsteso(i, 0)
                GobanEsteso(i, 0) = GobanEsteso(j - i, 0)
                GobanEsteso(j - i, 0) = H
            Next i
            GobanEstInd.X = j - GobanEstInd.X - DimG
        End If
    End Sub
    ''' <summary>
    ''' Assigns a line to the nearer pencil in HS1 and returns that pencil's index, or -1 if the
    ''' line is rejected or all 128 slots are full.
    ''' </summary>
    Private Function H2InserisciRettaHS1 _
     (ByVal retta As PointF, ByRef HL(,) As PointF, ByVal Delta As Double, ByVal Fascio() As PointF, ByVal m() As Double, ByVal MinX As Integer, ByVal Norm() As PointF, ByVal OP() As Double, ByVal Q() As PointF, ByVal ShiftHS1 As Integer) As Integer
        ' ===================================================================================================================================================================================================================

        Dim ind, i As Integer
        Dim H(1) As Double
        Dim P1, P2 As PointF
        Dim x As Double

        H(0) = Abs((retta.X - MinX) * Math.Cos(Fascio(0).Y) + (ShiftHS1 + retta.Y * RadToDeg) * Math.Sin(Fascio(0).Y) - Fascio(0).X)
        H(1) = Abs((retta.X - MinX) * Math.Cos(Fascio(1).Y) + (ShiftHS1 + retta.Y * RadToDeg) * Math.Sin(Fascio(1).Y) - Fascio(1).X)

        If H(0) < H(1) Then ind = 0 Else ind = 1
        If m(ind) < 0 Then
            ' Predicts theta from rho on the pencil's curve anchored at the mean line Q, choosing
            ' the branch by the sign of the slope; the ratio is clamped to [-1, 1] so Asin stays
            ' defined.
            x = -Asin(Min(Max(-1, retta.X / OP(ind)), 1)) + Asin(Q(ind).X / OP(ind)) + Q(ind).Y
        Else
            x = Asin(Min(Max(-1, retta.X / OP(ind)), 1)) - Asin(Q(ind).X / OP(ind)) + Q(ind).Y
        End If

        ' A line more than 0.011 rad off its predicted theta does not belong to the pencil.
        If Abs(retta.Y - x) > 0.011 Then
            H2InserisciRettaHS1 = -1
            Exit Function
        End If

        ' Lines are compared by their crossings with Norm through the image centre; a crossing
        ' within Delta pixels of a stored line is treated as a duplicate.
        P1 = DuRetteCV(Norm(ind), retta)
        For i = 0 To UBound(HL, 1)
            P2 = DuRetteCV(Norm(ind), HL(i, ind))
            If Modulo(P1, P2) < Delta Then
                H2InserisciRettaHS1 = -1
                Exit Function
            End If
            ' The first empty slot receives the line.
            If (HL(i, ind).X = 0) AndAlso (HL(i, ind).Y = 0) Then
                HL(i, ind) = retta
                H2InserisciRettaHS1 = ind
                Exit Function
            End If
        Next i
        H2InserisciRettaHS1 = -1
    End Function
    ''' <summary>
    ''' Stores Retta in the first empty slot of Fascio and returns its index, or -1 when a filled
    ''' slot lies within DeltaX in X or no slot is free.
    ''' </summary>
    Private Function H2InserisciRettaHS2 _
     (ByVal Retta As PointF, ByRef Fascio() As PointF, ByVal DeltaX As Integer, ByVal w As Integer) As Integer
        ' ==================================================================================================== 

        Dim i As Integer

        H2InserisciRettaHS2 = -1
        For i = 0 To UBound(Fascio)
            If Abs(Retta.X - Fascio(i).X) < DeltaX AndAlso (Fascio(i).X <> 0 OrElse Fascio(i).Y <> 0) Then
                Exit Function
            End If
            If (Fascio(i).X = 0) AndAlso (Fascio(i).Y = 0) Then
                Fascio(i) = Retta
                H2InserisciRettaHS2 = i
                Exit Function
            End If
        Next i
    End Function
    ''' <summary>
    ''' True when P lies inside the bounds of FileAttuale.
    ''' </summary>
    Private Function H2Interno _
     (ByVal P As PointF) As Boolean
        ' ===========================

        If (P.X >= 0) _
        AndAlso (P.Y >= 0) _
        AndAlso (P.X < FileAttuale.Width) _
        AndAlso (P.Y < FileAttuale.Height) Then
            H2Interno = True
        Else
            H2Interno = False
        End If

    End Function
    ''' <summary>
    ''' Scores a grid window shifted by OffSet slots by the lightness spread in strips next to its
    ''' two outermost lines. Smaller means more uniform, and +Infinity marks a window outside
    ''' GobanEsteso or a sample outside the image.
    ''' </summary>
    Private Function H2NormaL _
     (ByVal OffSet As Integer, ByVal Ruotare As Boolean) As Double
        ' ===========================================================

        Dim j As Integer               'Indice della Retta Verticale
        Dim H, t As Double             'Variabili di supporto
        Dim K As Integer               'Indice del Quadrato
        Dim i As Integer               'Numero dei Pixel
        Dim Q As Point                 'Punto nello spazio Immagine da analizzare
        Dim RH(1) As PointF            'Retta Trasversale
        Dim X(NN1 - 1) As Double       'Deviazioni standard delle N1 Luminosità nella parallela
        Dim Z As Double                'Media progressiva
        Dim S As Double                'Somma degli scarti quadratici
        Dim Ind As Integer             'Indice dell'Offset (0 vrt oppure 1 ortz)
        Dim GEInd As Point             'Indici trasposti se Ruotare

        ' Ind selects which GobanEsteso column is shifted; Ruotare swaps both the column and the
        ' two index components.
        Ind = 1
        GEInd = GobanEstInd
        If Ruotare Then
            GEInd = New Point(GobanEstInd.Y, GobanEstInd.X)
            Ind = 0
        End If

        ' The window of NN1 + 1 lines starting at GEInd.Y + OffSet must fit in the column.
        If (GEInd.Y + OffSet < 0) Or (GEInd.Y + NN1 + OffSet > UBound(GobanEsteso, 1)) Then
            H2NormaL = Double.PositiveInfinity
            Exit Function
        End If

        H2NormaL = 0
        For j = 0 To 1
            ' ---------------- <I due cicli For: Elaborazione dei NN1 Quadrati> ----------------
            For k = 1 To NN1
                ' RH(1) first holds the mean (rho, theta) of two adjacent lines of the other
                ' column, a line through the middle of square k.
                RH(1).X = (GobanEsteso(GEInd.X + k, 1 - Ind).RH.X + GobanEsteso(GEInd.X + k - 1, 1 - Ind).RH.X) / 2
                RH(1).Y = (GobanEsteso(GEInd.X + k, 1 - Ind).RH.Y + GobanEsteso(GEInd.X + k - 1, 1 - Ind).RH.Y) / 2
                For i = 0 To 1
                    RH(i) = DuRetteCV(GobanEsteso(GEInd.Y + j * (NN1 - 1) + i + OffSet, Ind).RH, RH(1))
                Next i
                i = 0
                S = 0
                Z = 0
                ' t from -0.5 to 1.5 covers the strip plus half its length on each side, sampled
                ' about every 1.5 pixels.
                For t = -0.5 To 1.5 Step 1.5 / Modulo(RH(1), RH(0))
                    Q = New Point(CInt(t * RH(0).X + (1 - t) * RH(1).X), CInt(t * RH(0).Y + (1 - t) * RH(1).Y))
                    If Not H2Interno(Q) Then
                        ' ------------------------ <Obbligatorio> ------------------------
                        ' .....................................................
                        H2NormaL = Double.PositiveInfinity
                        Exit Function
                        ' .....................................................
                    End If
                    i = i + 1
                    ' Running (Welford) mean Z and sum of squared deviations S of channel 1 of
                    ' FileHLS.
                    H = CDbl(FileHLS.Data(Q.Y, Q.X, 1)) - Z
                    Z = Z + H / i
                    S = S + H * (FileHLS.Data(Q.Y, Q.X, 1) - Z)
                Next t
                ' Standard deviation of the samples for this square.
                If i > 0 Then X(k - 1) = Sqrt(S / i)
            Next k
            ' ---------------- <Calcolo del peso come somma delle deviazioni standard mediane> ----------------
            Array.Sort(X)
            ' Adds the two middle values of the sorted deviations for each side; NN1 is 18, 12 or
            ' 8 in the sizes tried, so these are the two central ones.
            H2NormaL = H2NormaL + (X(NN1 \ 2 - 1) + X(NN1 \ 2))
        Next j

    End Function
    ''' <summary>
    ''' Least-squares slope of Y on X over the non-empty rows of column j: (n*Sxy - Sx*Sy) / (n*Sxx
    ''' - Sx^2).
    ''' </summary>
    Private Function H2PendenzaRegressiva(ByRef P(,) As PointF, ByVal j As Integer) As Double
        ' ===================================================================================

        Dim H, U1, U2, V1, V2, Un As Double
        Dim i As Integer

        U1 = 0 : U2 = 0 : V1 = 0 : V2 = 0 : Un = 0
        For i = 0 To UBound(P, 1)
            ' Rows equal to (0, 0) mark lines outside the pencil and are left out of the sums.
            If (P(i, j).X <> 0) Or (P(i, j).Y <> 0) Then
                U1 = U1 + P(i, j).X                 ' U1 = Σx
                U2 = U2 + P(i, j).X * P(i, j).X     ' U2 = Σx^2
                V1 = V1 + P(i, j).X * P(i, j).Y     ' V1 = Σxy
                V2 = V2 + P(i, j).Y                 ' V2 = Σy
                Un = Un + 1                         ' Un = Σ1
            End If
        Next i
        If UBound(P) > 0 Then
            H = Un * U2 - U1 * U1
            H2PendenzaRegressiva = (Un * V1 - U1 * V2) / H  ' Coeff. angolare
        Else
            H2PendenzaRegressiva = 0
        End If
    End Function

#End Region

End Class
