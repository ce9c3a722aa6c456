' Draws overlays on the board image in picFoto and builds the magnified lens shown in picStones.
' When the input is an SGF file, DisegnaSGF paints a perspective board with the current stones. It
' saves that board as temp\PseudoFoto.png and loads it into FileAttuale, so the other routines can
' treat it like a photo. Every routine reads the shared Goban grid of pixel positions, uses NN1 as
' the last grid index and takes sizes or angles from DimensionePietra. Emgu CV images hold pixel
' data while GDI+ draws on bitmaps, and each result is pushed back into a picture box and
' refreshed.
Imports System.Drawing.Drawing2D
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Redraws the base image, then outlines one side of the board (PosN is "N", "S", "E" or "W")
    ''' with a closed curve from just past the edge to the board centre. The six points need NN1 \ 2
    ''' &gt;= 2, because the points reach two columns (or rows) either side of the middle.
    ''' </summary>
    Private Sub DisegnaPosN(ByVal ReloadImage As Boolean)
        Dim Sp As Single
        Dim P As String
        ' For SGF input the base image is the synthetic PNG written by DisegnaSGF; otherwise it is
        ' the photo at the lower of the two current file indices.
        If txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then
            P = HomePath & "temp\PseudoFoto.png"
        Else
            P = Files(Math.Min(Numero, Numero2))
        End If
        ' Without a reload, FileAttuale is assumed to still hold the right image; converting it
        ' back to a bitmap erases any earlier overlay.
        If ReloadImage Then LoadFoto(P, True)
        picFoto.Image = FileAttuale.ToBitmap
        picFoto.Refresh()
        ' G draws straight into the bitmap now shown by picFoto, so the curve lands on the
        ' displayed image.
        Dim G As Graphics = Graphics.FromImage(picFoto.Image)
        Dim A(5) As PointF, B() As PointF
        Dim Penna As Pen
        Select Case PosN
            Case "N"
                Sp = DimensionePietra(NN1 \ 2, 0, 4)
                ' A(0) reflects the first inner point through the edge midpoint, one grid step
                ' outside the board. A(1), A(2), A(4) and A(5) are midpoints between neighbouring
                ' points on the first inner line, and A(3) is the centre. If NN1 is 18: A(0) =
                ' 2*Goban(9,0) - Goban(9,1), A(1) lies between columns 10 and 11 and A(5) between
                ' 7 and 8, all on row 1.
                A(0) = New PointF(2 * Goban(NN1 \ 2, 0).X - Goban(NN1 \ 2, 1).X, 2 * Goban(NN1 \ 2, 0).Y - Goban(NN1 \ 2, 1).Y)
                A(1) = New PointF((Goban(NN1 \ 2 + 2, 1).X + Goban(NN1 \ 2 + 1, 1).X) / 2, (Goban(NN1 \ 2 + 2, 1).Y + Goban(NN1 \ 2 + 1, 1).Y) / 2)
                A(2) = New PointF((Goban(NN1 \ 2, 1).X + Goban(NN1 \ 2 + 1, 1).X) / 2, (Goban(NN1 \ 2, 1).Y + Goban(NN1 \ 2 + 1, 1).Y) / 2)
                A(3) = New PointF(Goban(NN1 \ 2, NN1 \ 2).X, Goban(NN1 \ 2, NN1 \ 2).Y)
                A(4) = New PointF((Goban(NN1 \ 2, 1).X + Goban(NN1 \ 2 - 1, 1).X) / 2, (Goban(NN1 \ 2, 1).Y + Goban(NN1 \ 2 - 1, 1).Y) / 2)
                A(5) = New PointF((Goban(NN1 \ 2 - 2, 1).X + Goban(NN1 \ 2 - 1, 1).X) / 2, (Goban(NN1 \ 2 - 2, 1).Y + Goban(NN1 \ 2 - 1, 1).Y) / 2)
            Case "S"
                Sp = DimensionePietra(NN1 \ 2, NN1, 4)
                A(0) = New PointF(2 * Goban(NN1 \ 2, NN1).X - Goban(NN1 \ 2, NN1 - 1).X, 2 * Goban(NN1 \ 2, NN1).Y - Goban(NN1 \ 2, NN1 - 1).Y)
                A(1) = New PointF((Goban(NN1 \ 2 + 2, NN1 - 1).X + Goban(NN1 \ 2 + 1, NN1 - 1).X) / 2, (Goban(NN1 \ 2 + 2, NN1 - 1).Y + Goban(NN1 \ 2 + 1, NN1 - 1).Y) / 2)
                A(2) = New PointF((Goban(NN1 \ 2, NN1 - 1).X + Goban(NN1 \ 2 + 1, NN1 - 1).X) / 2, (Goban(NN1 \ 2, NN1 - 1).Y + Goban(NN1 \ 2 + 1, NN1 - 1).Y) / 2)
                A(3) = New PointF(Goban(NN1 \ 2, NN1 \ 2).X, Goban(NN1 \ 2, NN1 \ 2).Y)
                A(4) = New PointF((Goban(NN1 \ 2, NN1 - 1).X + Goban(NN1 \ 2 - 1, NN1 - 1).X) / 2, (Goban(NN1 \ 2, NN1 - 1).Y + Goban(NN1 \ 2 - 1, NN1 - 1).Y) / 2)
                A(5) = New PointF((Goban(NN1 \ 2 - 2, NN1 - 1).X + Goban(NN1 \ 2 - 1, NN1 - 1).X) / 2, (Goban(NN1 \ 2 - 2, NN1 - 1).Y + Goban(NN1 \ 2 - 1, NN1 - 1).Y) / 2)
            Case "E"
                Sp = DimensionePietra(NN1, NN1 \ 2, 4)
                A(0) = New PointF(2 * Goban(NN1, NN1 \ 2).X - Goban(NN1 - 1, NN1 \ 2).X, 2 * Goban(NN1, NN1 \ 2).Y - Goban(NN1 - 1, NN1 \ 2).Y)
                A(1) = New PointF((Goban(NN1 - 1, NN1 \ 2 + 2).X + Goban(NN1 - 1, NN1 \ 2 + 1).X) / 2, (Goban(NN1 - 1, NN1 \ 2 + 2).Y + Goban(NN1 - 1, NN1 \ 2 + 1).Y) / 2)
                A(2) = New PointF((Goban(NN1 - 1, NN1 \ 2).X + Goban(NN1 - 1, NN1 \ 2 + 1).X) / 2, (Goban(NN1 - 1, NN1 \ 2).Y + Goban(NN1 - 1, NN1 \ 2 + 1).Y) / 2)
                A(3) = New PointF(Goban(NN1 \ 2, NN1 \ 2).X, Goban(NN1 \ 2, NN1 \ 2).Y)
                A(4) = New PointF((Goban(NN1 - 1, NN1 \ 2).X + Goban(NN1 - 1, NN1 \ 2 - 1).X) / 2, (Goban(NN1 - 1, NN1 \ 2).Y + Goban(NN1 - 1, NN1 \ 2 - 1).Y) / 2)
                A(5) = New PointF((Goban(NN1 - 1, NN1 \ 2 - 2).X + Goban(NN1 - 1, NN1 \ 2 - 1).X) / 2, (Goban(NN1 - 1, NN1 \ 2 - 2).Y + Goban(NN1 - 1, NN1 \ 2 - 1).Y) / 2)
            Case "W"
                Sp = DimensionePietra(0, NN1 \ 2, 4)
                A(0) = New PointF(2 * Goban(0, NN1 \ 2).X - Goban(1, NN1 \ 2).X, 2 * Goban(0, NN1 \ 2).Y - Goban(1, NN1 \ 2).Y)
                A(1) = New PointF((Goban(1, NN1 \ 2 + 2).X + Goban(1, NN1 \ 2 + 1).X) / 2, (Goban(1, NN1 \ 2 + 2).Y + Goban(1, NN1 \ 2 + 1).Y) / 2)
                A(2) = New PointF((Goban(1, NN1 \ 2).X + Goban(1, NN1 \ 2 + 1).X) / 2, (Goban(1, NN1 \ 2).Y + Goban(1, NN1 \ 2 + 1).Y) / 2)
                A(3) = New PointF(Goban(NN1 \ 2, NN1 \ 2).X, Goban(NN1 \ 2, NN1 \ 2).Y)
                A(4) = New PointF((Goban(1, NN1 \ 2).X + Goban(1, NN1 \ 2 - 1).X) / 2, (Goban(1, NN1 \ 2).Y + Goban(1, NN1 \ 2 - 1).Y) / 2)
                A(5) = New PointF((Goban(1, NN1 \ 2 - 2).X + Goban(1, NN1 \ 2 - 1).X) / 2, (Goban(1, NN1 \ 2 - 2).Y + Goban(1, NN1 \ 2 - 1).Y) / 2)
        End Select
        B = {A(0), A(1), A(2), A(3), A(4), A(5)}
        ' The coordinate labels for the chosen side are drawn in bold before the outline.
        Call DisegnaCoordinate(PosN, FontStyle.Bold, G)
        ' The pen is a sixth of the edge stone's selector-4 size, but never thinner than 2 pixels:
        ' 30 gives 5, and 9 gives 1.5, which is raised to 2.
        Sp /= 6
        If Sp < 2 Then Sp = 2
        Penna = New Pen(Color.FromArgb(128, 0, 0), Sp)
        Penna.Alignment = PenAlignment.Center
        ' DrawClosedCurve fits a smooth spline through B and joins A(5) back to A(0).
        G.DrawClosedCurve(Penna, B)
        picFoto.Refresh()
        G.Dispose()
        Penna.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Fills a red quadrilateral centred on intersection (x, y) plus its SG offset. The fill goes
    ''' into FotoRettRosso, so rectangles from earlier calls stay on that image; this method never
    ''' clears it.
    ''' </summary>
    Private Sub DisegnaRettRosso(ByVal x As Integer, ByVal y As Integer)
        Dim P As Point
        Dim AA, A, B, C As Double
        Dim Q(3) As Point
        P = Goban(x, y) + SG(x, y)
        ' In rectified photo mode the shape has fixed half-sizes of 12 and 8 pixels and its centre
        ' is mapped through QDaFoto. Otherwise the half-sizes and both axis angles come from
        ' DimensionePietra at that point.
        If chkRettifica.Checked And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf")) Then
            AA = 12
            A = 0
            B = 8
            C = PiQuarti(2)
            P = QDaFoto(P)
        Else
            AA = DimensionePietra(x, y, 4) / 4
            A = DimensionePietra(x, y, 6)
            B = DimensionePietra(x, y, 5) / 6
            C = DimensionePietra(x, y, 7)
        End If
        ' The corners are P ± AA·(cos A, −sin A) ± B·(cos C, −sin C); sine is subtracted because
        ' image Y grows downward. With A = 0 in rectified mode, Q(0) and Q(1) are centred 12
        ' pixels right of P and Q(2) and Q(3) 12 pixels left.
        Q(0) = New Point(P.X + AA * Math.Cos(A) + B * Math.Cos(C), P.Y - AA * Math.Sin(A) - B * Math.Sin(C))
        Q(1) = New Point(P.X + AA * Math.Cos(A) - B * Math.Cos(C), P.Y - AA * Math.Sin(A) + B * Math.Sin(C))
        Q(2) = New Point(P.X - AA * Math.Cos(A) - B * Math.Cos(C), P.Y + AA * Math.Sin(A) + B * Math.Sin(C))
        Q(3) = New Point(P.X - AA * Math.Cos(A) + B * Math.Cos(C), P.Y + AA * Math.Sin(A) - B * Math.Sin(C))
        FotoRettRosso.FillConvexPoly(Q, New Bgr(Color.Red), LineType.EightConnected, 0)
        picFoto.Image = FotoRettRosso.ToBitmap
        picFoto.Refresh()
    End Sub

    ''' <summary>
    ''' Writes one kifu line "n1 → n2" followed by PV, then draws the arrow. Each label is outlined
    ''' text: a halo drawn many times in one colour, then the label once on top in the opposite
    ''' colour. Colour 0 gives a white halo with black text; any other value gives a black halo with
    ''' white text.
    ''' </summary>
    Private Sub DisegnaRipetizioneText(ByRef Kifu As Graphics, ByRef f As Font, ByVal X As Single, ByVal Y As Single, ByVal col1 As Integer, ByVal n1 As Integer, ByVal col2 As Integer, ByVal n2 As Integer, ByVal Spessore As Single, ByVal PV As String)
        Dim I, J, S As Integer
        Dim Num As String
        Dim B As Brush
        ' The halo radius is half of Spessore, rounded by CInt, and at least 1. Spessore 5 gives
        ' CInt(2.5) = 2, so each label is stamped 5 × 5 = 25 times.
        S = CInt(Spessore / 2)
        If S < 1 Then S = 1
        If n1 > 0 Then
            ' A positive value is printed as a move number. Zero or a negative value encodes a
            ' point index: the column letter comes from Coord and the row is index \ NxN + 1. With
            ' NxN 19 and n1 = −40: 40 Mod 19 = 2 selects the third character of Coord, and 40 \ 19
            ' + 1 = 3.
            Num = Format(n1)
        Else
            Num = Mid(Coord, CInt(1 + Val(-n1 Mod NxN)), 1) & Format(1 + -n1 \ NxN)
        End If
        If col1 = 0 Then
            B = Brushes.White
        Else
            B = Brushes.Black
        End If
        For J = -S To S
            For I = -S To S
                ' Subtracting the label's width from the width of "000" right-aligns labels of up
                ' to three digits to a common edge.
                Kifu.DrawString(Num, f, B, X + J + TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(Num, f).Width, Y + I)
            Next
        Next
        If col1 = 0 Then
            B = Brushes.Black
        Else
            B = Brushes.White
        End If
        Kifu.DrawString(Num, f, B, X + TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(Num, f).Width, Y)
        If n2 > 0 Then
            Num = Format(n2)
        Else
            Num = Mid(Coord, CInt(1 + Val(-n2 Mod NxN)), 1) & Format(1 + -n2 \ NxN)
        End If
        If col2 = 0 Then
            B = Brushes.White
        Else
            B = Brushes.Black
        End If
        For J = -S To S
            For I = -S To S
                ' The second label is right-aligned to the end of the measured text "000 → 000".
                Kifu.DrawString(Num, f, B, X + J + TextRenderer.MeasureText("000 → 000", f).Width - TextRenderer.MeasureText(Num, f).Width, Y + I)
            Next
        Next
        If col2 = 0 Then
            B = Brushes.Black
        Else
            B = Brushes.White
        End If
        Kifu.DrawString(Num, f, B, X + TextRenderer.MeasureText("000 → 000", f).Width - TextRenderer.MeasureText(Num, f).Width, Y)
        ' PV starts where the "000 → 000" prefix ends when measured together with PV, plus a gap
        ' of Spessore.
        Kifu.DrawString(PV, f, Brushes.Black, X + TextRenderer.MeasureText("000 → 000" & PV, f).Width - TextRenderer.MeasureText(PV, f).Width + Spessore, Y)
        ' The arrow's X is worked out from text widths so that it falls in the gap left between
        ' the two labels.
        DisegnaFrecciaKifu(Kifu, f, X + (TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(Num, f).Width) / 2 + TextRenderer.MeasureText("000 →", f).Width - TextRenderer.MeasureText("→", f).Width + Spessore / 12, Y, Spessore, True)
    End Sub

    ''' <summary>
    ''' Renders the current SGF position as a perspective board on a white 1600 × 1200 bitmap.
    ''' UltimaPietra is a point index (row × NxN + column), or −1 for none, and is passed on to
    ''' highlight the last stone.
    ''' </summary>
    Private Sub DisegnaSGF(Optional ByVal UltimaPietra As Integer = -1)
        Dim I, J, W As Integer, H As Integer = 600
        Dim X As Integer = 800, Y As Integer = 600
        Dim B As Bitmap
        Dim G As Graphics
        Dim R As SolidBrush
        Dim Stones As Brush
        Dim A(3) As Point
        B = New Bitmap(2 * X, 2 * Y)
        G = Graphics.FromImage(B)
        picFoto.Image = B
        R = New SolidBrush(GobanRGB)
        ' Only the four corner points are set here, making a trapezoid narrower at the top. The
        ' top corners are at x 400 and 1200, y 200 − 60 = 140, and the bottom corners at x 1400
        ' and 200, y 1050 − 60 = 990. The drawing below reads the inner grid points only after
        ' CalcolaGriglia(True) has run.
        Goban(0, 0).X = X \ 2
        Goban(0, 0).Y = H \ 3 - H \ 10
        Goban(NN1, 0).X = 3 * X \ 2
        Goban(NN1, 0).Y = H \ 3 - H \ 10
        Goban(NN1, NN1).X = 7 * X \ 4
        Goban(NN1, NN1).Y = 7 * H \ 4 - H \ 10
        Goban(0, NN1).X = X \ 4
        Goban(0, NN1).Y = 7 * H \ 4 - H \ 10
        Call CalcolaGriglia(True)
        ' The line width is the sum of the centre stone's width and height (selectors 2 and 3)
        ' divided by 45.
        Dim Penna As New Pen(Color.Black, (DimensionePietra(NN1 \ 2, NN1 \ 2, 2) + DimensionePietra(NN1 \ 2, NN1 \ 2, 3)) / 45)
        Numero = 1
        G.Dispose()
        G = Graphics.FromImage(picFoto.Image)
        G.FillRectangle(Brushes.White, 0, 0, 2 * X, 2 * Y)
        ' Each wood corner is pushed outward along the diagonal: 1.625·corner − 0.625·inner =
        ' corner + 0.625·(corner − inner), so the board edge sits 0.625 of a diagonal step beyond
        ' the outer lines.
        A(0) = New Point(CInt(1.625 * Goban(0, 0).X - 0.625 * Goban(1, 1).X), CInt(1.625 * Goban(0, 0).Y - 0.625 * Goban(1, 1).Y))
        A(1) = New Point(CInt(1.625 * Goban(NN1, 0).X - 0.625 * Goban(NN1 - 1, 1).X), CInt(1.625 * Goban(NN1, 0).Y - 0.625 * Goban(NN1 - 1, 1).Y))
        A(2) = New Point(CInt(1.625 * Goban(NN1, NN1).X - 0.625 * Goban(NN1 - 1, NN1 - 1).X), CInt(1.625 * Goban(NN1, NN1).Y - 0.625 * Goban(NN1 - 1, NN1 - 1).Y))
        A(3) = New Point(CInt(1.625 * Goban(0, NN1).X - 0.625 * Goban(1, NN1 - 1).X), CInt(1.625 * Goban(0, NN1).Y - 0.625 * Goban(1, NN1 - 1).Y))
        Dim P() As Point = {A(0), A(1), A(2), A(3)}
        G.FillPolygon(R, P)
        For I = 0 To NN1
            G.DrawLine(Penna, Goban(I, 0), Goban(I, NN1))
            G.DrawLine(Penna, Goban(0, I), Goban(NN1, I))
        Next
        ' W is the step between the nine star points, counted out from the centre. For NxN 19:
        ' (361 − 228 + 107) \ 40 = 6; for 13: 120 \ 40 = 3; for 9: 80 \ 40 = 2. If NN1 is NxN − 1,
        ' that puts the points at 3/9/15, 3/6/9 and 2/4/6.
        W = (NxN * NxN - 12 * NxN + 107) \ 40
        For J = NN1 \ 2 - W To NN1 \ 2 + W Step W
            For I = NN1 \ 2 - W To NN1 \ 2 + W Step W
                ' Each star point is an ellipse with a diameter of 1/5.625 of the local stone
                ' size, centred on the intersection.
                G.FillEllipse(Brushes.Black, CInt(Goban(J, I).X - DimensionePietra(J, I, 2) / 11.25), CInt(Goban(J, I).Y - DimensionePietra(J, I, 3) / 11.25), CInt(DimensionePietra(J, I, 2) / 5.625), CInt(DimensionePietra(J, I, 3) / 5.625))
            Next
        Next
        For J = 0 To NN1
            For I = 0 To NN1
                ' A non-zero value in layer 0 is a stone: 1 is black and any other value white.
                ' Each stone also gets a black outline with the grid pen.
                If Partita.Stones(J, I, 0) Then
                    If Partita.Stones(J, I, 0) = 1 Then
                        Stones = Brushes.Black
                    Else
                        Stones = Brushes.White
                    End If
                    G.FillEllipse(Stones, CInt(Goban(J, I).X - DimensionePietra(J, I, 2) / 2), CInt(Goban(J, I).Y - DimensionePietra(J, I, 3) / 2), CInt(DimensionePietra(J, I, 2)), CInt(DimensionePietra(J, I, 3)))
                    G.DrawEllipse(Penna, CInt(Goban(J, I).X - DimensionePietra(J, I, 2) / 2), CInt(Goban(J, I).Y - DimensionePietra(J, I, 3) / 2), CInt(DimensionePietra(J, I, 2)), CInt(DimensionePietra(J, I, 3)))
                End If
            Next
        Next
        G.Dispose() : R.Dispose() : Penna.Dispose()
        picFoto.Image = B

        ' If saving or reloading the PNG fails, the error is ignored and FileAttuale keeps its
        ' previous image.
        On Error Resume Next
        picFoto.Image.Save((HomePath & "temp\PseudoFoto.png").Replace("\", IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Png)
        FileAttuale = New Emgu.CV.Image(Of Bgr, [Byte])(HomePath & "temp\PseudoFoto.png")
        On Error GoTo 0

        Call Enabler(True, False)
        Call DisegnaDecorazioniGoban(True, False, FontStyle.Regular, UltimaPietra)
        If UltimaPietra >= 0 Then
            ' The point index is split back into column (Mod NxN) and row (\ NxN); 40 with NxN 19
            ' gives (2, 2).
            Call DisegnaMiniGoban(0, UltimaPietra Mod NxN, UltimaPietra \ NxN, True)
        Else
            Call DisegnaMiniGoban(0, -1, -1, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the corner-calibration magnifier. The mouse position is scaled to image pixels, and a
    ''' square around it is cropped and enlarged Zoom times into MG(0). A crosshair, the nearest
    ''' grid corner and a tooltip are added when they apply.
    ''' </summary>
    Private Sub DisegnaZoom(ByVal E As PointF, ByVal ClickSuFoto As Boolean, ByVal MostraToolTipAlternativo As Boolean)
        Dim I, J As Integer
        Dim Colore As MCvScalar
        Dim ModuloMinimoTraVertici, Theta As Double
        Dim DimensioneColoreQuadratino As Integer = 2
        Dim DimensionePuntoRosso As Integer = 16
        Dim K As Point
        ' LatoLente is the lens half-side in source pixels, chosen so that (2·LatoLente + 1)·Zoom
        ' fits in picStones. With width 330 and Zoom 6: (55 − 1) \ 2 = 27, so 55 source pixels
        ' become 330.
        Dim LatoLente As Integer = (picStones.Width \ Zoom - 1) \ 2
        Dim LatoCar As Integer = Math.Min(8, LatoLente \ 2)
        Dim Riquadrino, PuntoNero As Point
        Dim PuntoZero As Point
        Dim T As String

        picFoto.Cursor = Cursors.UpArrow
        ' E is in control coordinates, so it is scaled by the ratio of image size to control size.
        K.X = E.X * picFoto.Image.Width / picFoto.Width
        K.Y = E.Y * picFoto.Image.Height / picFoto.Height
        I = VerticeVicino(K)
        ' Maps the nearest-corner index to grid coordinates clockwise: 0→(0,0), 1→(NN1,0),
        ' 2→(NN1,NN1), 3→(0,NN1).
        Riquadrino = New Point(NN1 * ((I + 1) \ 2 And 1), NN1 * (I \ 2))
        PuntoZero = Goban(Riquadrino.X, Riquadrino.Y)
        ' A click marks the lens area around the corner on the photo: a black frame plus a black
        ' pixel every second row and column. GrigliaNera records this so that the next hover
        ' redraws the calibration grid and removes the marks.
        If ClickSuFoto Then
            GrigliaNera = True
            FotoTemporanea.Bitmap = picFoto.Image
            CvInvoke.Rectangle(FotoTemporanea, New Rectangle(PuntoZero.X - LatoLente - 1, PuntoZero.Y - LatoLente - 1, 2 * LatoLente + 2, 2 * LatoLente + 2), New Bgr(Color.Black).MCvScalar, 1)
            For J = -LatoLente + 1 To LatoLente - 1 Step 2
                For I = -LatoLente + 1 To LatoLente - 1 Step 2
                    FotoTemporanea.Data(PuntoZero.Y + I, PuntoZero.X + J, 0) = 0
                    FotoTemporanea.Data(PuntoZero.Y + I, PuntoZero.X + J, 1) = 0
                    FotoTemporanea.Data(PuntoZero.Y + I, PuntoZero.X + J, 2) = 0
                Next
            Next
            picFoto.Image = FotoTemporanea.ToBitmap
            picFoto.Refresh()
        Else
            If GrigliaNera Then DisegnaGrigliaCalibrazione(True, False)
            GrigliaNera = False
        End If
        ' Hovering on the same pixel as last time changes nothing, so the lens is not rebuilt.
        If K = UltimoZoom And (Not ClickSuFoto) Then Exit Sub
        UltimoZoom = K
        ' The ROI has to be reset after the copy; otherwise later reads of FileAttuale would see
        ' only the cropped square. The previous MG(0) is disposed before being replaced.
        FileAttuale.ROI = New Rectangle(K.X - LatoLente, K.Y - LatoLente, 2 * LatoLente + 1, 2 * LatoLente + 1)
        Dim Lente As Image(Of Bgr, Byte) = FileAttuale.Copy
        If MG(0) IsNot Nothing Then MG(0).Dispose()
        MG(0) = Lente.Resize(Zoom, Inter.Area) : Lente.Dispose()
        FileAttuale.ROI = Nothing
        Call CompletaRitaglio(MG(0), Zoom * (2 * LatoLente + 1), E)

        ' The crosshair is drawn only while hovering inside the image. Its colour is chosen
        ' against the pixel's luminance (0.299 R + 0.587 G + 0.114 B, read from BGR channels 2, 1,
        ' 0): below 128 it is white, otherwise black.
        If (Not ClickSuFoto) And (K.X >= 0) And (K.Y >= 0) And (K.X < FileAttuale.Width) And (K.Y < FileAttuale.Height) Then
            If CInt((FileAttuale.Data(K.Y, K.X, 2) * 0.299) + (FileAttuale.Data(K.Y, K.X, 1) * 0.587) + (FileAttuale.Data(K.Y, K.X, 0) * 0.114)) < 128 Then
                Colore = New Bgr(Color.White).MCvScalar
            Else
                Colore = New Bgr(Color.Black).MCvScalar
            End If
            ' Each arm starts one magnified pixel from the centre and runs to LatoCar magnified
            ' pixels, so the centre pixel stays uncovered.
            CvInvoke.Line(MG(0), New Point(MG(0).Size.Width \ 2, MG(0).Size.Height \ 2 - Zoom), New Point(MG(0).Size.Width \ 2, MG(0).Size.Height \ 2 - Zoom * LatoCar), Colore, 1)
            CvInvoke.Line(MG(0), New Point(MG(0).Size.Width \ 2 + Zoom, MG(0).Size.Height \ 2), New Point(MG(0).Size.Width \ 2 + Zoom * LatoCar, MG(0).Size.Height \ 2), Colore, 1)
            CvInvoke.Line(MG(0), New Point(MG(0).Size.Width \ 2, MG(0).Size.Height \ 2 + Zoom), New Point(MG(0).Size.Width \ 2, MG(0).Size.Height \ 2 + Zoom * LatoCar), Colore, 1)
            CvInvoke.Line(MG(0), New Point(MG(0).Size.Width \ 2 - Zoom, MG(0).Size.Height \ 2), New Point(MG(0).Size.Width \ 2 - Zoom * LatoCar, MG(0).Size.Height \ 2), Colore, 1)
        End If
        ' The corner is marked when it lies within the lens plus a 16-pixel margin. PuntoNero is
        ' its position in magnified coordinates, drawn as a red cross.
        If (Math.Abs(PuntoZero.X - K.X) <= LatoLente + DimensionePuntoRosso) And (Math.Abs(PuntoZero.Y - K.Y) <= LatoLente + DimensionePuntoRosso) Then
            PuntoNero = New Point(MG(0).Size.Width \ 2 + Zoom * (PuntoZero.X - K.X), MG(0).Size.Height \ 2 + Zoom * (PuntoZero.Y - K.Y))
            CvInvoke.Line(MG(0), New Point(PuntoNero.X - DimensioneColoreQuadratino, PuntoNero.Y), New Point(PuntoNero.X + DimensioneColoreQuadratino, PuntoNero.Y), New Bgr(Color.Red).MCvScalar, 3)
            CvInvoke.Line(MG(0), New Point(PuntoNero.X, PuntoNero.Y - DimensioneColoreQuadratino), New Point(PuntoNero.X, PuntoNero.Y + DimensioneColoreQuadratino), New Bgr(Color.Red).MCvScalar, 3)
            Theta = DimensionePietra(Riquadrino.X, Riquadrino.Y, 6)
            ' Two 16-pixel red ticks follow the grid angles from selectors 6 and 7. Their signs
            ' flip with the corner's side (left or right, top or bottom) so that the ticks point
            ' along the board's edges.
            DimensionePuntoRosso *= Math.Sign(NN1 \ 2 - Riquadrino.X)
            CvInvoke.Line(MG(0), PuntoNero, New Point(CInt(PuntoNero.X + DimensionePuntoRosso * Math.Cos(Theta)), CInt(PuntoNero.Y - DimensionePuntoRosso * Math.Sin(Theta))), New Bgr(Color.Red).MCvScalar, 1)
            Theta = DimensionePietra(Riquadrino.X, Riquadrino.Y, 7)
            DimensionePuntoRosso = Math.Abs(DimensionePuntoRosso) * Math.Sign(Riquadrino.Y - NN1 \ 2)
            CvInvoke.Line(MG(0), PuntoNero, New Point(CInt(PuntoNero.X + DimensionePuntoRosso * Math.Cos(Theta)), CInt(PuntoNero.Y - DimensionePuntoRosso * Math.Sin(Theta))), New Bgr(Color.Red).MCvScalar, 1)
            ' The corner is stored in fraPartita.Tag only when it is inside the lens itself, not
            ' just in the margin.
            If (Math.Abs(PuntoZero.X - K.X) <= LatoLente) And (Math.Abs(PuntoZero.Y - K.Y) <= LatoLente) Then
                fraPartita.Tag = Riquadrino
            Else
                fraPartita.Tag = Nothing
            End If
        End If
        If fraPartita.Height <> 341 Then fraPartita.Height = 341
        picStones.Image = MG(0).ToBitmap
        ' This is the shortest of the six distances between the four corners, counting both sides
        ' and diagonals. The tooltip stays only while the cursor is within a third of it from the
        ' nearest corner: if the closest pair is 900 pixels apart, that is 300 pixels.
        ModuloMinimoTraVertici = Modulo(Goban(0, 0), Goban(NN1, 0))
        ModuloMinimoTraVertici = Math.Min(ModuloMinimoTraVertici, Modulo(Goban(0, 0), Goban(NN1, NN1)))
        ModuloMinimoTraVertici = Math.Min(ModuloMinimoTraVertici, Modulo(Goban(0, 0), Goban(0, NN1)))
        ModuloMinimoTraVertici = Math.Min(ModuloMinimoTraVertici, Modulo(Goban(NN1, 0), Goban(NN1, NN1)))
        ModuloMinimoTraVertici = Math.Min(ModuloMinimoTraVertici, Modulo(Goban(NN1, 0), Goban(0, NN1)))
        ModuloMinimoTraVertici = Math.Min(ModuloMinimoTraVertici, Modulo(Goban(NN1, NN1), Goban(0, NN1)))
        If Modulo(K, PuntoZero) > ModuloMinimoTraVertici / 3 Then Call EliminaToolTip() : Exit Sub
        If MostraToolTipAlternativo Then
            T = D("Click or use the arrow keys" & vbCrLf & "for precisely pinpointing the" & vbCrLf & "corner of the grid (the red dot).", -1)
        Else
            T = D("Click to use the magnified area" & vbCrLf & "on the right or use the arrow keys" & vbCrLf & "for precisely pinpointing the" & vbCrLf & "corner of the grid (the red dot).", -1)
        End If
        ' The label text is assigned only when it has changed; the Tag "Show" is set on every pass
        ' that reaches here.
        If lblToolTip.Text <> T Then lblToolTip.Text = T
        lblToolTip.Tag = "Show"
    End Sub

End Class
