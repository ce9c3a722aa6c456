''' <summary>The estimate of the result (modScore) of a position and of its mirror image, on the window's thread as the program makes it.</summary>
Public Class PunteggioTest
    Inherits ConFinestra

    ''' <summary>The score of a 19x19 position given as 19 rows of "B", "W" and ".", mirrored left to right on request.</summary>
    Private Function Punteggio(Righe() As String, Specchio As Boolean) As Double
        Dim Nere As Integer = 0, Bianche As Integer = 0
        For y As Integer = 0 To 18
            For x As Integer = 0 To 18
                Dim c As Char = Righe(y)(If(Specchio, 18 - x, x))
                modScore.finale(x, y) = If(c = "B"c, 1, If(c = "W"c, -1, 0))
                If c = "B"c Then Nere += 1
                If c = "W"c Then Bianche += 1
            Next
        Next
        Return W.Esegui(Function() modScore.CalcolaScore(18, D("Japanese", -1), 6.5, 0, Bianche, Nere))
    End Function

    <Fact>
    Public Sub KoSulPrimoLato()
        ' Bands of territory between walls; at A9 a black stone in atari makes A8 a ko point,
        ' which Black fills (a point less of territory). On the first column or on the last, the
        ' estimate is the same.
        Dim Posizione() As String = {
            "...................",
            "...................",
            "WWWWWWWWWWWWWWWWWWW",
            "BBBBBBBBBBBBBBBBBBB",
            "...................",
            "...................",
            "BBBBBBBBBBBBBBBBBBB",
            "WWWWWWWWWWWWWWWWWWW",
            "...................",
            "W..................",
            "BWWWWWWWWWWWWWWWWWW",
            ".BBBBBBBBBBBBBBBBBB",
            "B..................",
            "...................",
            "BBBBBBBBBBBBBBBBBBB",
            "WWWWWWWWWWWWWWWWWWW",
            "...................",
            "...................",
            "..................."}
        Assert.Equal(-63.5, Punteggio(Posizione, False))
        Assert.Equal(-63.5, Punteggio(Posizione, True))
    End Sub
End Class
