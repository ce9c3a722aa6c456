Imports System.Drawing.Drawing2D

''' <summary>Photos of a Go board drawn with System.Drawing, as a camera above the board sees it.</summary>
Public Module Goban
    Public Lato As Integer = 9
    Public Passo As Integer = 56
    Public Const Margine As Integer = 150
    ''' <summary>Where the camera moved: the whole picture shifts by this.</summary>
    Public Spostamento As Point

    ''' <summary>The photo of a Lato x Lato board with the given stones: (x, y, 1 black / -1 white).</summary>
    Public Function Foto(ParamArray Pietre As Integer()()) As Bitmap
        Dim bmp As New Bitmap(2 * Margine + (Lato - 1) * Passo, 2 * Margine + (Lato - 1) * Passo - 60)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.TranslateTransform(Spostamento.X, Spostamento.Y)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.Clear(Color.FromArgb(70, 90, 60))
            g.FillRectangle(New SolidBrush(Color.FromArgb(70, 90, 60)), -50, -50, bmp.Width + 100, bmp.Height + 100)
            g.FillRectangle(New SolidBrush(Color.FromArgb(222, 180, 100)), Margine - 40, Margine - 70, (Lato - 1) * Passo + 80, (Lato - 1) * Passo + 80)
            Using p As New Pen(Color.Black, 2)
                For i As Integer = 0 To Lato - 1
                    g.DrawLine(p, Margine + i * Passo, Margine - 30, Margine + i * Passo, Margine - 30 + (Lato - 1) * Passo)
                    g.DrawLine(p, Margine, Margine - 30 + i * Passo, Margine + (Lato - 1) * Passo, Margine - 30 + i * Passo)
                Next
            End Using
            For Each s As Integer() In Pietre
                Dim d As Integer = Passo * 26 \ 56
                Dim r As New Rectangle(Margine + s(0) * Passo - d, Margine - 30 + s(1) * Passo - d, 2 * d, 2 * d)
                If s(2) = 1 Then
                    g.FillEllipse(New SolidBrush(Color.FromArgb(25, 25, 25)), r)
                Else
                    g.FillEllipse(New SolidBrush(Color.FromArgb(245, 245, 240)), r)
                    g.DrawEllipse(New Pen(Color.FromArgb(90, 90, 90), 2), r)
                End If
            Next
        End Using
        Return bmp
    End Function

    ''' <summary>A photo taken with the board out of the picture.</summary>
    Public Function Nascosto(Cartella As String, Nome As String) As String
        Spostamento = New Point(2000, 2000)
        Nascosto = Salva(Cartella, Nome)
        Spostamento = Point.Empty
    End Function

    ''' <summary>Saves the photo as JPEG and returns its path.</summary>
    Public Function Salva(Cartella As String, Nome As String, ParamArray Pietre As Integer()()) As String
        Directory.CreateDirectory(Cartella)
        Dim f As String = Path.Combine(Cartella, Nome)
        Using b As Bitmap = Foto(Pietre)
            Dim Qualita As New Imaging.EncoderParameters(1)
            Qualita.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, 95L)
            b.Save(f, Array.Find(Imaging.ImageCodecInfo.GetImageEncoders(), Function(e) e.FormatID = Imaging.ImageFormat.Jpeg.Guid), Qualita)
        End Using
        Return f
    End Function
End Module
