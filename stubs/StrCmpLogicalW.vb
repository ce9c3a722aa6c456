' Stand-in for StrCmpLogicalW of Windows' shlwapi.dll, which is not to be had here. Compiled into
' PhotoKifu as a piece of frmMain, so that frmMain's calls find it before the module's Declare:
' natural order, digit runs compared by value and the rest without regard to case.
Partial Public Class frmMain
    Private Shared Function StrCmpLogicalW(ByVal s1 As String, ByVal s2 As String) As Integer
        Dim i As Integer = 0, j As Integer = 0
        Do While i < s1.Length And j < s2.Length
            If Char.IsDigit(s1(i)) And Char.IsDigit(s2(j)) Then
                Dim a As Integer = i, b As Integer = j
                Do While i < s1.Length AndAlso Char.IsDigit(s1(i)) : i += 1 : Loop
                Do While j < s2.Length AndAlso Char.IsDigit(s2(j)) : j += 1 : Loop
                Dim n1 As String = s1.Substring(a, i - a).TrimStart("0"c), n2 As String = s2.Substring(b, j - b).TrimStart("0"c)
                If n1.Length <> n2.Length Then Return Math.Sign(n1.Length - n2.Length)
                Dim c As Integer = String.CompareOrdinal(n1, n2)
                If c <> 0 Then Return Math.Sign(c)
            Else
                Dim c As Integer = String.Compare(s1(i).ToString(), s2(j).ToString(), StringComparison.CurrentCultureIgnoreCase)
                If c <> 0 Then Return Math.Sign(c)
                i += 1 : j += 1
            End If
        Loop
        Return Math.Sign((s1.Length - i) - (s2.Length - j))
    End Function
End Class
