' Tracks the four board corners from one photo to the next and rebuilds the grid of intersection
' points from them. It also holds helpers for sampling stones, placing labels, writing the result
' text and rectifying perspective. AMR drives corner tracking: AMRVertice template-matches each
' corner against the previous frame, and AMRQuartoVertice can rebuild one bad corner from the
' other three through the stored cross-ratio. AMRRaffinamento snaps the corners to fitted sides,
' and the outcome is checked against the old corners before it is written to Goban and
' Partita.Vertici. CalcolaGriglia then fills Goban from its corners, and CalcolaRettificazione
' warps FileAttuale to a square using those corners.
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.Numerics
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Returns True at once when manual calibration was done, leaving Goban untouched. Otherwise it
    ''' returns True when the tracked corners are accepted and False when it falls back to the
    ''' previous corners; in both cases Goban, Partita.Vertici and the grid are rewritten.
    ''' </summary>
    Private Function AMR() As Boolean
        Dim Cs(3) As Double, I As Integer, J As Integer, K As Integer, R As Double
        Dim dbgSt As String = Format(Numero, "") & ";TempoTotale;"
        Dim RR(3) As Double, Rm As Double = -1, ti As Date = Now, Ts As Boolean
        ' Both tolerances compare against normalized squared-difference minima, where lower means
        ' a better match: X (0.42) is the strict bound and Y (0.5) the loose one.
        Dim Tolleranze As New PointF(0.42, 0.5), V(3) As Point, VM As Integer = -1, VS As String = ""

        If EffettuataCalibrazioneManuale Then Return True
        'Cerco un vertice che soddisfi sicuramente le tolleranze (Rm<Tolleranze.X, R(i)-R(i+2)<Tolleranze.Y)
        For I = 0 To 3
            RR(I) = 1
            ' Ts must be reset on each pass because AMRVertice only ever sets it to True.
            Ts = False
            V(I) = AMRVertice(I, RR(I), Tolleranze, Ts, False)
            ' The window reads cmdArresta and ticks its countdown while a photo is worked on.
            Application.DoEvents()
            If Ts Then VS = VS & Format(I, "")
            dbgSt &= ";" & Format(CInt(100 * RR(I)), "")
        Next I
        dbgSt &= ";" & VS & ";"

        For I = 0 To 3
            ' VM is the corner with the highest (worst) score, and the strict > keeps the first
            ' index on ties. It must be found before Array.Sort reorders RR and loses the link to
            ' corner indices.
            If RR(I) > Rm Then Rm = RR(I) : VM = I
        Next I
        Array.Sort(RR)
        ' After sorting, RR(2) is the second-worst score and RR(3) the worst. A corner is rebuilt
        ' only when three corners score below 0.42 and one scores above 0.5. For example, scores
        ' 0.1, 0.2, 0.3, 0.7 rebuild the last corner, while 0.1, 0.2, 0.45, 0.7 rebuild nothing.
        If VM >= 0 And RR(2) < Tolleranze.X And RR(3) > Tolleranze.Y Then
            ' "VM + 1 And 3" parses as (VM + 1) And 3 because + binds tighter, so the indices wrap
            ' modulo 4. For VM = 3 the other corners are passed as 0, 1, 2, in cyclic order.
            V(VM) = AMRQuartoVertice(V(VM + 1 And 3), V(VM + 2 And 3), V(VM + 3 And 3), VM)
        Else
            ' VM = -1 marks that no corner was rebuilt, which switches off the displacement test
            ' below.
            VM = -1
        End If
        AMRRaffinamento(V)
        If VM >= 0 Then dbgSt &= Format(VM, "")
        ' R is the distance between the refined corners' cross-ratio and the reference
        ' BirapportoVertici; it is later compared with BVToll.
        R = (BirapportoVertici - AMRBirapporto(V(0), V(1), V(2), V(3))).Magnitude
        dbgSt &= ";S0;S1;S2;S3;;" & Format(R, "0.000")

        'Controllo i vertici (eventualmente rettificati) rispetto alla prima ipotesi
        'Calcolo le distanze tra i vertici forniti dall'algoritmo e quelli presunti
        For I = 0 To 1
            For J = 0 To 1
                ' K = I + 3J - 2IJ maps (0,0)→0, (1,0)→1, (1,1)→2 and (0,1)→3, matching the corner
                ' order used by V.
                K = I + 3 * J - 2 * I * J
                Cs(K) = Modulo(V(K), Goban(I * NN1, J * NN1))
                ' Fills placeholder S<K> in the debug text with that corner's shift from the old
                ' grid.
                dbgSt = dbgSt.Replace("S" & Format(K, ""), Format(Cs(K), "0.0"))
            Next J
        Next I
        ' After sorting, Cs(1) and Cs(2) are the second and third smallest corner shifts.
        Array.Sort(Cs)
        'Se il birapporto dei 4 vertici è diverso da quello presunto, si applica l'ipotesi
        'Se i vertici tra loro sono abbasanza coerenti, ma lo scostamento (non più del secondo) 
        'tra loro e quelli della vecchia goban è molto grande, rettifico la nuova goban.
        If (R > BVToll And BirapportoVertici <> Complex.Zero) _
           Or (VM >= 0 And Cs(2) > 2 * (Cs(1) + 1)) Then
            ' The corners are rejected when the cross-ratio drifts beyond BVToll, which is tested
            ' only when a nonzero reference exists. They are also rejected when, after a rebuild,
            ' the third smallest shift exceeds twice the second plus one pixel. For example,
            ' shifts 1, 2, 9, 12 are rejected because 9 > 2 × (2 + 1) = 6.
            AMR = False
            ' On rejection the previous corners are restored and refined again.
            V(0) = Goban(0, 0) : V(1) = Goban(NN1, 0) : V(2) = Goban(NN1, NN1) : V(3) = Goban(0, NN1)
            AMRRaffinamento(V)
            dbgSt &= ";No:"
            If R > BVToll And BirapportoVertici <> Complex.Zero _
                Then dbgSt &= "Birapporto"
            If VM >= 0 And Cs(2) > 2 * (Cs(1) + 1) _
                Then dbgSt &= "DeltaV"
        Else
            AMR = True : dbgSt &= ";OK"
        End If

        ' Assegno la nuova posizione dei vertici
        For I = 0 To 1
            For J = 0 To 1
                K = I + 3 * J - 2 * I * J
                ' Goban and the per-photo record Partita.Vertici receive the same corners.
                Goban(I * NN1, J * NN1) = V(K) : Partita.Vertici(I, J, Numero) = V(K)
            Next J
        Next I
        ' Rebuilds every grid point, interior included, from the new corners.
        CalcolaGriglia(True)
    End Function
    ''' <summary>
    ''' Cross-ratio of the four points taken as complex numbers. Shifting the labels by two places
    ''' (C, D, A, B) gives the same value.
    ''' </summary>
    Private Function AMRBirapporto(ByVal A As Point, ByVal B As Point, ByVal C As Point, ByVal D As Point) As Complex
        Dim p1 As New Complex(A.X, A.Y), p2 As New Complex(B.X, B.Y)
        Dim p3 As New Complex(C.X, C.Y), p4 As New Complex(D.X, D.Y)
        Return ((p1 - p3) * (p2 - p4)) / ((p2 - p3) * (p1 - p4))
    End Function
    ''' <summary>
    ''' Maps a position along side Lato to grid coordinates: 0 is top (Y = 0), 1 right (X = NN1), 2
    ''' bottom, 3 left. Any other side gives (-1,-1).
    ''' </summary>
    Private Function AMRp(ByVal Posizione As Integer, ByVal Lato As Integer) As Point
        Select Case Lato
            Case 0 : AMRp.X = Posizione : AMRp.Y = 0 ' sopra
            Case 1 : AMRp.X = NN1 : AMRp.Y = Posizione ' destra
            Case 2 : AMRp.X = Posizione : AMRp.Y = NN1 ' sotto
            Case 3 : AMRp.X = 0 : AMRp.Y = Posizione ' sinistra
            Case Else : AMRp.X = -1 : AMRp.Y = -1
        End Select
    End Function
    ''' <summary>
    ''' Solves AMRBirapporto(A, B, C, D) = er for the unknown A. Rearranging er(B−C)(A−D) =
    ''' (A−C)(B−D) gives the formula below; the caller passes the other corners in cyclic order
    ''' after k.
    ''' </summary>
    Private Function AMRQuartoVertice(ByVal B As Point, ByVal C As Point, ByVal D As Point, ByVal k As Integer) As Point
        Dim p2 As New Complex(B.X, B.Y), p3 As New Complex(C.X, C.Y), p4 As New Complex(D.X, D.Y)
        Try
            Dim er As Complex = BirapportoVertici
            ' A shift by one label turns λ into λ/(λ−1). For example, points 0, 1, 2, 4 give λ =
            ' 1.5, and the order 1, 2, 4, 0 gives 3 = 1.5/0.5. Odd k therefore needs the
            ' transformed value.
            If (k And 1) = 1 Then er = er / (er - 1)
            Dim A As Complex = (p3 * (p4 - p2) + p4 * er * (p2 - p3)) / (p4 - p2 + er * (p2 - p3))
            AMRQuartoVertice.X = CInt(A.Real) : AMRQuartoVertice.Y = CInt(A.Imaginary)
        Catch ex As Exception
            AMRQuartoVertice.X = -1 : AMRQuartoVertice.Y = -1
        End Try
    End Function
    Private Sub AMRRaffinamento(ByRef V() As Point)
        Dim I As Integer, Rette(3) As RettaPerDuePunti
        For I = 0 To 3
            Rette(I) = RaffinamentoRegressivo(V(I), V((I + 1) Mod 4), I)
        Next I
        For I = 0 To 3
            V(I) = Point.Round(DuRette(Rette(I).P1, Rette(I).P2, Rette(((I + 3) Mod 4)).P1, Rette(((I + 3) Mod 4)).P2))
        Next I
    End Sub
    Private Function AMRVertice(ByVal Vertice As Integer, ByRef Rmin As Double, ByVal Tolleranze As PointF, ByRef Sovrascritto As Boolean, Optional ByVal ShowDebug As Boolean = False) As Point
        Dim B As Size, I As Integer, J As Integer, R As Double, Vmin As Double
        ' Corner index to grid coordinates: 0→(0,0), 1→(NN1,0), 2→(NN1,NN1), 3→(0,NN1).
        I = IIf(Vertice = 0 Or Vertice = 3, 0, NN1) : J = IIf(Vertice < 2, 0, NN1)
        ' The template half-size is three quarters of DimensionePietra fields 4 and 5, minus one.
        ' A size of 40 gives B = 29 and a 59-pixel template cut from FotoBNOld around the old
        ' corner.
        B = New Size(CInt(DimensionePietra(I, J, 4) * 0.75) - 1, CInt(DimensionePietra(I, J, 5) * 0.75) - 1)
        FotoBNOld.ROI = New Rectangle(Goban(I, J) - B, New Size(1 + 2 * B.Width, 1 + 2 * B.Height))
        ' The search half-size in FotoBN is tripled: 87 in the example, giving a 175-pixel window
        ' and 117 candidate offsets per axis.
        B = New Size(3 * B.Width, 3 * B.Height)
        FotoBN.ROI = New Rectangle(Goban(I, J) - B, New Size(1 + 2 * B.Width, 1 + 2 * B.Height))
        Dim ML As Point, MaxL As Point
        CvInvoke.MinMaxLoc(FotoBN.MatchTemplate(FotoBNOld, TemplateMatchingType.SqdiffNormed), Vmin, R, ML, MaxL)
        ' The search origin is Goban−3B and the template origin is Goban−B, so the result is Goban
        ' + ML − 2B. In the example, ML = 58 means the corner did not move.
        AMRVertice.X = Goban(I, J).X + ML.X + FotoBN.ROI.X - FotoBNOld.ROI.Location.X
        AMRVertice.Y = Goban(I, J).Y + ML.Y + FotoBN.ROI.Y - FotoBNOld.ROI.Location.Y
        Rmin = Vmin
        ' A score below 0.5 stores this template and its offset from the corner as a fallback for
        ' later photos.
        If Rmin < Tolleranze.Y Then
            Ritaglio(Vertice) = FotoBNOld.Copy : RitaglioROI(Vertice) = FotoBNOld.ROI.Location - New Size(Goban(I, J))
        ElseIf Not IsNothing(Ritaglio(Vertice)) Then
            CvInvoke.MinMaxLoc(FotoBN.MatchTemplate(Ritaglio(Vertice), TemplateMatchingType.SqdiffNormed), Vmin, R, ML, MaxL)
            If Vmin < Tolleranze.X Then
                Sovrascritto = True : Rmin = Vmin
                ' RitaglioROI holds −B, so subtracting it moves the match's top-left corner to the
                ' template centre.
                AMRVertice.X = ML.X + FotoBN.ROI.X - RitaglioROI(Vertice).X
                AMRVertice.Y = ML.Y + FotoBN.ROI.Y - RitaglioROI(Vertice).Y
            End If
        End If
        If ShowDebug Then
            FotoBN.Not.Save(modPhotoKifu.HomePath & "temp\" & Format(Numero, "000") & "-I" & Format(Vertice, "") & ".png")
            If Sovrascritto Then
                Ritaglio(Vertice).Not.Save(modPhotoKifu.HomePath & "temp\" & Format(Numero, "000") & "-T" & Format(Vertice, "") & Format(100 * Vmin / R, "s_[00.0]") & ".png")
            Else
                FotoBNOld.Not.Save(modPhotoKifu.HomePath & "temp\" & Format(Numero, "000") & "-T" & Format(Vertice, "") & Format(100 * Vmin / R, "_[00.0]") & ".png")
            End If
            Dim BMP As Graphics = Graphics.FromImage(picFoto.Image)
            'Permette di distinguere i vertici sovrascritti
            Dim penW As New Pen(Brushes.Red, 3)
            If Rmin < Tolleranze.X Then penW = New Pen(Brushes.White, 3)
            If Rmin < Tolleranze.Y Then penW = New Pen(Brushes.Orange, 3)
            penW.Alignment = Drawing2D.PenAlignment.Center
            Dim pnt As Point = AMRVertice
            ' In the rectified view the cross is drawn at the point mapped through QDaFoto.
            If chkRettifica.Checked Then pnt = QDaFoto(pnt)
            BMP.DrawLine(penW, pnt.X - 15, pnt.Y, pnt.X + 15, pnt.Y)
            BMP.DrawLine(penW, pnt.X, pnt.Y - 15, pnt.X, pnt.Y + 15)
            picFoto.Refresh()
            BMP.Dispose()
        End If
        ' Clearing both ROIs lets later code work on the full images.
        FotoBNOld.ROI = Rectangle.Empty : FotoBN.ROI = Rectangle.Empty
        Return AMRVertice
    End Function
    Private Function AnalizzaIncrocio(ByVal x As Integer, ByVal y As Integer) As Double()
        Dim A As Integer, B As Integer, I As Integer, J As Integer
        Dim D As Integer, Db As Integer, Dg As Integer, Dr As Integer
        Dim Db_Dg As Double, Db_Dg_R As Double, Cp As Double, dCp As Double, dFotoHLS As Double, R2 As Double, R2Prec As Double, R4 As Double, RiC As Double
        Dim f(5) As Double, L As Integer, S As Double
        Dr = 0 : Dg = 0 : Db = 0 : Cp = 0
        ' (iXa,iYa) is the grid point and (iXb,iYb) is that point moved by SG(x,y).
        Dim iXa As Integer = Goban(x, y).X, iXb As Integer = iXa + SG(x, y).Width
        Dim iYa As Integer = Goban(x, y).Y, iYb As Integer = iYa + SG(x, y).Height

        D = DimensionePietra(x, y, 4) / 6
        L = 0 ' Num di pixel verificati
        Dim Dm2 As Integer = D * D, Dm6_4 As Integer = D * D * 4 / 9
        Dim dX1 As Integer, dY1 As Integer, dX2 As Integer, dY2 As Integer, f1 As Integer, f2 As Integer, fH As Integer
        For J = iXb - D To iXb + D
            dY1 = J - iXa : dY2 = J - iXb
            For I = iYb - D To iYb + D
                dX1 = I - iYa : dX2 = I - iYb
                ' Keeps pixels within D of the shifted point and at least 2D/3 from the grid
                ' point, since Dm6_4 is (2D/3)². For D = 6 the limits are 36 and 16.
                If dY2 * dY2 + dX2 * dX2 <= Dm2 AndAlso dY1 * dY1 + dX1 * dX1 >= Dm6_4 Then
                    ' Emgu stores colours as BGR, so channels 2, 1, 0 are red, green, blue. In the
                    ' HLS image, channels 0 and 2 are hue and saturation.
                    Dr += FileAttuale.Data(I, J, 2) : Dg += FileAttuale.Data(I, J, 1) : Db += FileAttuale.Data(I, J, 0) 'Somme dei colori
                    Cp += FileHLS.Data(I, J, 0) : R4 += FileHLS.Data(I, J, 2)
                    L += 1
                End If
            Next I
        Next J
        ' Db_Dg is the grey mean of the ring, and the three channel means are truncated by integer
        ' division.
        Db_Dg = (Db + Dg + Dr) / (L * 3) : Dr \= L : Dg \= L : Db \= L
        Cp /= L : R4 /= L
        ' Distance of the mean colour from the grey axis, which is zero for pure grey. R2 is luma
        ' with 0.299/0.587/0.114 weights, and f(0) stays 0.
        Db_Dg_R = Math.Sqrt((Db_Dg - Dr) ^ 2 + (Db_Dg - Dg) ^ 2 + (Db_Dg - Db) ^ 2)
        R2 = 0.299 * Dr + 0.587 * Dg + 0.114 * Db
        f(1) = R2 : f(2) = Db_Dg_R
        'Analizzo i punti sul perimetro della circonferenza per colorare correttamente la pietra
        S = 0 : RiC = DimensionePietra(x, y, 4) / 8 : dFotoHLS = 0 : R2Prec = 0
        ' Takes 73 samples along a path whose radius grows from 0 to RiC (a stone size divided by
        ' 8). The path is centred on the grid point when Partita.Stones for this photo is 0, and
        ' on the shifted point otherwise.
        For I = 0 To 360 Step 5
            A = RiC * I / 360 * Cos(I)
            B = RiC * I / 360 * Sin(I)
            If Partita.Stones(x, y, Numero) = 0 _
                Then f1 = FileAttuale(iYa + B, iXa + A).Red _
                Else f1 = FileAttuale(iYb + B, iXb + A).Red
            If Partita.Stones(x, y, Numero) = 0 _
                Then f2 = FileAttuale(iYa + B, iXa + A).Green _
                Else f2 = FileAttuale(iYb + B, iXb + A).Green
            If Partita.Stones(x, y, Numero) = 0 _
                Then fH = FileAttuale(iYa + B, iXa + A).Blue _
                Else fH = FileAttuale(iYb + B, iXb + A).Blue
            Db_Dg = (f1 + f2 + fH) / 3
            Db_Dg_R = Math.Sqrt((Db_Dg - f1) ^ 2 + (Db_Dg - f2) ^ 2 + (Db_Dg - fH) ^ 2)
            R2 = 0.299 * f1 + 0.587 * f2 + 0.114 * fH
            ' Step length in the (colour deviation, luma) plane between consecutive samples. It is
            ' skipped when the previous luma is zero, which is always so for the first sample, and
            ' f(3) sums these steps.
            dCp = 0 : If R2Prec <> 0 Then dCp = Math.Sqrt((Db_Dg_R - dFotoHLS) ^ 2 + (R2 - R2Prec) ^ 2)
            S += dCp
            dFotoHLS = Db_Dg_R : R2Prec = R2
        Next I
        ' f(4) and f(5) are the mean hue and saturation of the ring.
        f(3) = S : f(4) = Cp : f(5) = R4
        Return f
    End Function
    Private Sub BottoniErrore(ByVal PassaIgnora As Boolean, ByVal PrimaOSecondaMossa As Boolean, ByVal DueMosse As Boolean, ByVal TreMosse As Boolean, ByVal QuattroMosse As Boolean, ByVal PassoMossa As Boolean, ByVal MossaPassoMossa As Boolean, ByVal ScartaRicalibraRianalizza As Boolean)
        ' Each flag shows or hides one group of error buttons, and tabErrori_Resize then lays out
        ' the visible ones.
        cmdPasso.Visible = PassaIgnora : cmdIgnora.Visible = PassaIgnora
        cmdPrimaMossa.Visible = PrimaOSecondaMossa : cmdSecondaMossa.Visible = PrimaOSecondaMossa
        cmdDueMosse.Visible = DueMosse
        cmdPrimaSequenza.Visible = TreMosse : cmdSecondaSequenza.Visible = TreMosse
        cmdPrimaSeq4.Visible = QuattroMosse : cmdSecondaSeq4.Visible = QuattroMosse : cmdTerzaSeq4.Visible = QuattroMosse : cmdQuartaSeq4.Visible = QuattroMosse
        cmdPassoMossa.Visible = PassoMossa
        cmdMossa1PassoMossa2.Visible = MossaPassoMossa : cmdMossa2PassoMossa1.Visible = MossaPassoMossa
        cmdScarta.Visible = ScartaRicalibraRianalizza : cmdRicalibra.Visible = ScartaRicalibraRianalizza : cmdRianalizza.Visible = ScartaRicalibraRianalizza
        tabErrori_Resize(Me, EventArgs.Empty)
    End Sub
    Private Function CalcolaCoordinateTesto(ByVal Gx As Integer, ByVal Gy As Integer, ByVal Ix As Integer, ByVal Iy As Integer, ByVal p As Double, ByRef f As Font, ByVal Testo As String) As Point
        ' Only a unit step along one axis whose neighbour lies on the board is placed. Any other
        ' request returns minus the image size, a point outside the picture.
        If ((Ix = 0 Xor Iy = 0) _
         And Math.Abs(Ix + Iy) = 1 _
         And Gx + Ix >= 0 And Gx + Ix <= NN1 _
         And Gy + Iy >= 0 And Gy + Iy <= NN1) Then
            Dim A As Double, H As Double
            ' In the rectified view (not an SGF) the grid is axis-aligned, so the offset is DP/2
            ' along the step: angle PiQuarti(2) for vertical steps and 0 for horizontal ones.
            If chkRettifica.Checked And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then
                A = IIf(Ix = 0, PiQuarti(2), 0)
                ' Sign(Iy−Ix) is −1 for (1,0) and (0,−1), and +1 for (−1,0) and (0,1). Y is
                ' subtracted because image y grows downward.
                H = Math.Sign(Iy - Ix) * DP / 2
                CalcolaCoordinateTesto.X = CInt(QDaFoto(Goban(Gx, Gy)).X + H * Math.Cos(A) - TextRenderer.MeasureText(Testo, f).Width / 2)
                CalcolaCoordinateTesto.Y = CInt(QDaFoto(Goban(Gx, Gy)).Y - H * Math.Sin(A) - TextRenderer.MeasureText(Testo, f).Height / 2)
            Else
                ' In the photo view the angle comes from DimensionePietra field 7 for vertical
                ' steps and field 6 for horizontal ones. The distance is the fraction p of the gap
                ' to the neighbour, and half the text size is removed to centre the label.
                A = IIf(Ix = 0, DimensionePietra(Gx, Gy, 7), DimensionePietra(Gx, Gy, 6))
                H = p * (Iy - Ix) * Modulo(Goban(Gx, Gy), Goban(Gx + Ix, Gy + Iy))
                CalcolaCoordinateTesto.X = CInt(Goban(Gx, Gy).X + H * Math.Cos(A) - TextRenderer.MeasureText(Testo, f).Width / 2)
                CalcolaCoordinateTesto.Y = CInt(Goban(Gx, Gy).Y - H * Math.Sin(A) - TextRenderer.MeasureText(Testo, f).Height / 2)
            End If
        Else
            CalcolaCoordinateTesto.X = -picFoto.Image.Width : CalcolaCoordinateTesto.Y = -picFoto.Image.Height
        End If
    End Function
    Private Function CalcolaEsito() As String
        Dim Score As Double, X As Integer, Y As Integer, I As Integer, V As Double, NpB As Integer
        Dim NpW As Integer, R As String

        NpW = 0 : NpB = 0
        For Y = 0 To NN1
            For X = 0 To NN1
                ' Copies the stones of photo Numero2 into modScore.finale for CalcolaScore.
                modScore.finale(X, Y) = Partita.Stones(X, Y, Numero2)
            Next X
        Next Y
        If cboKomi.Text <> "" Then
            V = Val(cboKomi.Text)
        Else
            ' Default komi is 0.5 with handicap, otherwise 6.5 under Japanese rules or 7.5. NZ
            ' truncates the value to 7.
            V = IIf(Val(cboHandicap.Text) > 0, 0.5, _
                IIf(cboRegole.Text = D("Japanese", -1), 6.5, 7.5))
            If cboRegole.Text = D("NZ", -1) Then V = Int(V)
        End If
        ' Counts black and white moves by their ";B[" and ";W[" markers; the last five characters
        ' are not scanned.
        For I = 1 To Len(MosseSGF) - 5
            If Mid(MosseSGF, I, 3) = ";B[" Then NpB = NpB + 1
            If Mid(MosseSGF, I, 3) = ";W[" Then NpW = NpW + 1
        Next I
        Try
            Score = CalcolaScore(NN1, cboRegole.Text, V, Val(cboHandicap.Text), NpW, NpB)
            ' 0 means a draw, 1000 means no estimate is possible, and otherwise the sign picks the
            ' winner.
            Select Case Score
                Case 0 : R = D("Draw", -1).ToLower
                Case 1000 : Return D("The result of the game can not be estimated!", -1) & vbCrLf & D("The game was possibly resigned or suspended.", -1)
                Case Else
                    If Score > 0 Then R = D("Black wins by ", -1) Else R = D("White wins by ", -1)
                    R &= FormattaPunti(Math.Abs(Score))
                    If Math.Abs(Score) <> 1 Then R &= D(" points", -1) Else R &= D(" point", -1)
            End Select
            CalcolaEsito = D("The estimated result of the game is: ", -1) & R & vbCrLf
            CalcolaEsito &= IIf(cboRegole.Text <> D("Japanese", -1), D("(area scoring", -1), D("(territory scoring", -1))
            If cboKomi.Text <> "" _
                Then CalcolaEsito &= D("; komi: ", -1) & FormattaPunti(Val(cboKomi.Text)) & ")" _
                Else CalcolaEsito &= D("; default komi: ", -1) & FormattaPunti(V) & ")"
        Catch ex As Exception
            'Gestione errori
            CalcolaEsito = D("The result of the game can not be estimated!", -1)
        End Try
    End Function
    'Calcola la griglia del Goban
    Private Sub CalcolaGriglia(ByVal CalcolareInterno As Boolean)
        ' The four corners are never changed here; edge points are always recomputed, and interior
        ' points only when CalcolareInterno is set.
        Dim I As Integer, J As Integer, P As Integer
        Dim Nxx As New PointF, Nxy As New PointF, Nyx As New PointF, Nyy As New PointF
        ' Nxx is where the top and bottom edges meet, and Nyy is where the left and right edges
        ' meet.
        Nxx = DuRette(Goban(NN1, NN1), Goban(0, NN1), Goban(NN1, 0), Goban(0, 0))
        Nyy = DuRette(Goban(NN1, NN1), Goban(NN1, 0), Goban(0, NN1), Goban(0, 0))
        Dim Ex(18) As PointF, Ey(18) As PointF
        ' Point 0 is the crossing of the diagonals. Points 1–4 are where lines from it toward Nyy
        ' or Nxx meet the top, right, bottom and left edges.
        NodoGeometrico(0) = DuRette(Goban(NN1, NN1), Goban(0, 0), Goban(0, NN1), Goban(NN1, 0))
        NodoGeometrico(1) = DuRette(NodoGeometrico(0), Nyy, Goban(0, 0), Goban(NN1, 0))
        NodoGeometrico(2) = DuRette(NodoGeometrico(0), Nxx, Goban(NN1, 0), Goban(NN1, NN1))
        NodoGeometrico(3) = DuRette(NodoGeometrico(0), Nyy, Goban(0, NN1), Goban(NN1, NN1))
        NodoGeometrico(4) = DuRette(NodoGeometrico(0), Nxx, Goban(0, 0), Goban(0, NN1))
        ' SpaziHT is used only when the flag is set, entry (19,0) equals NxN, and all four sides
        ' have a positive total spacing.
        If SpaziaturaHT And SpaziHT(19, 0) = NxN And SpaziHT(NN1, 0) > 0 And _
            SpaziHT(NN1, 1) > 0 And SpaziHT(NN1, 2) > 0 And SpaziHT(NN1, 3) > 0 Then
            'Spazio linearmente gli assi sfruttando SpaziHT
            For P = 0 To 3
                For I = 1 To NN1 - 1
                    Goban(AMRp(I, P).X, AMRp(I, P).Y).X = CInt(((SpaziHT(NN1, P) - SpaziHT(I, P)) * Goban(AMRp(0, P).X, AMRp(0, P).Y).X + _
                    SpaziHT(I, P) * Goban(AMRp(NN1, P).X, AMRp(NN1, P).Y).X) / SpaziHT(NN1, P))
                    Goban(AMRp(I, P).X, AMRp(I, P).Y).Y = CInt(((SpaziHT(NN1, P) - SpaziHT(I, P)) * Goban(AMRp(0, P).X, AMRp(0, P).Y).Y + _
                    SpaziHT(I, P) * Goban(AMRp(NN1, P).X, AMRp(NN1, P).Y).Y) / SpaziHT(NN1, P))
                Next I
            Next P
            If CalcolareInterno Then
                For I = 1 To NN1 - 1
                    For J = 1 To NN1 - 1
                        ' Each interior point is the crossing of column I's edge-to-edge line and
                        ' row J's edge-to-edge line.
                        Goban(I, J) = Point.Round(DuRette(Goban(I, 0), Goban(I, NN1), Goban(0, J), Goban(NN1, J)))
                    Next J
                Next I
            End If
        Else
            'Applico la prospettiva al reticolo goban

            Nxy.X = NodoGeometrico(0).X : Nxy.Y = -1
            ' Nxy and Nyx are second points that give vertical and horizontal image lines through
            ' NodoGeometrico(0).
            Nyx.X = -1 : Nyx.Y = NodoGeometrico(0).Y
            ' The left and right edges, as lines through Nyy, cross the horizontal line through
            ' the centre at Ex(0) and Ex(NN1). Ex is spaced evenly between them.
            Ex(0) = DuRette(Nyy, Goban(0, NN1), Nyx, NodoGeometrico(0))
            Ex(NN1) = DuRette(Nyy, Goban(NN1, NN1), Nyx, NodoGeometrico(0))
            For I = 1 To NN1 - 1
                Ex(I).X = Ex(0).X + I * (Ex(NN1).X - Ex(0).X) / NN1 : Ex(I).Y = NodoGeometrico(0).Y
            Next I
            For J = 0 To NN1
                ' The line Nyy–Ex(J) meets the diagonal, and that point is projected from Nxx onto
                ' the vertical centre line. Rows therefore take their spacing from the columns
                ' through the diagonal.
                Ey(J) = DuRette(Nxx, DuRette(Nyy, Ex(J), Goban(0, 0), Goban(NN1, NN1)), Nxy, NodoGeometrico(0))
            Next J
            For I = 0 To NN1
                For J = 0 To NN1
                    ' Se il punto N non è un vertice, ma è interno (CalcolareInterno=True)
                    ' , sulla retta o sull'angolo della griglia, lo ricalcolo, altrimenti la
                    ' Nuova griglia modifica di poco la griglia originale, causando errore!
                    If Not ((I = 0 Or I = NN1) And (J = 0 Or J = NN1)) AndAlso (CalcolareInterno Or _
                        (I * J = 0 Or I = NN1 Or J = NN1)) Then
                        ' The point is the crossing of column line Nyy–Ex(I) and row line
                        ' Nxx–Ey(J).
                        Goban(I, J) = Point.Round(DuRette(Nyy, Ex(I), Nxx, Ey(J)))
                    End If
                Next J
            Next I
            ' Clearing the flag makes the next call take this branch unless the flag is set again.
            SpaziaturaHT = False
        End If
    End Sub
    Private Sub CalcolaRettificazione(ByVal CalcolaCannyQ As Boolean)
        Dim C(3) As PointF, Q(3) As PointF
        ' The source corners are the grid corners shifted by SG.
        C(0) = Goban(0, 0) + SG(0, 0) : C(1) = Goban(NN1, 0) + SG(NN1, 0)
        C(2) = Goban(NN1, NN1) + SG(NN1, NN1) : C(3) = Goban(0, NN1) + SG(0, NN1)
        ' The target is a square with 48-pixel cells. For NxN = 19 the corners sit at 48 and 912
        ' in a 960-pixel image, leaving a 48-pixel margin.
        Q(0) = New PointF(48, 48) : Q(1) = New PointF(NxN * 48, 48)
        Q(2) = New PointF(NxN * 48, NxN * 48) : Q(3) = New PointF(48, NxN * 48)
        Matrice = CvInvoke.GetPerspectiveTransform(C, Q)
        ' MatriceInversa maps points of the rectified image back to the photo.
        MatriceInversa = CvInvoke.GetPerspectiveTransform(Q, C)
        ' Areas outside the photo are filled with the zero scalar.
        CvInvoke.WarpPerspective(FileAttuale, FileAttualeQ, Matrice, New Size(48 * (NxN + 1), 48 * (NxN + 1)), Inter.Area, Warp.Default, BorderType.Constant, New MCvScalar)
        If CalcolaCannyQ Then
            ' The Otsu threshold serves as the Canny high threshold, and half of it as the low
            ' threshold.
            Dim OT As Integer = SogliaOtsu(FileAttualeQ)
            CannyQ = FileAttualeQ.Canny(OT, OT \ 2)
        End If
    End Sub
End Class
