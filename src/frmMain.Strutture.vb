' Declares private value-type structures nested in the form, grouping points, lines, arrays and
' index-value pairs.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds seven numbers in all: the two Single coordinates of C and five Double fields.
    ''' </summary>
    Private Structure Point7D
        Dim C As PointF
        Dim r As Double
        Dim Skew As Double
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
    End Structure
    Private Structure RettaPerDuePunti
        Dim P1 As PointF
        Dim P2 As PointF
    End Structure
    ''' <summary>
    ''' Its arrays have no declared bounds, so each is Nothing until sized with ReDim or assigned.
    ''' </summary>
    Private Structure Struttura
        Dim Ins(,) As Point
        Dim Vertici(,,) As Point
        Dim NomeFile() As String
        Dim Stones(,,) As Integer
        Dim Precedenti() As Integer
        Dim Quante() As Integer
    End Structure
    Private Structure RettaHS
        Dim RH As PointF
        Dim Pn As Double
        Dim E As Double
    End Structure
    Private Structure IndiceValore
        Dim Indice As Integer
        Dim Valore As Double
    End Structure
End Class
