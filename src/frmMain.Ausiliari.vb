Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Intersection of line A1-A2 with line B1-B2. Parallel (or almost parallel) lines give a point
    ''' far away along A1-A2, never NaN or infinity.
    ''' </summary>
    Private Function DuRette(ByVal A1 As PointF, ByVal A2 As PointF, ByVal B1 As PointF, ByVal B2 As PointF) As PointF
        Const Lontano As Double = 10000000.0
        Dim ax As Double = A2.X - A1.X, ay As Double = A2.Y - A1.Y
        Dim bx As Double = B2.X - B1.X, by As Double = B2.Y - B1.Y
        Dim Den As Double = ax * by - ay * bx
        Dim La As Double = Math.Sqrt(ax * ax + ay * ay)
        If La = 0 Then Return A1
        Dim t As Double = Lontano / La
        If Den <> 0 Then
            Dim tt As Double = ((B1.X - A1.X) * by - (B1.Y - A1.Y) * bx) / Den
            If Math.Abs(tt) * La < Lontano Then t = tt Else t = Math.Sign(tt) * t
        End If
        Return New PointF(CSng(A1.X + t * ax), CSng(A1.Y + t * ay))
    End Function

    ''' <summary>
    ''' Intersection of two Hough lines PointF(rho, theta), each x·cos θ + y·sin θ = rho. Parallel
    ''' lines give a point far away along the first one.
    ''' </summary>
    Private Function DuRetteCV(ByVal L1 As PointF, ByVal L2 As PointF) As PointF
        Dim c1 As Double = Math.Cos(L1.Y), s1 As Double = Math.Sin(L1.Y)
        Dim c2 As Double = Math.Cos(L2.Y), s2 As Double = Math.Sin(L2.Y)
        Dim Den As Double = c1 * s2 - s1 * c2
        If Math.Abs(Den) < 0.000000001 Then Return New PointF(CSng(L1.X * c1 - 10000000.0 * s1), CSng(L1.X * s1 + 10000000.0 * c1))
        Return New PointF(CSng((L1.X * s2 - L2.X * s1) / Den), CSng((L2.X * c1 - L1.X * c2) / Den))
    End Function

    ''' <summary>
    ''' Paints a flat frame of colour c and the given width over the etched frame of a GroupBox,
    ''' with its caption (mnemonic shown, greyed when the box is disabled).
    ''' </summary>
    Private Sub DrawFlattedGroupBox(ByVal g As Graphics, ByVal box As GroupBox, ByVal c As Color, ByVal width As Integer)
        Dim Testo As Size = TextRenderer.MeasureText(box.Text, box.Font)
        Dim Alto As Integer = Testo.Height \ 2
        ' The etched frame is painted over with the background, then the flat one is drawn.
        Using b As New Pen(box.BackColor, 3)
            g.DrawRectangle(b, 0, Alto - 1, box.Width - 1, box.Height - Alto)
        End Using
        Using p As New Pen(c, width)
            g.DrawLine(p, 0, Alto, 6, Alto)
            g.DrawLine(p, If(box.Text = "", 6, 8 + Testo.Width), Alto, box.Width - 1, Alto)
            g.DrawLine(p, box.Width - 1, Alto, box.Width - 1, box.Height - 1)
            g.DrawLine(p, box.Width - 1, box.Height - 1, 0, box.Height - 1)
            g.DrawLine(p, 0, box.Height - 1, 0, Alto)
        End Using
        Using b As New SolidBrush(box.BackColor)
            g.FillRectangle(b, 6, 0, Testo.Width + 2, Testo.Height)
        End Using
        TextRenderer.DrawText(g, box.Text, box.Font, New Point(7, 0), If(box.Enabled, box.ForeColor, SystemColors.GrayText))
    End Sub

    ''' <summary>
    ''' At start-up the mini goban shows the position of the 1846 "ear-reddening" game just before
    ''' Black's famous move, which DisegnaMiniGoban marks at (10, 9) while picFoto shows its
    ''' initial image.
    ''' </summary>
    Private Sub EarReddeningMove()
        ' SGF coordinates (column, row from the top) of the stones on the board: a sketch of that
        ' position, not a checked record of the game.
        Const Nere As String = "qddcpqcpeqfqkqnqdjcnqkokqiqgpfmcjdgcfchdlfkelhjjhjmkkkljpjlllm"
        Const Bianche As String = "docqoppddedddfcfqnmqooonpmrkripqmplnjmjokjhnhlggpmmgqfpejfigieiffjfk"
        NxN = 19 : NN1 = 18
        GobanRGB = Color.FromArgb(220, 179, 92)
        For i As Integer = 0 To NN1
            For j As Integer = 0 To NN1
                Partita.Stones(i, j, 0) = 0
            Next j
        Next i
        For i As Integer = 1 To Len(Nere) Step 2
            Partita.Stones(AscW(Mid(Nere, i, 1)) - 97, AscW(Mid(Nere, i + 1, 1)) - 97, 0) = 1
        Next i
        For i As Integer = 1 To Len(Bianche) Step 2
            Partita.Stones(AscW(Mid(Bianche, i, 1)) - 97, AscW(Mid(Bianche, i + 1, 1)) - 97, 0) = -1
        Next i
        InizializzaMiniGoban()
        DisegnaMiniGoban(0)
        NxN = -1 : NN1 = -1
    End Sub
End Class
