' Stand-in for Emgu CV (a .NET wrapper of OpenCV), which no package registry serves here.
' It is a small managed replacement written from PhotoKifu's calls, with only the members that
' PhotoKifu uses, doing the real work on real pixels. Decoding and encoding of image files are
' handed on to System.Drawing.
Option Strict On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Linq
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Namespace Emgu.CV.CvEnum
    Public Enum BorderType
        Constant = 0
    End Enum
    Public Enum Inter
        Area = 3
    End Enum
    Public Enum Warp
        [Default] = 0
    End Enum
    Public Enum LineType
        EightConnected = 8
    End Enum
    Public Enum TemplateMatchingType
        SqdiffNormed = 1
    End Enum
End Namespace

Namespace Emgu.CV.Structure
    Public Structure MCvScalar
        Public V0 As Double, V1 As Double, V2 As Double, V3 As Double
        Public Sub New(v0 As Double, Optional v1 As Double = 0, Optional v2 As Double = 0, Optional v3 As Double = 0)
            Me.V0 = v0 : Me.V1 = v1 : Me.V2 = v2 : Me.V3 = v3
        End Sub
        Friend Function Valore(i As Integer) As Double
            Select Case i
                Case 0 : Return V0
                Case 1 : Return V1
                Case 2 : Return V2
                Case Else : Return V3
            End Select
        End Function
    End Structure

    ''' <summary>A colour of an image: its number of channels and its channel values.</summary>
    Public Interface IColor
        ReadOnly Property Dimension As Integer
        Property MCvScalar As MCvScalar
    End Interface

    Public Structure Bgr
        Implements IColor
        Public Property Blue As Double
        Public Property Green As Double
        Public Property Red As Double
        Public Sub New(blue As Double, green As Double, red As Double)
            Me.Blue = blue : Me.Green = green : Me.Red = red
        End Sub
        Public Sub New(c As Color)
            Me.New(c.B, c.G, c.R)
        End Sub
        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 3
            End Get
        End Property
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
            Get
                Return New MCvScalar(Blue, Green, Red, 0)
            End Get
            Set(value As MCvScalar)
                Blue = value.V0 : Green = value.V1 : Red = value.V2
            End Set
        End Property
    End Structure

    Public Structure Gray
        Implements IColor
        Public Property Intensity As Double
        Public Sub New(intensity As Double)
            Me.Intensity = intensity
        End Sub
        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 1
            End Get
        End Property
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
            Get
                Return New MCvScalar(Intensity)
            End Get
            Set(value As MCvScalar)
                Intensity = value.V0
            End Set
        End Property
    End Structure

    ''' <summary>8-bit HLS: channel 0 hue (degrees / 2), 1 lightness, 2 saturation.</summary>
    Public Structure Hls
        Implements IColor
        Private V As MCvScalar
        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 3
            End Get
        End Property
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
            Get
                Return V
            End Get
            Set(value As MCvScalar)
                V = value
            End Set
        End Property
    End Structure
End Namespace

Namespace Emgu.CV.Util
    Public Class VectorOfPointF
        Friend Punti As New List(Of PointF)
        Public Function ToArray() As PointF()
            Return Punti.ToArray()
        End Function
        Default Public ReadOnly Property Item(i As Integer) As PointF
            Get
                Return Punti(i)
            End Get
        End Property
        Public ReadOnly Property Size As Integer
            Get
                Return Punti.Count
            End Get
        End Property
    End Class
End Namespace

Namespace Emgu.CV
    ''' <summary>A 3×3 matrix of doubles (a homography).</summary>
    Public Class Mat
        ''' <summary>
        ''' Mat here holds only a 3×3 matrix of doubles. OpenCV's Mat can have any size, depth and
        ''' channel count.
        ''' </summary>
        Friend M(2, 2) As Double
    End Class

    Public Class Matrix(Of TDepth)
        Public Data As TDepth(,)
        Public Sub New(rows As Integer, cols As Integer)
            ReDim Data(rows - 1, cols - 1)
        End Sub
        Default Public Property Item(row As Integer, col As Integer) As TDepth
            Get
                Return Data(row, col)
            End Get
            Set(value As TDepth)
                Data(row, col) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An image of Height rows, Width columns and one or three channels, with Byte or Single
    ''' depth. Data is the live array (row, column, channel) in full-image coordinates; ROI limits
    ''' what the operations read and write.
    ''' </summary>
    Public Class Image(Of TColor As {Structure, IColor}, TDepth As New)
        Implements IDisposable

        Private _data As TDepth(,,)
        Private _b As Byte(,,)
        Private _s As Single(,,)
        Private _roi As Rectangle = Rectangle.Empty
        Friend ReadOnly NCh As Integer = New TColor().Dimension

        Public Sub New(width As Integer, height As Integer)
            Alloca(width, height)
        End Sub
        Public Sub New(width As Integer, height As Integer, value As TColor)
            Alloca(width, height) : Riempi(value.MCvScalar)
        End Sub
        ''' <summary>Decodes a file to 8 bits, turned as its EXIF orientation says; the file is not kept open.</summary>
        Public Sub New(fileName As String)
            Using ms As New MemoryStream(File.ReadAllBytes(fileName)), bmp As New Bitmap(ms)
                If Array.IndexOf(bmp.PropertyIdList, &H112) >= 0 Then
                    Dim Giri() As RotateFlipType = {RotateFlipType.RotateNoneFlipNone, RotateFlipType.RotateNoneFlipNone,
                        RotateFlipType.RotateNoneFlipX, RotateFlipType.Rotate180FlipNone, RotateFlipType.Rotate180FlipX,
                        RotateFlipType.Rotate90FlipX, RotateFlipType.Rotate90FlipNone, RotateFlipType.Rotate270FlipX,
                        RotateFlipType.Rotate270FlipNone}
                    Dim o As Integer = BitConverter.ToUInt16(bmp.GetPropertyItem(&H112).Value, 0)
                    If o > 1 And o < 9 Then bmp.RotateFlip(Giri(o))
                End If
                Bitmap = bmp
            End Using
        End Sub
        Public Sub New(bmp As Bitmap)
            Bitmap = bmp
        End Sub

        Friend Sub Alloca(width As Integer, height As Integer)
            _data = New TDepth(height - 1, width - 1, NCh - 1) {}
            _b = TryCast(CObj(_data), Byte(,,)) : _s = TryCast(CObj(_data), Single(,,))
            _roi = Rectangle.Empty
        End Sub

        Public ReadOnly Property Data As TDepth(,,)
            Get
                Return _data
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return _data.GetLength(1)
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Return _data.GetLength(0)
            End Get
        End Property
        Public ReadOnly Property Size As Size
            Get
                Return ROI.Size
            End Get
        End Property
        Public Property ROI As Rectangle
            Get
                If _roi.IsEmpty Then Return New Rectangle(0, 0, Width, Height)
                Return _roi
            End Get
            Set(value As Rectangle)
                Dim r As Rectangle = Rectangle.Intersect(value, New Rectangle(0, 0, Width, Height))
                If r.Width <= 0 Or r.Height <= 0 Then r = Rectangle.Empty
                _roi = r
            End Set
        End Property

        Friend Function G(r As Integer, c As Integer, ch As Integer) As Double
            If _b IsNot Nothing Then Return _b(r, c, ch)
            Return _s(r, c, ch)
        End Function
        Friend Sub S(r As Integer, c As Integer, ch As Integer, v As Double)
            If _b IsNot Nothing Then _b(r, c, ch) = Satura(v) Else _s(r, c, ch) = CSng(v)
        End Sub
        ''' <summary>Rounds half to even and saturates to 0..255.</summary>
        Friend Shared Function Satura(v As Double) As Byte
            If v <= 0 Or Double.IsNaN(v) Then Return 0
            If v >= 255 Then Return 255
            Return CByte(Math.Round(v))
        End Function

        Friend Sub Riempi(v As MCvScalar)
            Dim r As Rectangle = ROI
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    For ch As Integer = 0 To NCh - 1
                        S(y, x, ch, v.Valore(ch))
                    Next
                Next
            Next
        End Sub

        ''' <summary>The ROI as doubles, row by row, channels together.</summary>
        Friend Function Piatto(r As Rectangle) As Double()
            Dim v(r.Width * r.Height * NCh - 1) As Double, k As Integer = 0
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    For ch As Integer = 0 To NCh - 1
                        v(k) = G(y, x, ch) : k += 1
                    Next
                Next
            Next
            Return v
        End Function

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As TColor
            Get
                Dim c As New TColor
                c.MCvScalar = New MCvScalar(G(row, col, 0), G(row, col, Math.Min(1, NCh - 1)), G(row, col, Math.Min(2, NCh - 1)))
                Return c
            End Get
        End Property

        ''' <summary>A new image of the same kind and of the ROI's size, made by f(row, col, channel) over the ROI.</summary>
        Private Function Mappa(f As Func(Of Integer, Integer, Integer, Double)) As Image(Of TColor, TDepth)
            Dim r As Rectangle = ROI, img As New Image(Of TColor, TDepth)(r.Width, r.Height)
            For y As Integer = 0 To r.Height - 1
                For x As Integer = 0 To r.Width - 1
                    For ch As Integer = 0 To NCh - 1
                        img.S(y, x, ch, f(y + r.Y, x + r.X, ch))
                    Next
                Next
            Next
            Return img
        End Function

        Public Function Copy() As Image(Of TColor, TDepth)
            Return Mappa(AddressOf G)
        End Function
        Public Function Clone() As Image(Of TColor, TDepth)
            Dim img As New Image(Of TColor, TDepth)(Width, Height)
            Array.Copy(_data, img._data, _data.Length)
            img._roi = _roi
            Return img
        End Function
        Public Sub CopyTo(dest As Image(Of TColor, TDepth))
            Dim r As Rectangle = ROI, d As Rectangle = dest.ROI
            For y As Integer = 0 To Math.Min(r.Height, d.Height) - 1
                For x As Integer = 0 To Math.Min(r.Width, d.Width) - 1
                    For ch As Integer = 0 To NCh - 1
                        dest.S(y + d.Y, x + d.X, ch, G(y + r.Y, x + r.X, ch))
                    Next
                Next
            Next
        End Sub
        ''' <summary>
        ''' Dispose does nothing in this stub. Emgu CV's Image releases its native image header
        ''' here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Bgr to Gray (luma), Bgr to Hls, Gray to Bgr, or a copy, over the ROI.</summary>
        Public Function Convert(Of TOtherColor As {Structure, IColor}, TOtherDepth As New)() As Image(Of TOtherColor, TOtherDepth)
            ' Only Bgr to Gray, Gray to Bgr and Bgr to Hls are real conversions in this stub. Any
            ' other pair, such as Hls to Bgr, copies the channel values unchanged, where Emgu CV
            ' converts them.
            Dim r As Rectangle = ROI, img As New Image(Of TOtherColor, TOtherDepth)(r.Width, r.Height)
            Dim VersoHls As Boolean = GetType(TOtherColor) Is GetType(Hls) And GetType(TColor) IsNot GetType(Hls)
            For y As Integer = 0 To r.Height - 1
                For x As Integer = 0 To r.Width - 1
                    Dim B As Double = G(y + r.Y, x + r.X, 0), Gr As Double = G(y + r.Y, x + r.X, Math.Min(1, NCh - 1)), R_ As Double = G(y + r.Y, x + r.X, Math.Min(2, NCh - 1))
                    If img.NCh = 1 Then
                        img.S(y, x, 0, If(NCh = 1, B, 0.299 * R_ + 0.587 * Gr + 0.114 * B))
                    ElseIf VersoHls Then
                        Dim Mx As Double = Math.Max(R_, Math.Max(Gr, B)), Mn As Double = Math.Min(R_, Math.Min(Gr, B))
                        Dim Lu As Double = (Mx + Mn) / 2, Sa As Double = 0, H As Double = 0, Df As Double = Mx - Mn
                        If Df > 0 Then
                            Sa = If(Lu < 127.5, Df / (Mx + Mn), Df / (510 - Mx - Mn))
                            If Mx = R_ Then
                                H = 60 * (Gr - B) / Df
                            ElseIf Mx = Gr Then
                                H = 120 + 60 * (B - R_) / Df
                            Else
                                H = 240 + 60 * (R_ - Gr) / Df
                            End If
                            If H < 0 Then H += 360
                        End If
                        img.S(y, x, 0, H / 2) : img.S(y, x, 1, Lu) : img.S(y, x, 2, Sa * 255)
                    Else
                        img.S(y, x, 0, B) : img.S(y, x, 1, Gr) : img.S(y, x, 2, R_)
                    End If
                Next
            Next
            Return img
        End Function

        ''' <summary>For each destination index, the source indexes and weights of an area resize.</summary>
        Private Shared Function Pesi(n As Integer, m As Integer) As List(Of KeyValuePair(Of Integer, Double))()
            Dim P(m - 1) As List(Of KeyValuePair(Of Integer, Double)), f As Double = n / m
            For j As Integer = 0 To m - 1
                P(j) = New List(Of KeyValuePair(Of Integer, Double))
                If f <= 1 Then
                    P(j).Add(New KeyValuePair(Of Integer, Double)(Math.Min(n - 1, CInt(Math.Floor(j * f + 0.000000001))), 1))
                Else
                    Dim a As Double = j * f, b As Double = Math.Min(n, (j + 1) * f)
                    For i As Integer = CInt(Math.Floor(a)) To Math.Min(n, CInt(Math.Ceiling(b))) - 1
                        Dim w As Double = Math.Min(b, i + 1) - Math.Max(a, i)
                        If w > 0 Then P(j).Add(New KeyValuePair(Of Integer, Double)(i, w / (b - a)))
                    Next
                End If
            Next
            Return P
        End Function

        ''' <summary>Size (Int(W·scale), Int(H·scale)): area average when shrinking, pixel replication when enlarging.</summary>
        Public Function Resize(scale As Double, interpolationType As Inter) As Image(Of TColor, TDepth)
            ' interpolationType is ignored: the stub always averages areas when shrinking and
            ' repeats pixels when enlarging. Emgu CV resizes with the interpolation it is given.
            Dim r As Rectangle = ROI
            Dim nw As Integer = Math.Max(1, CInt(Int(r.Width * scale))), nh As Integer = Math.Max(1, CInt(Int(r.Height * scale)))
            Dim PX = Pesi(r.Width, nw), PY = Pesi(r.Height, nh)
            Dim T(r.Height - 1, nw - 1, NCh - 1) As Double
            For y As Integer = 0 To r.Height - 1
                For x As Integer = 0 To nw - 1
                    For Each p In PX(x)
                        For ch As Integer = 0 To NCh - 1
                            T(y, x, ch) += p.Value * G(y + r.Y, p.Key + r.X, ch)
                        Next
                    Next
                Next
            Next
            Dim img As New Image(Of TColor, TDepth)(nw, nh)
            For y As Integer = 0 To nh - 1
                For x As Integer = 0 To nw - 1
                    For ch As Integer = 0 To NCh - 1
                        Dim v As Double = 0
                        For Each p In PY(y)
                            v += p.Value * T(p.Key, x, ch)
                        Next
                        img.S(y, x, ch, v)
                    Next
                Next
            Next
            Return img
        End Function

        ''' <summary>A new opaque 32-bit copy of the ROI (Mono's libgdiplus does not paint 24-bit bitmaps on screen).</summary>
        Public Function ToBitmap() As Bitmap
            Dim r As Rectangle = ROI, bmp As New Bitmap(r.Width, r.Height, PixelFormat.Format32bppArgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, r.Width, r.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            Dim riga(bd.Stride - 1) As Byte
            For y As Integer = 0 To r.Height - 1
                For x As Integer = 0 To r.Width - 1
                    For ch As Integer = 0 To 2
                        riga(4 * x + ch) = Satura(G(y + r.Y, x + r.X, Math.Min(ch, NCh - 1)))
                    Next
                    riga(4 * x + 3) = 255
                Next
                Runtime.InteropServices.Marshal.Copy(riga, 0, bd.Scan0 + y * bd.Stride, bd.Stride)
            Next
            bmp.UnlockBits(bd)
            Return bmp
        End Function

        ''' <summary>Reads any image: the size becomes the picture's and B, G, R are copied exactly.</summary>
        Public Property Bitmap As System.Drawing.Image
            Get
                Return ToBitmap()
            End Get
            Set(value As System.Drawing.Image)
                Dim bmp As Bitmap = TryCast(value, Bitmap)
                If bmp Is Nothing Then bmp = New Bitmap(value)
                Alloca(bmp.Width, bmp.Height)
                Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                Dim riga(bd.Stride - 1) As Byte
                For y As Integer = 0 To Height - 1
                    Runtime.InteropServices.Marshal.Copy(bd.Scan0 + y * bd.Stride, riga, 0, bd.Stride)
                    For x As Integer = 0 To Width - 1
                        If NCh = 1 Then
                            S(y, x, 0, 0.299 * riga(3 * x + 2) + 0.587 * riga(3 * x + 1) + 0.114 * riga(3 * x))
                        Else
                            S(y, x, 0, riga(3 * x)) : S(y, x, 1, riga(3 * x + 1)) : S(y, x, 2, riga(3 * x + 2))
                        End If
                    Next
                Next
                bmp.UnlockBits(bd)
            End Set
        End Property

        ''' <summary>Writes the ROI, as PNG, JPEG or BMP by the extension.</summary>
        Public Sub Save(fileName As String)
            Dim fmt As ImageFormat = ImageFormat.Png
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".jpg", ".jpeg" : fmt = ImageFormat.Jpeg
                Case ".bmp" : fmt = ImageFormat.Bmp
            End Select
            Using bmp As Bitmap = ToBitmap(), fs As FileStream = File.Create(fileName)
                bmp.Save(fs, fmt)
            End Using
        End Sub

        Public Function [Not]() As Image(Of TColor, TDepth)
            Return Mappa(Function(y, x, ch) 255 - G(y, x, ch))
        End Function
        Public Function ThresholdBinary(threshold As TColor, maxValue As TColor) As Image(Of TColor, TDepth)
            Dim t As MCvScalar = threshold.MCvScalar, m As MCvScalar = maxValue.MCvScalar
            Return Mappa(Function(y, x, ch) If(G(y, x, ch) > t.Valore(ch), m.Valore(ch), 0))
        End Function

        Public Shared Operator +(a As Image(Of TColor, TDepth), b As Image(Of TColor, TDepth)) As Image(Of TColor, TDepth)
            Dim rb As Rectangle = b.ROI, ra As Rectangle = a.ROI
            Return a.Mappa(Function(y, x, ch) a.G(y, x, ch) + b.G(y - ra.Y + rb.Y, x - ra.X + rb.X, ch))
        End Operator
        Public Shared Operator -(a As Image(Of TColor, TDepth), b As Image(Of TColor, TDepth)) As Image(Of TColor, TDepth)
            Dim rb As Rectangle = b.ROI, ra As Rectangle = a.ROI
            Return a.Mappa(Function(y, x, ch) a.G(y, x, ch) - b.G(y - ra.Y + rb.Y, x - ra.X + rb.X, ch))
        End Operator
        Public Shared Operator /(a As Image(Of TColor, TDepth), d As Double) As Image(Of TColor, TDepth)
            Return a.Mappa(Function(y, x, ch) a.G(y, x, ch) / d)
        End Operator

        ''' <summary>Per-channel mean over the ROI.</summary>
        Public Function GetAverage() As TColor
            Dim r As Rectangle = ROI, Somma(3) As Double
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    For ch As Integer = 0 To NCh - 1
                        Somma(ch) += G(y, x, ch)
                    Next
                Next
            Next
            Dim n As Double = Math.Max(1, r.Width * r.Height), c As New TColor
            c.MCvScalar = New MCvScalar(Somma(0) / n, Somma(1) / n, Somma(2) / n)
            Return c
        End Function

        ''' <summary>In place over the ROI: v becomes Truncate(255·(v/255)^gamma).</summary>
        Public Sub _GammaCorrect(gamma As Double)
            Dim Tab(255) As Double
            For i As Integer = 0 To 255
                Tab(i) = Math.Truncate(255 * (i / 255) ^ gamma)
            Next
            Dim r As Rectangle = ROI
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    For ch As Integer = 0 To NCh - 1
                        S(y, x, ch, Tab(Satura(G(y, x, ch))))
                    Next
                Next
            Next
        End Sub

        ''' <summary>Fills the convex polygon pts, edges included.</summary>
        Public Sub FillConvexPoly(pts As Point(), color As TColor, tipoLinea As LineType, shift As Integer)
            ' tipoLinea and shift are ignored in this stub. In OpenCV, shift gives the number of
            ' fractional bits in the point coordinates.
            Dim r As Rectangle = Rectangle.Intersect(ROI, Rectangle.FromLTRB(MinOf(pts, True), MinOf(pts, False), -MinOf(Negati(pts), True) + 1, -MinOf(Negati(pts), False) + 1))
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    Dim Dentro As Integer = 0
                    For i As Integer = 0 To pts.Length - 1
                        Dim a As Point = pts(i), b As Point = pts((i + 1) Mod pts.Length)
                        Dim Lato As Long = CLng(b.X - a.X) * (y - a.Y) - CLng(b.Y - a.Y) * (x - a.X)
                        If Lato > 0 Then Dentro = Dentro Or 1 Else If Lato < 0 Then Dentro = Dentro Or 2
                    Next
                    If Dentro <> 3 Then PuntoColore(x, y, color.MCvScalar)
                Next
            Next
        End Sub
        Private Shared Function Negati(pts As Point()) As Point()
            Return Array.ConvertAll(pts, Function(p) New Point(-p.X, -p.Y))
        End Function
        Private Shared Function MinOf(pts As Point(), X As Boolean) As Integer
            Dim m As Integer = Integer.MaxValue
            For Each p As Point In pts
                m = Math.Min(m, If(X, p.X, p.Y))
            Next
            Return m
        End Function

        Friend Sub PuntoColore(x As Integer, y As Integer, c As MCvScalar)
            If ROI.Contains(x, y) Then
                For ch As Integer = 0 To NCh - 1
                    S(y, x, ch, c.Valore(ch))
                Next
            End If
        End Sub

        ''' <summary>Canny edges of the ROI: 0/255, one channel, the ROI's size.</summary>
        Public Function Canny(thresh As Double, threshLinking As Double) As Image(Of Gray, Byte)
            Dim r As Rectangle = ROI, W As Integer = r.Width, H As Integer = r.Height
            Dim Mag(H - 1, W - 1) As Double, Dir(H - 1, W - 1) As Integer
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    For ch As Integer = 0 To NCh - 1
                        Dim dx As Double = 0, dy As Double = 0
                        For k As Integer = -1 To 1
                            Dim pk As Double = If(k = 0, 2, 1)
                            dx += pk * (Pix(y + k, x + 1, ch, r) - Pix(y + k, x - 1, ch, r))
                            dy += pk * (Pix(y + 1, x + k, ch, r) - Pix(y - 1, x + k, ch, r))
                        Next
                        Dim m As Double = Math.Abs(dx) + Math.Abs(dy)
                        If m > Mag(y, x) Then
                            Mag(y, x) = m
                            ' 0 horizontal gradient, 1 diagonal \, 2 vertical, 3 diagonal /
                            Dim a As Double = Math.Atan2(dy, dx) * 180 / Math.PI
                            If a < 0 Then a += 180
                            Dir(y, x) = CInt(Math.Floor((a + 22.5) / 45)) Mod 4
                        End If
                    Next
                Next
            Next
            Dim Stato(H - 1, W - 1) As Byte, Pila As New Stack(Of Point)
            Dim PassoX() As Integer = {1, 1, 0, -1}, PassoY() As Integer = {0, 1, 1, 1}
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    Dim m As Double = Mag(y, x), d As Integer = Dir(y, x)
                    If m <= threshLinking Then Continue For
                    If m < MagA(Mag, x + PassoX(d), y + PassoY(d)) Or m <= MagA(Mag, x - PassoX(d), y - PassoY(d)) Then Continue For
                    Stato(y, x) = 1
                    If m > thresh Then Stato(y, x) = 2 : Pila.Push(New Point(x, y))
                Next
            Next
            While Pila.Count > 0
                Dim p As Point = Pila.Pop()
                For j As Integer = -1 To 1
                    For i As Integer = -1 To 1
                        Dim x As Integer = p.X + i, y As Integer = p.Y + j
                        If x >= 0 And y >= 0 And x < W And y < H AndAlso Stato(y, x) = 1 Then Stato(y, x) = 2 : Pila.Push(New Point(x, y))
                    Next
                Next
            End While
            Dim img As New Image(Of Gray, Byte)(W, H)
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    If Stato(y, x) = 2 Then img.Data(y, x, 0) = 255
                Next
            Next
            Return img
        End Function
        Private Shared Function MagA(Mag(,) As Double, x As Integer, y As Integer) As Double
            If x < 0 Or y < 0 Or y >= Mag.GetLength(0) Or x >= Mag.GetLength(1) Then Return 0
            Return Mag(y, x)
        End Function
        ''' <summary>The pixel at (y, x) of the ROI, the border replicated.</summary>
        Private Function Pix(y As Integer, x As Integer, ch As Integer, r As Rectangle) As Double
            Return G(r.Y + Math.Max(0, Math.Min(r.Height - 1, y)), r.X + Math.Max(0, Math.Min(r.Width - 1, x)), ch)
        End Function

        ''' <summary>
        ''' Normalised squared difference of template over this ROI: (W−w+1)×(H−h+1) values
        ''' Σ(I−T)² / sqrt(ΣI²·ΣT²), 1 where that is ≥ 1 or the denominator is 0.
        ''' </summary>
        Public Function MatchTemplate(template As Image(Of TColor, TDepth), method As TemplateMatchingType) As Image(Of Gray, Single)
            ' method is ignored and the stub always computes the normalised squared difference.
            ' Emgu CV computes whichever matching method it is given.
            Dim r As Rectangle = ROI, t As Rectangle = template.ROI
            Dim W As Integer = Math.Max(1, r.Width - t.Width + 1), H As Integer = Math.Max(1, r.Height - t.Height + 1)
            Dim tw As Integer = Math.Min(t.Width, r.Width), th As Integer = Math.Min(t.Height, r.Height)
            Dim Ri() As Double = Piatto(r), Te() As Double = template.Piatto(t)
            Dim img As New Image(Of Gray, Single)(W, H), ST As Double = 0
            For j As Integer = 0 To th - 1
                For k As Integer = j * t.Width * NCh To (j * t.Width + tw) * NCh - 1
                    ST += Te(k) * Te(k)
                Next
            Next
            ' Sums of squares over the windows, by a summed-area table.
            Dim Q(r.Height, r.Width) As Double
            For y As Integer = 0 To r.Height - 1
                For x As Integer = 0 To r.Width - 1
                    Dim q0 As Double = 0
                    For ch As Integer = 0 To NCh - 1
                        q0 += Ri((y * r.Width + x) * NCh + ch) ^ 2
                    Next
                    Q(y + 1, x + 1) = q0 + Q(y, x + 1) + Q(y + 1, x) - Q(y, x)
                Next
            Next
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    Dim SI As Double = Q(y + th, x + tw) - Q(y, x + tw) - Q(y + th, x) + Q(y, x), SIT As Double = 0
                    For j As Integer = 0 To th - 1
                        Dim a As Integer = ((y + j) * r.Width + x) * NCh, b As Integer = j * t.Width * NCh
                        For k As Integer = 0 To tw * NCh - 1
                            SIT += Ri(a + k) * Te(b + k)
                        Next
                    Next
                    Dim Den As Double = Math.Sqrt(SI * ST), SD As Double = Math.Max(0, SI - 2 * SIT + ST)
                    img.Data(y, x, 0) = CSng(If(Den = 0 OrElse SD / Den >= 1, 1, SD / Den))
                Next
            Next
            Return img
        End Function
    End Class

    Public NotInheritable Class CvInvoke
        Private Sub New()
        End Sub

        ''' <summary>dst becomes src with borders of the given widths filled with value.</summary>
        Public Shared Sub CopyMakeBorder(Of TColor As {Structure, IColor}, TDepth As New)(src As Image(Of TColor, TDepth), dst As Image(Of TColor, TDepth),
                top As Integer, bottom As Integer, left As Integer, right As Integer, tipoBordo As BorderType, value As MCvScalar)
            ' tipoBordo is ignored and the border is always filled with value. OpenCV also honours
            ' the replicate, reflect and wrap border types.
            Dim r As Drawing.Rectangle = src.ROI, Copia As Image(Of TColor, TDepth) = src.Copy()
            dst.Alloca(r.Width + left + right, r.Height + top + bottom)
            dst.Riempi(value)
            dst.ROI = New Drawing.Rectangle(left, top, r.Width, r.Height)
            Copia.CopyTo(dst)
            dst.ROI = Drawing.Rectangle.Empty
        End Sub

        ''' <summary>The homography that maps the four points src onto dst.</summary>
        Public Shared Function GetPerspectiveTransform(src As PointF(), dst As PointF()) As Mat
            Dim A(7, 8) As Double
            For i As Integer = 0 To 3
                Dim x As Double = src(i).X, y As Double = src(i).Y, u As Double = dst(i).X, v As Double = dst(i).Y
                Dim R1() As Double = {x, y, 1, 0, 0, 0, -x * u, -y * u, u}, R2() As Double = {0, 0, 0, x, y, 1, -x * v, -y * v, v}
                For k As Integer = 0 To 8
                    A(2 * i, k) = R1(k) : A(2 * i + 1, k) = R2(k)
                Next
            Next
            ' Gauss-Jordan elimination with partial pivoting.
            For c As Integer = 0 To 7
                Dim p As Integer = c
                For rr As Integer = c + 1 To 7
                    If Math.Abs(A(rr, c)) > Math.Abs(A(p, c)) Then p = rr
                Next
                For k As Integer = 0 To 8
                    Dim tmp As Double = A(c, k) : A(c, k) = A(p, k) : A(p, k) = tmp
                Next
                If A(c, c) = 0 Then Continue For
                For rr As Integer = 0 To 7
                    If rr <> c Then
                        Dim f As Double = A(rr, c) / A(c, c)
                        For k As Integer = c To 8
                            A(rr, k) -= f * A(c, k)
                        Next
                    End If
                Next
            Next
            Dim m As New Mat
            For i As Integer = 0 To 7
                m.M(i \ 3, i Mod 3) = If(A(i, i) = 0, 0, A(i, 8) / A(i, i))
            Next
            m.M(2, 2) = 1
            Return m
        End Function

        Private Shared Function Applica(M(,) As Double, x As Double, y As Double) As PointF
            Dim w As Double = M(2, 0) * x + M(2, 1) * y + M(2, 2)
            ' A zero w is replaced by a tiny number, so the point goes very far away. OpenCV's
            ' perspectiveTransform instead writes (0, 0) for such a point.
            If w = 0 Then w = 1.0E-30
            Return New PointF(CSng((M(0, 0) * x + M(0, 1) * y + M(0, 2)) / w), CSng((M(1, 0) * x + M(1, 1) * y + M(1, 2)) / w))
        End Function

        Public Shared Function PerspectiveTransform(pts As PointF(), mat As Mat) As PointF()
            Return Array.ConvertAll(pts, Function(p) Applica(mat.M, p.X, p.Y))
        End Function

        ''' <summary>dst(x, y) = src(M⁻¹(x, y)), bilinear, 0 outside; dst takes the size dsize.</summary>
        Public Shared Sub WarpPerspective(Of TColor As {Structure, IColor}, TDepth As New)(src As Image(Of TColor, TDepth), dst As Image(Of TColor, TDepth),
                mapMatrix As Mat, dsize As Size, interpolationType As Inter, warpType As Warp, borderMode As BorderType, borderValue As MCvScalar)
            ' interpolationType, warpType and borderMode are ignored in this stub. The matrix is
            ' always inverted, sampling is always bilinear, and points outside src take
            ' borderValue. OpenCV honours the interpolation, the inverse-map flag and the border
            ' mode it is given.
            Dim M(,) As Double = mapMatrix.M, I(2, 2) As Double
            ' The inverse by cofactors.
            For rr As Integer = 0 To 2
                For c As Integer = 0 To 2
                    I(c, rr) = M((rr + 1) Mod 3, (c + 1) Mod 3) * M((rr + 2) Mod 3, (c + 2) Mod 3) - M((rr + 1) Mod 3, (c + 2) Mod 3) * M((rr + 2) Mod 3, (c + 1) Mod 3)
                Next
            Next
            dst.Alloca(dsize.Width, dsize.Height)
            For y As Integer = 0 To dsize.Height - 1
                For x As Integer = 0 To dsize.Width - 1
                    Dim p As PointF = Applica(I, x, y)
                    Dim x0 As Integer = CInt(Math.Floor(p.X)), y0 As Integer = CInt(Math.Floor(p.Y))
                    Dim fx As Double = p.X - x0, fy As Double = p.Y - y0
                    For ch As Integer = 0 To dst.NCh - 1
                        Dim v As Double = 0
                        For j As Integer = 0 To 1
                            For k As Integer = 0 To 1
                                Dim sx As Integer = x0 + k, sy As Integer = y0 + j
                                If sx >= 0 And sy >= 0 And sx < src.Width And sy < src.Height Then
                                    v += If(k = 0, 1 - fx, fx) * If(j = 0, 1 - fy, fy) * src.G(sy, sx, ch)
                                Else
                                    v += If(k = 0, 1 - fx, fx) * If(j = 0, 1 - fy, fy) * borderValue.Valore(ch)
                                End If
                            Next
                        Next
                        dst.S(y, x, ch, v)
                    Next
                Next
            Next
        End Sub

        ''' <summary>Gaussian blur; ksize (0, 0) derives the kernel from sigma, sigma 0 derives it from ksize.</summary>
        Public Shared Sub GaussianBlur(Of TColor As {Structure, IColor}, TDepth As New)(src As Image(Of TColor, TDepth), dst As Image(Of TColor, TDepth), ksize As Size, sigmaX As Double)
            ' Only ksize.Width is read, and the same kernel is used along both axes. The whole
            ' image is blurred, with src's ROI ignored. OpenCV takes the height and a vertical
            ' sigma separately, and Emgu CV restricts the operation to the ROI.
            Dim n As Integer = ksize.Width
            If n <= 0 Then n = CInt(Math.Round(sigmaX * 6 + 1)) Or 1
            Dim k(n - 1) As Double, Somma As Double = 0
            ' With sigma 0, OpenCV also uses fixed tables for sizes 1, 5 and 7. This stub instead
            ' builds those sizes from the derived sigma, so its weights differ slightly from
            ' OpenCV's.
            If sigmaX <= 0 And n = 3 Then
                k = {0.25, 0.5, 0.25}
            Else
                If sigmaX <= 0 Then sigmaX = 0.3 * ((n - 1) * 0.5 - 1) + 0.8
                For i As Integer = 0 To n - 1
                    k(i) = Math.Exp(-((i - n \ 2) ^ 2) / (2 * sigmaX * sigmaX)) : Somma += k(i)
                Next
                For i As Integer = 0 To n - 1
                    k(i) /= Somma
                Next
            End If
            Dim W As Integer = src.Width, H As Integer = src.Height, NCh As Integer = src.NCh
            Dim Sorg() As Double = src.Piatto(New Drawing.Rectangle(0, 0, W, H)), T(Sorg.Length - 1) As Double
            Dim Ix(W - 1, n - 1) As Integer, Iy(H - 1, n - 1) As Integer
            For x As Integer = 0 To W - 1
                For i As Integer = 0 To n - 1
                    Ix(x, i) = Rifletti(x + i - n \ 2, W)
                Next
            Next
            For y As Integer = 0 To H - 1
                For i As Integer = 0 To n - 1
                    Iy(y, i) = Rifletti(y + i - n \ 2, H)
                Next
            Next
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    For ch As Integer = 0 To NCh - 1
                        Dim v As Double = 0
                        For i As Integer = 0 To n - 1
                            v += k(i) * Sorg((y * W + Ix(x, i)) * NCh + ch)
                        Next
                        T((y * W + x) * NCh + ch) = v
                    Next
                Next
            Next
            If dst.Width <> W Or dst.Height <> H Then dst.Alloca(W, H)
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    For ch As Integer = 0 To NCh - 1
                        Dim v As Double = 0
                        For i As Integer = 0 To n - 1
                            v += k(i) * T((Iy(y, i) * W + x) * NCh + ch)
                        Next
                        dst.S(y, x, ch, v)
                    Next
                Next
            Next
        End Sub
        ''' <summary>Reflects an index into 0..n-1 without repeating the edge pixel.</summary>
        Private Shared Function Rifletti(i As Integer, n As Integer) As Integer
            If n = 1 Then Return 0
            Do While i < 0 Or i >= n
                If i < 0 Then i = -i Else i = 2 * n - 2 - i
            Loop
            Return i
        End Function

        ''' <summary>
        ''' Standard Hough transform of the nonzero pixels: rho = x·cos θ + y·sin θ, θ in [0, π) in
        ''' steps of theta; the lines with more than threshold votes that are local maxima, strongest
        ''' first, each as PointF(rho, θ).
        ''' </summary>
        Public Shared Sub HoughLines(image As Image(Of Gray, Byte), lines As Util.VectorOfPointF, rho As Double, theta As Double, threshold As Integer, srn As Double, stn As Double)
            ' srn and stn are ignored, so only the classical transform is done. In OpenCV, nonzero
            ' values select the multi-scale transform.
            Dim NA As Integer = CInt(Math.Round(Math.PI / theta)), NR As Integer = CInt(Math.Round(((image.Width + image.Height) * 2 + 1) / rho))
            Dim Acc(NA + 1, NR + 1) As Integer, Co(NA - 1) As Double, Se(NA - 1) As Double
            For a As Integer = 0 To NA - 1
                Co(a) = Math.Cos(a * theta) / rho : Se(a) = Math.Sin(a * theta) / rho
            Next
            Dim r As Drawing.Rectangle = image.ROI
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    If image.Data(y, x, 0) <> 0 Then
                        For a As Integer = 0 To NA - 1
                            Acc(a + 1, CInt(Math.Round((x - r.X) * Co(a) + (y - r.Y) * Se(a))) + (NR - 1) \ 2 + 1) += 1
                        Next
                    End If
                Next
            Next
            Dim Trovate As New List(Of KeyValuePair(Of Integer, PointF))
            For a As Integer = 1 To NA
                For n As Integer = 1 To NR
                    Dim v As Integer = Acc(a, n)
                    If v > threshold AndAlso v > Acc(a, n - 1) AndAlso v >= Acc(a, n + 1) AndAlso v > Acc(a - 1, n) AndAlso v >= Acc(a + 1, n) Then
                        Trovate.Add(New KeyValuePair(Of Integer, PointF)(v, New PointF(CSng((n - 1 - (NR - 1) \ 2) * rho), CSng((a - 1) * theta))))
                    End If
                Next
            Next
            ' Equal votes keep the order of θ and rho.
            Dim Ordine As New List(Of Integer)(Enumerable.Range(0, Trovate.Count))
            Ordine.Sort(Function(i, j) If(Trovate(i).Key <> Trovate(j).Key, Trovate(j).Key.CompareTo(Trovate(i).Key), i.CompareTo(j)))
            lines.Punti.Clear()
            For Each i As Integer In Ordine
                lines.Punti.Add(Trovate(i).Value)
            Next
        End Sub

        Public Shared Sub MinMaxLoc(arr As Image(Of Gray, Single), ByRef minVal As Double, ByRef maxVal As Double, ByRef minLoc As Point, ByRef maxLoc As Point)
            minVal = Double.MaxValue : maxVal = Double.MinValue
            Dim r As Drawing.Rectangle = arr.ROI
            For y As Integer = r.Top To r.Bottom - 1
                For x As Integer = r.Left To r.Right - 1
                    Dim v As Double = arr.Data(y, x, 0)
                    If v < minVal Then minVal = v : minLoc = New Point(x - r.X, y - r.Y)
                    If v > maxVal Then maxVal = v : maxLoc = New Point(x - r.X, y - r.Y)
                Next
            Next
        End Sub

        ''' <summary>The same 256-entry table on every channel of the ROI; dst may be src.</summary>
        Public Shared Sub LUT(Of TColor As {Structure, IColor})(src As Image(Of TColor, Byte), lut As Matrix(Of Byte), dst As Image(Of TColor, Byte))
            Dim r As Drawing.Rectangle = src.ROI
            If dst IsNot src Then dst.Alloca(r.Width, r.Height) : src.Copy().CopyTo(dst)
            Dim d As Drawing.Rectangle = dst.ROI
            For y As Integer = d.Top To d.Bottom - 1
                For x As Integer = d.Left To d.Right - 1
                    For ch As Integer = 0 To dst.NCh - 1
                        dst.Data(y, x, ch) = lut.Data(dst.Data(y, x, ch), 0)
                    Next
                Next
            Next
        End Sub

        ''' <summary>A straight line of the given thickness.</summary>
        Public Shared Sub Line(Of TColor As {Structure, IColor}, TDepth As New)(img As Image(Of TColor, TDepth), pt1 As Point, pt2 As Point, color As MCvScalar, thickness As Integer,
                Optional tipoLinea As LineType = LineType.EightConnected, Optional shift As Integer = 0)
            ' tipoLinea and shift are ignored, and each step is drawn as a filled disc. OpenCV
            ' uses its own rasteriser with the requested line type and fractional bits, so edges
            ' can differ by a pixel.
            Dim n As Integer = Math.Max(Math.Abs(pt2.X - pt1.X), Math.Abs(pt2.Y - pt1.Y)), Raggio As Double = Math.Max(0, thickness - 1) / 2
            For i As Integer = 0 To n
                Dim x As Double = pt1.X + If(n = 0, 0, (pt2.X - pt1.X) * i / n), y As Double = pt1.Y + If(n = 0, 0, (pt2.Y - pt1.Y) * i / n)
                Disco(img, CInt(Math.Round(x)), CInt(Math.Round(y)), Raggio, color)
            Next
        End Sub
        Private Shared Sub Disco(Of TColor As {Structure, IColor}, TDepth As New)(img As Image(Of TColor, TDepth), cx As Integer, cy As Integer, raggio As Double, c As MCvScalar)
            Dim R As Integer = CInt(Math.Ceiling(raggio))
            For y As Integer = cy - R To cy + R
                For x As Integer = cx - R To cx + R
                    If (x - cx) ^ 2 + (y - cy) ^ 2 <= raggio * raggio + 0.5 Then img.PuntoColore(x, y, c)
                Next
            Next
        End Sub

        ''' <summary>A rectangle's outline, or filled where thickness is negative.</summary>
        Public Shared Sub Rectangle(Of TColor As {Structure, IColor}, TDepth As New)(img As Image(Of TColor, TDepth), rect As Drawing.Rectangle, color As MCvScalar, thickness As Integer,
                Optional tipoLinea As LineType = LineType.EightConnected, Optional shift As Integer = 0)
            If thickness < 0 Then
                For y As Integer = rect.Top To rect.Bottom - 1
                    For x As Integer = rect.Left To rect.Right - 1
                        img.PuntoColore(x, y, color)
                    Next
                Next
            Else
                Dim a As New Point(rect.Left, rect.Top), b As New Point(rect.Right - 1, rect.Top)
                Dim c As New Point(rect.Right - 1, rect.Bottom - 1), d As New Point(rect.Left, rect.Bottom - 1)
                Line(img, a, b, color, thickness) : Line(img, b, c, color, thickness)
                Line(img, c, d, color, thickness) : Line(img, d, a, color, thickness)
            End If
        End Sub

        ''' <summary>A circle's ring of the given thickness, or a disc where thickness is negative.</summary>
        Public Shared Sub Circle(Of TColor As {Structure, IColor}, TDepth As New)(img As Image(Of TColor, TDepth), center As Point, radius As Integer, color As MCvScalar, thickness As Integer,
                Optional tipoLinea As LineType = LineType.EightConnected, Optional shift As Integer = 0)
            ' tipoLinea and shift are ignored here, as in Line. OpenCV draws the ring with its own
            ' rasteriser, so edges can differ from this distance test.
            Dim R As Integer = radius + Math.Max(0, thickness)
            For y As Integer = center.Y - R To center.Y + R
                For x As Integer = center.X - R To center.X + R
                    Dim d As Double = Math.Sqrt((x - center.X) ^ 2 + (y - center.Y) ^ 2)
                    If If(thickness < 0, d <= radius + 0.5, Math.Abs(d - radius) <= Math.Max(1, thickness) / 2) Then img.PuntoColore(x, y, color)
                Next
            Next
        End Sub
    End Class
End Namespace
