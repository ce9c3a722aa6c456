' Draws overlays for a Go board photo, along with the image and geometry helpers those drawings
' rely on. The shared grid Goban(column, row) holds the photo point of each intersection and
' underlies all of it. DimensionePietra turns neighbouring grid points into stone sizes and line
' angles, and DisegnaDecorazioniGoban uses those values to draw crosses, ellipses and coordinates
' (through DisegnaCoordinate) on a bitmap. That bitmap comes from FileAttuale, or from
' FileAttualeQ when the photo is rectified. Partita.Stones(column, row, move) is the board state
' read by the main overlay and by the mini board, where -1 is white, 1 is black and 0 is empty.
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a binary mask in which a pixel is white when its sigma 1 blur is darker than its
    ''' sigma 3 blur by enough. This picks out thin dark detail against its wider surroundings.
    ''' </summary>
    Private Function CV_DifferenceOfGaussians(ByRef img As Image(Of Bgr, Byte)) As Image(Of Gray, Byte)
        Dim gaussian3 As New Image(Of Bgr, Byte)(img.Width, img.Height)
        Dim gaussian5 As New Image(Of Bgr, Byte)(img.Width, img.Height)
        ' Mid grey offset, so that negative blur differences survive in unsigned bytes.
        Dim grigio As New Image(Of Bgr, Byte)(img.Width, img.Height, New Bgr(128, 128, 128))
        Dim difference As Image(Of Bgr, Byte)

        CvInvoke.GaussianBlur(img, gaussian3, New Size(0, 0), 1)
        ' The window reads cmdArresta and ticks its countdown while a photo is worked on.
        Application.DoEvents()
        CvInvoke.GaussianBlur(img, gaussian5, New Size(0, 0), 3)
        Application.DoEvents()

        ' Halving both blurs keeps the result inside 1..255, from 128 + 0 - 127 up to 128 + 127 -
        ' 0, so no byte saturation occurs. For example, g3 = 100 and g5 = 120 give 128 + 50 - 60 =
        ' 118.
        difference = grigio + gaussian3 / 2 - gaussian5 / 2
        gaussian3.Dispose() : gaussian5.Dispose() : grigio.Dispose()
        Application.DoEvents()
        CvInvoke.GaussianBlur(difference, difference, New Size(3, 3), 0)
        ' The scale is the smaller of the two ratios, so both sides fit and the aspect ratio is
        ' kept. For example, a 4000x3000 image with a LatoMax of 1000 gives a scale of 0.25, which
        ' is 1000x750.
        If (difference.Width > LatoMax) Or (difference.Height > LatoMax) Then difference = difference.Resize((Math.Min(LatoMax / difference.Width, LatoMax / difference.Height)), Inter.Area)
        ' Thresholding at 125 and then inverting turns values of 125 or less into 255. The pixel
        ' of 118 above becomes white, while a flat area at 128 becomes black.
        CV_DifferenceOfGaussians = difference.Convert(Of Gray, Byte)().ThresholdBinary(New Gray(125), New Gray(255)).Not()
        difference.Dispose()
    End Function

    ''' <summary>
    ''' Formats a colour channel as two hex digits. The value is rounded by CInt and clamped to
    ''' 0..255, so 10.6 gives "0B", 300 gives "FF" and -5 gives "00".
    ''' </summary>
    Private Function Dec2Hex(ByVal r As Double) As String
        Dim R1 As Integer = CInt(r)
        If R1 < 0 Then R1 = 0
        If R1 > 255 Then R1 = 255
        Dec2Hex = Strings.Right("00" & Hex(R1), 2)
    End Function

    ''' <summary>
    ''' Puts back the window state, position and size saved in FormStatus(0..4), but only while
    ''' chkMassimizza is checked. DoEvents lets the resize finish before the caller goes on.
    ''' </summary>
    Private Sub DeMassimizzaForm()
        If chkMassimizza.Checked Then
            Me.WindowState = FormStatus(0)
            Me.Left = FormStatus(1)
            Me.Top = FormStatus(2)
            Me.Width = FormStatus(3)
            Me.Height = FormStatus(4)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when no board size is set, when X or Y is outside 0..NN1, or when Tipo is not
    ''' 0..7.
    ''' </summary>
    Private Function DimensionePietra(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Tipo As Integer = 4) As Double
        '0 Max(V,O), 1 Min(V,O), 2 Orizzontale, 3 Verticale, 4 RX Ellisse, 5 RY Ellisse
        Dim DX1, DY1, DX2, DY2, D1, D2 As Double
        Dim SegnoX, SegnoY As Integer
        If (NxN <= 0) Or (X < 0) Or (Y < 0) Or (X > NN1) Or (Y > NN1) Then Return -1
        ' The neighbour is always taken toward the centre, so X + SegnoX stays in range. With NN1
        ' = 18, X = 3 uses column 4, and X = 9 uses column 8.
        If X < NN1 \ 2 Then SegnoX = 1 Else SegnoX = -1
        If Y < NN1 \ 2 Then SegnoY = 1 Else SegnoY = -1
        Select Case Tipo
            Case 0 'Massima Distanza Pietra Verticale/Orizzontale
                D1 = Modulo(Goban(X, Y), Goban(X + SegnoX, Y))
                D2 = Modulo(Goban(X, Y), Goban(X, Y + SegnoY))
                If D1 > D2 Then
                    Return (D1)
                Else
                    Return (D2)
                End If
            Case 1 'Minima Distanza Pietra Verticale/Orizzontale
                D1 = Modulo(Goban(X, Y), Goban(X + SegnoX, Y))
                D2 = Modulo(Goban(X, Y), Goban(X, Y + SegnoY))
                If D1 < D2 Then
                    Return (D1)
                Else
                    Return (D2)
                End If
            Case 2 'Orizzontale
                Return (Modulo(Goban(X, Y), Goban(X + SegnoX, Y)))
            Case 3 'Verticale
                Return (Modulo(Goban(X, Y), Goban(X, Y + SegnoY)))
            Case 4 'Asse Maggiore (Verticale/Orizzontale) della Punti Ellisse Perpendicolare alla linea con tangente -45 gradi 
                DX1 = Math.Abs(Goban(X, Y + SegnoY).X - Goban(X, Y).X) 'Verticale
                DY1 = Math.Abs(Goban(X, Y + SegnoY).Y - Goban(X, Y).Y)
                DX2 = Math.Abs(Goban(X + SegnoX, Y).X - Goban(X, Y).X) 'Orizzontale
                DY2 = Math.Abs(Goban(X + SegnoX, Y).Y - Goban(X, Y).Y)
                ' (DX1, DY1) and (DX2, DY2) are the offsets to the vertical and horizontal
                ' neighbours. The formula gives the X semi-axis of an axis-aligned ellipse through
                ' both offsets. It falls back to (DX2 + DX1) / sqrt 2 when the DY values are too
                ' close, because the denominator would then be near zero. For example, (2, 20) and
                ' (20, 2) give sqrt(159984 / 396), which is about 20.1.
                If 4 * Math.Abs(DY2 - DY1) > (DY2 + DY1) Then
                    Return (Math.Sqrt(Math.Abs((DY2 * DY2 * DX1 * DX1 - DX2 * DX2 * DY1 * DY1) / (DY2 * DY2 - DY1 * DY1))))
                Else
                    Return ((DX2 + DX1) / (Math.Sqrt(2)))
                End If
            Case 5 'Asse Minore (Verticale/Orizzontale) della Punti Ellisse Perpendicolare alla linea con tangente -45 gradi 
                DX1 = Math.Abs(Goban(X, Y + SegnoY).X - Goban(X, Y).X) 'Verticale
                DY1 = Math.Abs(Goban(X, Y + SegnoY).Y - Goban(X, Y).Y)
                DX2 = Math.Abs(Goban(X + SegnoX, Y).X - Goban(X, Y).X) 'Orizzontale
                DY2 = Math.Abs(Goban(X + SegnoX, Y).Y - Goban(X, Y).Y)
                ' This mirrors case 4 for the Y semi-axis, with X and Y swapped in the formula and
                ' in the closeness test. The same offsets give sqrt(159984 / 396), about 20.1.
                If 4 * Math.Abs(DX2 - DX1) > (DX2 + DX1) Then
                    Return (Math.Sqrt(Math.Abs((DX2 * DX2 * DY1 * DY1 - DY2 * DY2 * DX1 * DX1) / (DX2 * DX2 - DX1 * DX1))))
                Else
                    Return ((DY2 + DY1) / Math.Sqrt(2))
                End If
            Case 6 'Angolo orizzontale
                ' The slope runs across the whole row Y, from column 0 to column NN1. DY is
                ' negated because image Y grows downward.
                DX2 = Goban(NN1, Y).X - Goban(0, Y).X
                DY2 = Goban(NN1, Y).Y - Goban(0, Y).Y
                If DX2 <> 0 Then
                    Return (Math.Atan(-DY2 / DX2))
                Else
                    Return (PiQuarti(2))
                End If
            Case 7 'Angolo verticale
                ' The angle is taken along column X from row NN1 to row 0. Adding pi keeps the
                ' result in [0, pi): a DX1 of -5 with a DY1 of -500 gives atan(-100), about -1.56,
                ' and that becomes about 1.58.
                DX1 = Goban(X, 0).X - Goban(X, NN1).X
                DY1 = Goban(X, 0).Y - Goban(X, NN1).Y
                If DX1 <> 0 Then
                    DimensionePietra = Math.Atan(-DY1 / DX1)
                Else
                    DimensionePietra = PiQuarti(2)
                End If
                If DimensionePietra < 0 Then DimensionePietra += Math.PI
                Return DimensionePietra
        End Select
        Return (-1)
    End Function

    ''' <summary>
    ''' Enables the DPI field only when kifu output is on and the unit is not index 2. It then fills
    ''' txtLarghezza from the pixel count in cboLarghezza.Tag.
    ''' </summary>
    Private Sub DimensioniKifu()
        Dim appo As String

        If (chkKifu.Checked And (cboLarghezza.SelectedIndex <> 2)) Then
            lblDPI.Enabled = True
            txtDPI.Enabled = True
        Else
            lblDPI.Enabled = False
            txtDPI.Enabled = False
        End If

        Select Case cboLarghezza.SelectedIndex
            Case 0
                ' A DPI of zero or one that cannot be read is replaced by 300, so the division
                ' below never divides by zero.
                If Val(txtDPI.Text) = 0 Then txtDPI.Text = "300"
                ' Index 0 converts to centimetres: a Tag of 1200 at 300 DPI gives 1200 * 2.54 /
                ' 300 = 10.16.
                appo = Format(Val(cboLarghezza.Tag) * 2.54 / Val(txtDPI.Text), "0.###")
                ' A locale comma separator is changed to a dot, so that Val can read the width
                ' back.
                If InStr(appo, ",") > 0 Then Mid(appo, InStr(appo, ","), 1) = "."
                txtLarghezza.Text = appo
            Case 1
                If Val(txtDPI.Text) = 0 Then txtDPI.Text = "300"
                ' Index 1 converts to inches: a Tag of 1200 at 300 DPI gives 4.
                appo = Format(Val(cboLarghezza.Tag) / Val(txtDPI.Text), "0.###")
                If InStr(appo, ",") > 0 Then Mid(appo, InStr(appo, ","), 1) = "."
                txtLarghezza.Text = appo
            Case 2
                txtLarghezza.Text = cboLarghezza.Tag
        End Select
    End Sub

    ''' <summary>
    ''' For each index i, writes one label pair on the two side edges of row i and one label pair on
    ''' the two end edges of column i. PN chooses whether numbers or letters from Coord go on which
    ''' edges, and in what order.
    ''' </summary>
    Private Sub DisegnaCoordinate(ByVal PN As String, ByVal FStyle As FontStyle, ByRef gr As Drawing.Graphics)
        Dim i As Integer
        Dim XT As Double
        Dim Font1 As Drawing.Font
        Dim Testo As String = " "

        ' With a 19x19 board (NN1 = 18), XT is 1.25.
        XT = (89 + 2 * NN1) / 100
        ' Scales fonts from screen pixels to bitmap pixels. The screen factor is clamped to 0.6..1
        ' based on the box height: a box height of 500 gives 1.6 * 0.789 * image height / 500.
        ' While the window is minimized, the last ratio is kept.
        If Me.WindowState <> FormWindowState.Minimized Then FontRatio = 1.6 * Math.Min(Math.Max(((2 * picFoto.Height + 393) / 1765), 0.6), 1) * picFoto.Image.Height / picFoto.Height

        For i = 0 To NN1
            Select Case PN
                Case "N"
                    Testo = Format(i + 1, "")
                Case "S"
                    Testo = Format(NxN - i, "")
                Case "E"
                    Testo = Mid(Coord, NxN - i, 1)
                Case "W"
                    Testo = Mid(Coord, i + 1, 1)
            End Select
            If (chkRettifica.Checked = True And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))) Then
                Font1 = New Drawing.Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                ' On an unrectified photo, the side labels grow from 8.5 to 11.5 as i goes from 0
                ' to NN1.
                Font1 = New Drawing.Font("Arial", (((3 * i / NN1) + 8.5) * FontRatio), FStyle, GraphicsUnit.Pixel)
            End If
            OutlinedPrint(gr, Font1, Testo, CalcolaCoordinateTesto(0, i, 1, 0, XT, Font1, Testo), True)
            OutlinedPrint(gr, Font1, Testo, CalcolaCoordinateTesto(NN1, i, -1, 0, XT, Font1, Testo), True)
            Font1.Dispose()
            Select Case PN
                Case "N"
                    Testo = Mid(Coord, NxN - i, 1)
                Case "S"
                    Testo = Mid(Coord, i + 1, 1)
                Case "E"
                    Testo = Format(NxN - i, "")
                Case "W"
                    Testo = Format(i + 1, "")
            End Select
            ' The end labels use 12 at the NN1 edge and 8 at the 0 edge, unless the photo is
            ' rectified, when all labels are 10.
            If (chkRettifica.Checked = True And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))) Then
                Font1 = New Drawing.Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                Font1 = New Drawing.Font("Arial", 12 * FontRatio, FStyle, GraphicsUnit.Pixel)
            End If
            OutlinedPrint(gr, Font1, Testo, CalcolaCoordinateTesto(i, NN1, 0, -1, XT, Font1, Testo), True)
            Font1.Dispose()
            If (chkRettifica.Checked = True And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))) Then
                Font1 = New Drawing.Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                Font1 = New Drawing.Font("Arial", 8 * FontRatio, FStyle, GraphicsUnit.Pixel)
            End If
            OutlinedPrint(gr, Font1, Testo, CalcolaCoordinateTesto(i, 0, 0, 1, XT, Font1, Testo), True)
            Font1.Dispose()
        Next i
    End Sub

    ''' <summary>
    ''' Redraws the overlay onto a fresh bitmap taken from the current image, so earlier marks do
    ''' not build up. It then shows that bitmap in picFoto.
    ''' </summary>
    Private Sub DisegnaDecorazioniGoban(ByVal Coordinate As Boolean, ByVal Interno As Boolean, Optional ByVal FStyle As FontStyle = FontStyle.Bold, Optional ByVal PietraEvidenziata As Integer = -1)
        'Coordinate = Esterno al Goban
        Dim DimLinea, N1 As Integer
        Dim i, j As Integer
        Dim Spessore As Single
        Dim Penna As Pen
        Dim Quadrato As Point

        Dim Fattore As Single = 0.92 '17.5 / 19

        If (chkRettifica.Checked = True And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))) Then
            bmpFoto = FileAttualeQ.ToBitmap
        Else
            bmpFoto = FileAttuale.ToBitmap
        End If

        Dim Decorazioni As Graphics = Graphics.FromImage(bmpFoto)

        If chkDecorazioni.Checked Or Coordinate Then
            DisegnaCoordinate("S", FStyle, Decorazioni)
        End If

        If (chkDecorazioni.Checked Or Interno) Then
            ' The move shown is Numero when Status is "Error", and otherwise Numero - 1, never
            ' below 0.
            If Status = "Error" Then N1 = Numero Else N1 = Math.Max(Numero - 1, 0)
            If (chkRettifica.Checked = True And (Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))) Then
                ' In a rectified image the cross arm is always CInt(6.4) = 6 and the pen width is
                ' 2.4.
                DimLinea = CInt(Math.Max(32 / 5, 5))
                Spessore = Math.Max(2 * DimLinea / 5, 2)
                For i = 0 To NN1
                    For j = 0 To NN1
                        Select Case Partita.Stones(i, j, N1)
                            Case -1 'Bianco
                                Penna = New Pen(Color.White, Spessore)
                            Case 1 'Nero
                                Penna = New Pen(Color.Black, Spessore)
                            Case Else
                                Penna = New Pen(Color.Red, Spessore)
                        End Select
                        ' The highlighted point is encoded as column + row * NxN and is drawn with
                        ' a pen of twice the width.
                        If PietraEvidenziata = i + j * NxN Then
                            Penna = New Pen(SystemColors.Highlight, 2 * Spessore)
                        End If
                        Penna.Alignment = Drawing2D.PenAlignment.Center
                        If Partita.Stones(i, j, N1) = 0 Then   'Vuoto
                            Quadrato = QDaFoto(Goban(i, j))
                            Decorazioni.DrawLine(Penna, Quadrato.X - DimLinea, Quadrato.Y, Quadrato.X + DimLinea + 1, Quadrato.Y)
                            Decorazioni.DrawLine(Penna, Quadrato.X, Quadrato.Y - DimLinea, Quadrato.X, Quadrato.Y + DimLinea + 1)
                        Else
                            ' Rectified intersections are evenly spaced by DP, so a stone centre
                            ' is ((i + 1) * DP, (j + 1) * DP). Its circle covers 0.92 of that
                            ' spacing.
                            Quadrato = New Point((i + 1) * DP, (j + 1) * DP)
                            Decorazioni.DrawEllipse(Penna, Quadrato.X - Fattore * DP / 2, Quadrato.Y - Fattore * DP / 2, Fattore * DP, Fattore * DP)
                        End If
                        Penna.Dispose()
                    Next j
                Next i
            Else
                ' Arm length is the sum of the centre ellipse axes divided by 15, with a floor of
                ' 5. Axes of 40 and 35 give 5, and the pen width then becomes 2.
                DimLinea = CInt(Math.Max((DimensionePietra(NN1 \ 2, NN1 \ 2, 4) + DimensionePietra(NN1 \ 2, NN1 \ 2, 5)) / 15, 5))
                Spessore = Math.Max(2 * DimLinea / 5, 2)
                For i = 0 To NN1
                    For j = 0 To NN1
                        Select Case Partita.Stones(i, j, N1)
                            Case -1 'Bianco
                                Penna = New Pen(Color.White, Spessore)
                            Case 1 'Nero
                                Penna = New Pen(Color.Black, Spessore)
                            Case Else
                                Penna = New Pen(Color.Red, Spessore)
                        End Select
                        If PietraEvidenziata = i + j * NxN Then
                            Penna = New Pen(SystemColors.Highlight, 2 * Spessore)
                        End If
                        Penna.Alignment = Drawing2D.PenAlignment.Center
                        If Partita.Stones(i, j, N1) = 0 Then   'Vuoto
                            ' The cross arms follow the local row angle (case 6) and column angle
                            ' (case 7). Sin is subtracted for the far end because image Y points
                            ' downward.
                            Decorazioni.DrawLine(Penna, CInt(Goban(i, j).X - DimLinea * Math.Cos(DimensionePietra(i, j, 6))), CInt(Goban(i, j).Y + DimLinea * Math.Sin(DimensionePietra(i, j, 6))), CInt(Goban(i, j).X + DimLinea * Math.Cos(DimensionePietra(i, j, 6))), CInt(Goban(i, j).Y - DimLinea * Math.Sin(DimensionePietra(i, j, 6))))
                            Decorazioni.DrawLine(Penna, CInt(Goban(i, j).X - DimLinea * Math.Cos(DimensionePietra(i, j, 7))), CInt(Goban(i, j).Y + DimLinea * Math.Sin(DimensionePietra(i, j, 7))), CInt(Goban(i, j).X + DimLinea * Math.Cos(DimensionePietra(i, j, 7))), CInt(Goban(i, j).Y - DimLinea * Math.Sin(DimensionePietra(i, j, 7))))
                        Else
                            Decorazioni.DrawEllipse(Penna, (Goban(i, j).X + SG(i, j).Width - CInt(Fattore * DimensionePietra(i, j, 4) / 2)), CInt(Goban(i, j).Y + SG(i, j).Height - Fattore * DimensionePietra(i, j, 5) / 2), CInt(Fattore * DimensionePietra(i, j, 4)), CInt((Fattore * DimensionePietra(i, j, 5))))
                        End If
                        Penna.Dispose()
                    Next j
                Next i
            End If
        End If

        picFoto.Image = bmpFoto
        ' FotoRettRosso.Bitmap is updated only for photo inputs, not for SGF files.
        If Not txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then FotoRettRosso.Bitmap = bmpFoto
        Decorazioni.Dispose()
    End Sub

    ''' <summary>
    ''' Thickens an arrow glyph by drawing it at every integer offset inside a disc of radius
    ''' Spessore / 2. For example, Spessore = 3 gives r = 2 and 9 offsets, the ones with x² + y² ≤
    ''' 2.25.
    ''' </summary>
    Private Sub DisegnaFrecciaKifu(ByRef Kifu As Drawing.Graphics, ByRef f As Drawing.Font, ByVal X As Single, ByVal Y As Single, ByVal Spessore As Single, Optional ByVal Testo As Boolean = False)
        Dim r As Integer
        r = CInt(Spessore / 2)
        If r < 1 Then r = 1
        If Not Testo Then
            ' Without Testo, X and Y are treated as the arrow centre, so they are moved back by
            ' half the measured glyph size.
            X = X - Windows.Forms.TextRenderer.MeasureText("→", f).Width / 2 + (Spessore * 0.65)
            Y = Y - Windows.Forms.TextRenderer.MeasureText("→", f).Height / 2 - (Spessore * 0.7)
        End If
        Dim x1, y1 As Integer
        For x1 = -r To r
            For y1 = -r To r
                If (x1 * x1 + y1 * y1 <= Spessore * Spessore / 4) Then Kifu.DrawString("→", f, Brushes.Black, X + x1, Y + y1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Starts every call from a new clone of FileAttuale, so the previous grid disappears. When
    ''' Mostra is false, the plain photo is shown.
    ''' </summary>
    Private Sub DisegnaGrigliaCalibrazione(ByVal Mostra As Boolean, Optional ByVal Variazione As Boolean = True)
        Dim XP As Integer

        'Calibrazione: Creazione Griglia
        FotoTemporanea = FileAttuale.Clone

        If Mostra Then
            If Variazione Then cmdConferma.BackColor = Color.Yellow
            For n As Integer = 0 To NN1
                If n = 0 Or n = NN1 Then XP = 3 Else XP = 1
                Emgu.CV.CvInvoke.Line(FotoTemporanea, Goban(n, NN1), Goban(n, 0), New Bgr(Drawing.Color.Red).MCvScalar, XP, LineType.EightConnected, 0)
                Emgu.CV.CvInvoke.Line(FotoTemporanea, Goban(0, n), Goban(NN1, n), New Bgr(Drawing.Color.Red).MCvScalar, XP, LineType.EightConnected, 0)
            Next
        End If
        picFoto.Image = FotoTemporanea.ToBitmap
        picFoto.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds the mini board from the clean template MG(1) into MG(2) on every call, then shows it
    ''' in picStones.
    ''' </summary>
    Private Sub DisegnaMiniGoban(ByVal n As Integer, Optional ByVal Px As Integer = -1, Optional ByVal Py As Integer = -1, Optional ByVal EvidenziaLista As Boolean = True)
        Dim i As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Dim1 As Integer

        'Creazione piccolo goban
        Const BordoPiccolo As Integer = 20

        ' The Tag keeps the caller's move number, even though an SGF input resets n to 0 below.
        picStones.Tag = n

        ' Cell size and centring: NxN = 19 gives Dim1 = 13 and X = 20, while NxN = 9 gives Dim1 =
        ' 27 and X = 22.
        Dim1 = 247 \ NxN
        X = BordoPiccolo + (247 - (NxN * Dim1)) \ 2
        Y = BordoPiccolo

        'Finestra del singolo goban
        MG(2) = MG(1).Clone

        'Foto minigoban
        If txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then n = 0
        If n >= 0 Then
            For i = 0 To NN1
                For j As Integer = 0 To NN1
                    If Partita.Stones(i, j, n) <> 0 Then
                        MG(2).ROI = New Rectangle(X + i * Dim1, Y + j * Dim1, Dim1, Dim1)
                        ' (stone + 1) \ 2 maps white (-1) to MGPietre(0) and black (1) to
                        ' MGPietre(1).
                        MGPietre(((Partita.Stones(i, j, n) + 1) \ 2)).CopyTo(MG(2))
                        If (n > 0) AndAlso (Partita.Stones(i, j, n - 1) = 0) Then
                            ' The ROI has to be cleared before the red mark, because the rectangle
                            ' uses whole-image coordinates. The mark is drawn only for stones that
                            ' were empty in the previous move.
                            MG(2).ROI = Nothing
                            CvInvoke.Rectangle(MG(2), New Rectangle(X + (i * Dim1) + (Dim1 \ 4), Y + (j * Dim1) + (Dim1 \ 3), 2 * (Dim1 \ 4), 2 * (Dim1 \ 6)), New Bgr(System.Drawing.Color.Red).MCvScalar, -1, LineType.EightConnected)
                            If chkMostraFoto.Checked = True Then DisegnaRettRosso(i, j)
                        End If
                    End If
                Next
            Next
            MG(2).ROI = Nothing
            If Equals(picFoto.Image, picFoto.InitialImage) Then
                CvInvoke.Rectangle(MG(2), New Rectangle(X + (10 * Dim1) + (Dim1 \ 4), Y + (9 * Dim1) + (Dim1 \ 3), Dim1 \ 2, Dim1 \ 3), New Bgr(Drawing.Color.Red).MCvScalar, -1, LineType.EightConnected)
            End If
            If Partita.Precedenti(n) + Partita.Quante(n) > 0 Then
                For g As Integer = 0 To lstMosse.Rows.Count - 1
                    ' Rows already marked red keep their colour, and every other row gets its
                    ' normal colouring back.
                    If lstMosse(1, g).Style.BackColor <> Color.Red Then
                        lstMosse(1, g).Style.BackColor = ColoreEvidenziazione(g)
                        lstMosse(1, g).Style.ForeColor = SystemColors.ControlText
                    End If
                Next
                If EvidenziaLista Then
                    ' The move range of entry n runs from Precedenti(n) + 1 to Precedenti(n) +
                    ' Quante(n). Both ends are passed to MostraCella.
                    MostraCella(Partita.Precedenti(n) + 1)
                    MostraCella(Partita.Precedenti(n) + Partita.Quante(n))
                End If
            End If
        End If
        ' The circle radius Dim1 \ 2 - 1 keeps the highlight ring inside the cell at (Px, Py).
        If Py >= 0 Then CvInvoke.Circle(MG(2), New Point(X + (Px * Dim1) + (Dim1 \ 2), Y + (Py * Dim1) + (Dim1 \ 2)), Dim1 \ 2 - 1, New Bgr(SystemColors.Highlight).MCvScalar, 2, LineType.EightConnected)

        picStones.Image = MG(2).ToBitmap
        picStones.Refresh()
    End Sub

    ''' <summary>
    ''' col = 0 draws a black stone with white text, and any other value draws a white stone with
    ''' black text. When n is 0, no text is drawn.
    ''' </summary>
    Private Sub DisegnaPietra(ByRef Kifu As Drawing.Graphics, ByRef f As Drawing.Font, ByRef Penna As Drawing.Pen, ByVal X As Single, ByVal Y As Single, ByVal R As Single, ByVal col As Integer, ByVal n As Integer, ByVal Spessore As Single)
        Dim Testo As String
        Dim Penna2 As System.Drawing.Brush
        If col = 0 Then
            Penna2 = Drawing.Brushes.Black
        Else
            Penna2 = Drawing.Brushes.White
        End If

        Kifu.FillEllipse(Penna2, X - R, Y - R, 2 * R, 2 * R)
        Kifu.DrawEllipse(Penna, X - R, Y - R, 2 * R, 2 * R)

        If n <> 0 Then
            If n > 0 Then
                Testo = Format(n, "")
            Else
                ' A negative n encodes a point as -n - 1 = column + row * NxN. With NxN = 19, n = -41
                ' gives column 2 and row 2, printed as "C3".
                Testo = Mid(Coord, CInt(1 + Val((-n - 1) Mod NxN)), 1) & Format(1 + (-n - 1) \ NxN, "")
            End If
            If col = 0 Then
                Penna2 = Brushes.White
            Else
                Penna2 = Brushes.Black
            End If
            ' The text is centred on the stone using its measured size, then shifted right by half
            ' the outline width.
            Kifu.DrawString(Testo, f, Penna2, CSng(X - Windows.Forms.TextRenderer.MeasureText(Testo, f).Width / 2 + Spessore / 2), CSng(Y - Windows.Forms.TextRenderer.MeasureText(Testo, f).Height / 2))

        End If
    End Sub
End Class
