''' <summary>
''' The grid of a drawn board as the program finds it (Hough lines), rectifies it (the perspective
''' pair), follows it from photo to photo (template matching) and scores its points (the Canny
''' ring of ValoreHoughQ).
''' </summary>
Public Class GrigliaTest
    Inherits ConFinestra

    Private Function Angoli() As Point()
        Dim g = CType(W.Campo("Goban"), Point(,)), n As Integer = CInt(W.Campo("NN1"))
        Return {g(0, 0), g(n, 0), g(n, n), g(0, n)}
    End Function
    Private Shared Sub Vicino(atteso As Point, p As Point, Optional tolleranza As Integer = 2)
        Assert.True(Math.Abs(p.X - atteso.X) <= tolleranza And Math.Abs(p.Y - atteso.Y) <= tolleranza, $"{p} is not near {atteso}")
    End Sub

    <Fact>
    Public Sub TrovaRettificaESegueLaGriglia()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkg" & Now.Ticks)
        Spostamento = Point.Empty
        Dim f1 As String = Salva(c, "G1.jpg", {2, 2, 1})
        Spostamento = New Point(6, 4)
        Dim f2 As String = Salva(c, "G2.jpg", {2, 2, 1})
        Spostamento = Point.Empty

        W.Campo("NxN") = -1 : W.Campo("NN1") = -1
        W.Chiama("LoadFoto", f1, True)
        Assert.True(CBool(W.Chiama("H2CercaGoban", True)))
        Assert.Equal(9, CInt(W.Campo("NxN")))
        Dim a() As Point = Angoli(), d As Integer = (Lato - 1) * Passo
        Vicino(New Point(Margine, Margine - 30), a(0)) : Vicino(New Point(Margine + d, Margine - 30), a(1))
        Vicino(New Point(Margine + d, Margine - 30 + d), a(2)) : Vicino(New Point(Margine, Margine - 30 + d), a(3))
        ' The board's colour, bright and saturated enough, is the colour of the photo's board.
        W.Chiama("ColoreMedioGoban")
        Dim Tavola As Color = W.Esegui(Function() CType(W.Campo("FileAttuale"), Object).ToBitmap().GetPixel(Margine + 9 * Passo \ 2, Margine - 30 + 9 * Passo \ 2))
        Dim Stima As Color = CType(W.Campo("GobanRGB"), Color)
        Assert.True(Math.Abs(CInt(Stima.R) - Tavola.R) + Math.Abs(CInt(Stima.G) - Tavola.G) + Math.Abs(CInt(Stima.B) - Tavola.B) < 12, $"{Stima} is not {Tavola}")

        ' The perspective pair maps the corners onto the rectified grid and back.
        W.Chiama("CalcolaRettificazione", True)
        Vicino(New Point(48, 48), CType(W.Chiama("QDaFoto", a(0)), Point))
        Vicino(New Point(9 * 48, 9 * 48), CType(W.Chiama("QDaFoto", a(2)), Point))
        Vicino(New Point(300, 200), CType(W.Chiama("FotoDaQ", W.Chiama("QDaFoto", New Point(300, 200))), Point), 1)
        ' The Canny ring: a stone scores over 2/3, an empty point under it.
        Assert.True(CDbl(W.Chiama("ValoreHoughQ", 2, 2)) > 2 / 3)
        Assert.True(CDbl(W.Chiama("ValoreHoughQ", 5, 5)) < 2 / 3)

        ' Template matching: after the camera moved, AMR finds the corners moved with it.
        W.Chiama("InizializzaRitagli") : W.Chiama("CalcolaGriglia", True)
        W.Chiama("LoadFoto", f2, True)
        Dim b() As Point = Angoli()
        For i As Integer = 0 To 3
            Vicino(a(i) + New Size(6, 4), b(i), 1)
        Next
        ' A stone on a corner, then gone: that corner is found again through the template kept
        ' from a good match, where the camera is now.
        Spostamento = New Point(12, 8)
        Dim f3 As String = Salva(c, "G3.jpg", {2, 2, 1}, {0, 0, 1}), f4 As String = Salva(c, "G4.jpg", {2, 2, 1})
        Spostamento = Point.Empty
        W.Chiama("LoadFoto", f3, True) : W.Chiama("LoadFoto", f4, True)
        b = Angoli()
        For i As Integer = 0 To 3
            Vicino(a(i) + New Size(12, 8), b(i), 1)
        Next
    End Sub

    <Fact>
    Public Sub FotoVuotaEGobanAlBordo()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkb" & Now.Ticks)
        W.Campo("NxN") = -1 : W.Campo("NN1") = -1
        ' A photo with no board: no lines, no goban.
        W.Chiama("LoadFoto", Nascosto(c, "V.jpg"), True)
        Assert.False(CBool(W.Chiama("H2CercaGoban", True)))
        ' The board's right edge a few pixels from the photo's: it is found and followed.
        Spostamento = New Point(144, 0)
        Dim f1 As String = Salva(c, "B1.jpg"), f2 As String = Salva(c, "B2.jpg")
        Spostamento = Point.Empty
        W.Chiama("LoadFoto", f1, True)
        Assert.True(CBool(W.Chiama("H2CercaGoban", True)))
        Dim a() As Point = Angoli()
        W.Chiama("InizializzaRitagli") : W.Chiama("CalcolaGriglia", True)
        W.Chiama("LoadFoto", f2, True)
        Dim b() As Point = Angoli()
        For i As Integer = 0 To 3
            Vicino(a(i), b(i), 1)
        Next
    End Sub
End Class
