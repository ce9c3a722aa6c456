''' <summary>The geometry, the flat frames, the About box and the natural order of the photos.</summary>
Public Class MembriTest
    Inherits ConFinestra

    <Fact>
    Public Sub DuRetteIncrociaEParallele()
        ' The diagonals of the square from (0, 0) to (10, 10) cross at its centre.
        Dim p = CType(W.Chiama("DuRette", New PointF(0, 0), New PointF(10, 10), New PointF(0, 10), New PointF(10, 0)), PointF)
        Assert.Equal(New PointF(5, 5), p)
        ' Parallel lines: a very distant point on the first line, never NaN or infinity.
        p = CType(W.Chiama("DuRette", New PointF(0, 2), New PointF(10, 2), New PointF(0, 5), New PointF(10, 5)), PointF)
        ' The lines y = 2 and y = 5 never meet: X is past a million and Y stays on the first line.
        Assert.True(Not Single.IsInfinity(p.X) And p.X > 1000000.0F And p.Y = 2)
    End Sub

    <Fact>
    Public Sub DuRetteCVIncrociaEParallele()
        ' x = 50 (theta 0) meets y = 30 (theta pi/2).
        Dim p = CType(W.Chiama("DuRetteCV", New PointF(50, 0), New PointF(30, CSng(Math.PI / 2))), PointF)
        ' Each point is (rho, theta), the line x·cos θ + y·sin θ = rho. Equal with 3 checks three
        ' decimal places.
        Assert.Equal(50.0, p.X, 3) : Assert.Equal(30.0, p.Y, 3)
        ' A line at 45 degrees through (10, 0) meets x = 20 at (20, 10).
        p = CType(W.Chiama("DuRetteCV", New PointF(CSng(10 / Math.Sqrt(2)), CSng(Math.PI / 4)), New PointF(20, 0)), PointF)
        ' rho = 10/√2 at θ = π/4 gives x + y = 10, so at x = 20 the point is (20, -10).
        Assert.Equal(20.0, p.X, 3) : Assert.Equal(-10.0, p.Y, 3)
        ' For two vertical lines, x = 50 and x = 80, Y comes back finite but far away.
        p = CType(W.Chiama("DuRetteCV", New PointF(50, 0), New PointF(80, 0)), PointF)
        Assert.True(Not Single.IsInfinity(p.Y) And Math.Abs(p.Y) > 1000000.0F)
    End Sub

    <Fact>
    Public Sub CorniciPiatte()
        Using b As New Bitmap(400, 200), g As Graphics = Graphics.FromImage(b)
            ' The handler paints into a 400 x 200 bitmap instead of the screen, so its pixels can
            ' be read.
            W.Esegui(Sub() W.Chiama("fraFoto_Paint", W.Form.fraFoto, New PaintEventArgs(g, New Rectangle(0, 0, 400, 200))))
            Dim h As Integer = W.Esegui(Function() W.Form.fraFoto.Height)
            ' A pixel on the left edge, 10 above the frame's bottom (or the bitmap's bottom if the
            ' frame is taller), must be black.
            Assert.Equal(Color.Black.ToArgb, b.GetPixel(0, Math.Min(h, 200) - 10).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub InformazioniTradotte()
        ' Italian replaces the English the window opens in.
        W.Esegui(Sub() W.Form.optIT.Checked = True)
        ' Avvia is used because the About box is modal, and the box is then found by name among
        ' the open forms.
        W.Avvia(Sub() W.Form.cmdInfo.PerformClick())
        W.Attendi(Function() Application.OpenForms("frmAbout") IsNot Nothing, 30)
        Dim a = CType(W.Esegui(Function() Application.OpenForms("frmAbout")), frmAbout)
        Assert.Equal("Informazioni su PhotoKifu", W.Esegui(Function() a.Text))
        Assert.Equal("Versione " & Versione & " per sistemi operativi Windows", W.Esegui(Function() a.lblVersione.Text))
        Assert.Equal("http://creativecommons.org/licenses/by-nc-nd/4.0/deed.it", W.Esegui(Function() a.lnkLicenza.Text))
        Assert.Equal("&Manuale utente", W.Esegui(Function() a.cmdManuale.Text))
        W.Esegui(Sub() a.cmdOK.PerformClick())
        W.Attendi(Function() Application.OpenForms("frmAbout") Is Nothing, 30)
    End Sub

    <Fact>
    Public Sub OrdineNaturaleEAnalisiEsistente()
        Dim c As String = Path.Combine(Path.GetTempPath(), "pkn" & Now.Ticks)
        Directory.CreateDirectory(c)
        For Each n As String In {"IMG10.jpg", "IMG2.jpg", "img1.jpg", "note.txt"}
            File.WriteAllText(Path.Combine(c, n), "")
        Next
        ' Only the .jpg files come back, with case ignored and numbers compared by value (1, 2,
        ' 10), where plain text order would put IMG10 before IMG2.
        Dim l = CType(W.Chiama("ElencoFoto", c), String())
        Assert.Equal({"img1.jpg", "IMG2.jpg", "IMG10.jpg"}, Array.ConvertAll(l, Function(f) Path.GetFileName(f)))

        ' With analyses of the same photo in the folder, SavePK sorts them and saves the next one.
        Dim Titolo As String = "N" & Now.Ticks, Nomi As New List(Of String)
        For i As Integer = 1 To 3
            ' A copy of i for each lambda.
            Dim n As Integer = i
            W.Esegui(Sub()
                         W.Form.txtTitolo.Text = Titolo
                         W.Form.txtBianco.Text = "Bianco " & n
                     End Sub)
            Dim Esiste As Boolean = False
            ' SavePK returns the path it wrote. Three saves of the same title give three existing,
            ' distinct files.
            Nomi.Add(CStr(W.Esegui(Function() W.Chiama("SavePK", False, Esiste))))
        Next
        Assert.All(Nomi, Sub(n) Assert.True(File.Exists(n), n))
        Assert.Equal(3, New HashSet(Of String)(Nomi).Count)
    End Sub
End Class
