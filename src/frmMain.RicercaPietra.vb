' Part of the main form: it finds the intersection of a newly placed stone, rebuilds the board of
' every frame, and adjusts a few pieces of the interface. The stone search reads features of each
' intersection through AnalizzaIncrocio and averages them per stone value. It then ranks empty
' points by their feature distance to the means of the occupied classes, and leaves its picks in
' Incrocio and HoughS with a vote code. The rebuild clears Partita.Stones, indexed by X, Y and
' frame, and replays the move grid through MossaOK. Before each move lands, it copies the earlier
' frame's board forward.
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.IO
Imports System.Math

Partial Public Class frmMain
    Inherits Form



    ''' <summary>
    ''' Returns a vote code with the picks left in Incrocio(1) to Incrocio(4), where 99 in X marks
    ''' an empty slot. The code is 0 when nothing survives, and 5 when the single survivor sits in
    ''' slot 2 while ColoreMossa(Mosse) equals D("W", -1), or in slot 1 for D("B", -1). It is 6 when
    ''' a best and second-best pair comes from one list, and otherwise the count of survivors.
    ''' </summary>
    Private Function RicercaPietra(ByVal handicap As Boolean) As Integer
        Dim Media(5) As Double
        Dim I As Integer, J As Integer
        Dim MedA, MedL, MedT, MedR, MedG, MedB As Double, NN As Integer
        Dim PPietra, PBianche, Voto, X, Y As Integer
        Dim Totale As Double
        Dim MediaAN As Double, MediaBN As Double, MediaLN As Double, MediaRN As Double, MediaGN As Double
        Dim MediaAB As Double, MediaBB As Double, MediaLB As Double, MediaRB As Double, MediaGB As Double
        Dim ValoreR, ValoreG As Double
        Dim POL, SEG As Double

        Dim NessunVoto(4) As Boolean

        Dim Distanza As Double
        Dim Esiste As Boolean

        Dim NumeroPS As Integer

        NN = 1

        MediaAB = 0 : MediaBB = 0 : MediaLB = 0 : MediaRB = 0 : MediaGB = 0 : PBianche = 0
        MediaAN = 0 : MediaBN = 0 : MediaLN = 0 : MediaRN = 0 : MediaGN = 0 : PPietra = 0
        MedA = 0 : MedB = 0 : MedL = 0 : MedR = 0 : MedG = 0 : NumeroPS = 0

        ' When this is True and handicap is False, each point of the current frame is overwritten
        ' from frame J before its features are read, so column 7 below holds that earlier board.
        Esiste = PosizioneVuota(Numero)

        For X = 0 To NN1
            For Y = 0 To NN1

                If Not handicap Then

                    ' Walks back to the nearest earlier frame with a nonzero Quante, stopping at
                    ' frame 0; the result does not depend on X or Y.
                    J = Numero - 1
                    Do Until J <= 0 OrElse Partita.Quante(J) <> 0
                        J -= 1
                    Loop

                    If Esiste Then
                        Partita.Stones(X, Y, Numero) = Partita.Stones(X, Y, J)
                    End If

                End If

                ' Entries 1 to 5 of the returned array are used; entry 0 is not read.
                Dim valori As Double() = AnalizzaIncrocio(X, Y)

                Distanza = valori(1)
                Totale = valori(2)
                MedT = valori(3)
                ValoreR = valori(4)
                ValoreG = valori(5)


                ' Funzione is indexed by column and by point number NN, counted from 1 with X in
                ' the outer loop. Columns 0 and 1 hold coordinates, 2 to 6 hold features and 7
                ' holds the stone value, while 8 to 10 get distances further down.
                Funzione(0, NN) = X
                Funzione(1, NN) = Y

                ' Edge points have feature 2 raised by 4/3, and corners get a further 3/2, so a
                ' raw 30 becomes 40 on an edge and 60 in a corner, then 10 or 15 after the
                ' division by 4.
                If X = 0 Or X = NN1 Or Y = 0 Or Y = NN1 Then MedT = MedT * 4 / 3
                If (X = 0 And Y = 0) Or (X = 0 And Y = NN1) Or (X = NN1 And Y = 0) Or (X = NN1 And Y = NN1) Then MedT = MedT * 3 / 2
                Funzione(2, NN) = MedT / 4
                Funzione(3, NN) = Distanza
                Funzione(4, NN) = Totale * 3
                Funzione(5, NN) = ValoreR
                Funzione(6, NN) = ValoreG
                Funzione(7, NN) = Partita.Stones(X, Y, Numero)

                ' Sums each feature separately for stone values 0, 1 and -1 and counts each class,
                ' which gives the three class means below.
                Select Case Funzione(7, NN)
                    Case 0
                        MedA += Funzione(2, NN)
                        MedL += Funzione(3, NN)
                        MedB += Funzione(4, NN)
                        MedR += Funzione(5, NN)
                        MedG += Funzione(6, NN)
                        NumeroPS += 1
                    Case 1
                        MediaAN += Funzione(2, NN)
                        MediaLN += Funzione(3, NN)
                        MediaBN += Funzione(4, NN)
                        MediaRN += Funzione(5, NN)
                        MediaGN += Funzione(6, NN)
                        PPietra += 1
                    Case -1
                        MediaAB += Funzione(2, NN)
                        MediaLB += Funzione(3, NN)
                        MediaBB += Funzione(4, NN)
                        MediaRB += Funzione(5, NN)
                        MediaGB += Funzione(6, NN)
                        PBianche += 1
                End Select

                NN += 1


            Next

        Next

        MediaAB = MediaAB / (PBianche)
        MediaBB = MediaBB / (PBianche)
        MediaLB = MediaLB / (PBianche)
        MediaRB = MediaRB / (PBianche)
        MediaGB = MediaGB / (PBianche)

        MediaAN = MediaAN / (PPietra)
        MediaBN = MediaBN / (PPietra)
        MediaLN = MediaLN / (PPietra)
        MediaRN = MediaRN / (PPietra)
        MediaGN = MediaGN / (PPietra)

        MedA = MedA / NumeroPS
        MedB = MedB / NumeroPS
        MedL = MedL / NumeroPS
        MedR = MedR / NumeroPS
        MedG = MedG / NumeroPS

        ' NN changes from a running counter to NxN*NxN, the number of Funzione entries read below.
        NN = NxN * NxN


        MediaD = 0
        MediaL = 0

        ' Euclidean distance over features 2 to 5 to the mean of class -1 (column 8), class 1
        ' (column 9) and empty points (column 10); column 6 is not part of it. Occupied points are
        ' then all marked -1 in column 7.
        For I = 1 To NN
            Dim dA, dB, dC, dD, dE, dF, dG, dH, dI, dL, dM, dN As Double

            dA = Funzione(2, I) - MediaAB
            dE = Funzione(2, I) - MediaAN
            dI = Funzione(2, I) - MedA
            dB = Funzione(3, I) - MediaLB
            dF = Funzione(3, I) - MediaLN
            dL = Funzione(3, I) - MedL
            dC = Funzione(4, I) - MediaBB
            dG = Funzione(4, I) - MediaBN
            dM = Funzione(4, I) - MedB
            dD = Funzione(5, I) - MediaRB
            dH = Funzione(5, I) - MediaRN
            dN = Funzione(5, I) - MedR

            Funzione(8, I) = Sqrt(dA * dA + dB * dB + dC * dC + dD * dD)
            Funzione(9, I) = Sqrt(dE * dE + dF * dF + dG * dG + dH * dH)
            Funzione(10, I) = Sqrt(dI * dI + dL * dL + dM * dM + dN * dN)
            If Funzione(7, I) = 1 Then Funzione(7, I) = -1
            ' MediaL and MediaD are form fields holding the all-point means of columns 3 and 2;
            ' MediaL later settles clashes between slots.
            MediaL += Funzione(3, I)
            MediaD += Funzione(2, I)
        Next

        MediaD = MediaD / (NN)
        MediaL = MediaL / (NN)

        ' With occupied points all -1 and empty ones 0, an ascending sort on column 7 puts the
        ' occupied block first.
        QuickSortF(7, 1)


        Dim SimBN, SimNB As Double

        ' Slots 1 and 3 take the best and second-best empty point ranked by column 8, slots 2 and
        ' 4 those ranked by column 9.
        Voto = 0
        Incrocio(1).X = 99
        SEG = 0
        Incrocio(2).X = 99
        Incrocio(3).X = 99
        POL = 0
        Incrocio(4).X = 99

        Dim NP As Integer
        ' NP is the first entry after the PBianche + PPietra occupied ones, so sorting column 8
        ' from NP on orders only empty points, nearest to the class -1 mean first.
        NP = PBianche + PPietra + 1

        QuickSortF(8, NP)


        Dim NV As Integer
        Dim DeltaW, DistW, DeltaB, DistB As Double

        DeltaW = 0
        DistW = 0

        ' DeltaW is the mean step between sorted distances from NP+1 to NP+17, and DistW is the
        ' mean distance over NP+1 to NP+16; the top entry at NP is left out so it can be judged
        ' against the rest. Distances 10, 11, ..., 26 from NP+1 give DeltaW 1 and DistW 17.5.
        For I = 1 To 16
            DeltaW = DeltaW + Funzione(8, NP + I + 1) - Funzione(8, NP + I)
            DistW += Funzione(8, NP + I)
        Next

        DeltaW = DeltaW / 16
        DistW = DistW / 16

        ' When ColoreMossa(Mosse) equals D("W", -1), each of the first 50 empty points from NP is
        ' marked in HoughS as a fallback if its column 8 value is under 2/3 of its empty distance.
        ' The first point is also marked if it stands more than 6 DeltaW below the next and is
        ' nearer the class mean than the empty mean. Other points get 99.
        For I = 1 To 50
            If ColoreMossa(Mosse) = D("W", -1) Then
                If (Funzione(8, NP + I - 1) < (Funzione(10, NP + I - 1) * 2 / 3)) Or (Funzione(8, NP + I) - Funzione(8, NP + I - 1) > (6 * DeltaW) And Funzione(8, NP + I - 1) < Funzione(10, NP + I - 1) And I = 1) Then
                    HoughS(0, I) = Funzione(0, NP + I - 1)
                    HoughS(1, I) = Funzione(1, NP + I - 1)
                Else
                    HoughS(0, I) = 99
                End If
            End If
        Next

        ' The top point fills slot 1 only if it is under 2/3 of DistW, more than 6 DeltaW below
        ' the next point, and under 2/3 of its empty distance. With DistW 17.5 and DeltaW 1, a
        ' distance of 3 against a next of 10 passes, since 3 < 11.67 and 7 > 6.
        If (Funzione(8, NP) < DistW * 2 / 3 And Funzione(8, NP + 1) - Funzione(8, NP) > 6 * DeltaW) And Funzione(8, NP) < (Funzione(10, NP) * 2 / 3) Then
            Incrocio(1).X = Funzione(0, NP)
            Incrocio(1).Y = Funzione(1, NP)
            SEG = Funzione(3, NP)
            ' NV counts the same three tests at the stricter factors 2/9, 18 and 2/9; with two or
            ' more, NessunVoto(1) is False and the point skips the Hough check below.
            NV = 0
            If Funzione(8, NP) < DistW * 2 / 9 Then NV += 1
            If Funzione(8, NP + 1) - Funzione(8, NP) > 18 * DeltaW Then NV += 1
            If Funzione(8, NP) < (Funzione(10, NP) * 2 / 9) Then NV += 1
            If NV >= 2 Then NessunVoto(1) = False Else NessunVoto(1) = True
        End If

        ' Slides both 16-wide windows one place along, so the point at NP+1 is judged against the
        ' points after it. The gap from NP+1 to NP+2 and the distance at NP+1 leave the windows.
        ' The gap from NP+17 to NP+18 and the distance at NP+17 enter them.
        DeltaW = (DeltaW * 16 - (Funzione(8, NP + 2) - Funzione(8, NP + 1)) + (Funzione(8, NP + 18) - Funzione(8, NP + 17))) / 16
        DistW = (DistW * 16 - Funzione(8, NP + 1) + Funzione(8, NP + 17)) / 16

        ' The second point is held to 0.6 and 0.2 of its empty distance instead of 2/3 and 2/9.
        ' When it passes, slot 1 is set to the top point even if that point failed its own test,
        ' and both slots take the second point's NessunVoto; the colons keep both assignments on
        ' each side of Else.
        If (Funzione(8, NP + 1) < DistW * 2 / 3 And Funzione(8, NP + 2) - Funzione(8, NP + 1) > 6 * DeltaW) And Funzione(8, NP + 1) < Funzione(10, NP + 1) * 0.6 Then
            Incrocio(3).X = Funzione(0, NP + 1)
            Incrocio(3).Y = Funzione(1, NP + 1)
            POL = Funzione(3, NP + 1)
            Incrocio(1).X = Funzione(0, NP)
            Incrocio(1).Y = Funzione(1, NP)
            NV = 0
            If Funzione(8, NP + 1) < DistW * 2 / 9 Then NV += 1
            If Funzione(8, NP + 2) - Funzione(8, NP + 1) > 18 * DeltaW Then NV += 1
            If Funzione(8, NP + 1) < Funzione(10, NP + 1) * 0.2 Then NV += 1
            If NV >= 2 Then NessunVoto(3) = False : NessunVoto(1) = False Else NessunVoto(3) = True : NessunVoto(1) = True
        End If

        ' The same search follows on column 9, the distance to the class 1 mean, for slots 2 and
        ' 4; its loop fills HoughS when ColoreMossa(Mosse) equals D("B", -1).
        QuickSortF(9, NP)

        DeltaB = 0
        DistB = 0
        For I = 1 To 16
            DeltaB = DeltaB + Funzione(9, NP + I + 1) - Funzione(9, NP + I)
            DistB = DistB + Funzione(9, NP + I)
        Next

        DeltaB = DeltaB / 16
        DistB = DistB / 16

        For I = 1 To 50
            If ColoreMossa(Mosse) = D("B", -1) Then
                If (Funzione(9, NP + I - 1) < (Funzione(10, NP + I - 1) * 2 / 3)) Or (Funzione(9, NP + I) - Funzione(9, NP + I - 1) > (6 * DeltaB) And Funzione(9, NP + I - 1) < Funzione(10, NP + I - 1) And I = 1) Then
                    HoughS(0, I) = Funzione(0, NP + I - 1)
                    HoughS(1, I) = Funzione(1, NP + I - 1)
                Else
                    HoughS(0, I) = 99
                End If
            End If
        Next

        If (Funzione(9, NP) < DistB * 2 / 3 And Funzione(9, NP + 1) - Funzione(9, NP) > 6 * DeltaB) And Funzione(9, NP) < (Funzione(10, NP) * 2 / 3) Then
            Incrocio(2).X = Funzione(0, NP)
            Incrocio(2).Y = Funzione(1, NP)
            ' SimNB and SimBN keep the column 3 value of the accepted point, as SEG and POL do for
            ' slots 1 and 3; only SEG and POL are read later.
            SimNB = Funzione(3, NP)
            NV = 0
            If Funzione(9, NP) < DistB * 2 / 9 Then NV += 1
            If Funzione(9, NP + 1) - Funzione(9, NP) > 18 * DeltaB Then NV += 1
            If Funzione(9, NP) < (Funzione(10, NP) * 2 / 9) Then NV += 1
            If NV >= 2 Then NessunVoto(2) = False Else NessunVoto(2) = True
        End If

        DeltaB = (DeltaB * 16 - (Funzione(9, NP + 2) - Funzione(9, NP + 1)) + (Funzione(9, NP + 18) - Funzione(9, NP + 17))) / 16
        DistB = (DistB * 16 - Funzione(9, NP + 1) + Funzione(9, NP + 17)) / 16

        If (Funzione(9, NP + 1) < DistB * 2 / 3 And Funzione(9, NP + 2) - Funzione(9, NP + 1) > 6 * DeltaB) And Funzione(9, NP + 1) < Funzione(10, NP + 1) * 0.6 Then
            Incrocio(4).X = Funzione(0, NP + 1)
            Incrocio(4).Y = Funzione(1, NP + 1)
            SimBN = Funzione(3, NP + 1)
            Incrocio(2).X = Funzione(0, NP)
            Incrocio(2).Y = Funzione(1, NP)
            NV = 0
            If Funzione(9, NP + 1) < DistB * 2 / 9 Then NV += 1
            If Funzione(9, NP + 2) - Funzione(9, NP + 1) > 18 * DeltaB Then NV += 1
            If Funzione(9, NP + 1) < Funzione(10, NP + 1) * 0.2 Then NV += 1
            If NV >= 2 Then NessunVoto(4) = False : NessunVoto(2) = False Else NessunVoto(4) = True : NessunVoto(2) = True
        End If

        ' When a column 8 slot and a column 9 slot hold the same point, that point's column 3
        ' value decides which stays: above MediaL the column 8 slot stays, otherwise the column 9
        ' slot. With MediaL 20, a SEG of 25 drops slot 2.
        If Incrocio(1).X <> 99 Then
            If Incrocio(1).X = Incrocio(2).X And Incrocio(1).Y = Incrocio(2).Y Then
                If SEG > MediaL Then
                    Incrocio(2).X = 99
                Else
                    Incrocio(1).X = 99
                End If
            End If
        End If

        If Incrocio(1).X <> 99 Then
            If Incrocio(1).X = Incrocio(4).X And Incrocio(1).Y = Incrocio(4).Y Then
                If SEG > MediaL Then
                    Incrocio(4).X = 99
                Else
                    Incrocio(1).X = 99
                End If
            End If
        End If

        If Incrocio(3).X <> 99 Then
            If Incrocio(3).X = Incrocio(2).X And Incrocio(3).Y = Incrocio(2).Y Then
                If POL > MediaL Then
                    Incrocio(2).X = 99
                Else
                    Incrocio(3).X = 99
                End If
            End If
        End If

        If Incrocio(3).X <> 99 Then
            If Incrocio(3).X = Incrocio(4).X And Incrocio(3).Y = Incrocio(4).Y Then
                If POL > MediaL Then
                    Incrocio(4).X = 99
                Else
                    Incrocio(3).X = 99
                End If
            End If
        End If

        Dim Soglia As Double

        ' Soglia is 2/3. A slot with NessunVoto True survives only if ValoreHoughQ at its point
        ' exceeds Soglia; a slot that passed the stricter count is kept without that check. Each
        ' survivor adds one to Voto.
        Soglia = 3 / 3 * 2 / 3

        If Incrocio(1).X <> 99 Then
            If (NessunVoto(1) AndAlso ValoreHoughQ(Incrocio(1).X, Incrocio(1).Y) > Soglia) Or Not NessunVoto(1) Then
                Voto += 1
            Else
                Incrocio(1).X = 99
            End If
        End If

        If Incrocio(2).X <> 99 Then
            If (NessunVoto(2) AndAlso ValoreHoughQ(Incrocio(2).X, Incrocio(2).Y) > Soglia) Or Not NessunVoto(2) Then
                Voto += 1
            Else
                Incrocio(2).X = 99
            End If
        End If

        If Incrocio(3).X <> 99 Then
            If (NessunVoto(3) AndAlso ValoreHoughQ(Incrocio(3).X, Incrocio(3).Y) > Soglia) Or Not NessunVoto(3) Then
                Voto += 1
            Else
                Incrocio(3).X = 99
            End If
        End If

        If Incrocio(4).X <> 99 Then
            If (NessunVoto(4) AndAlso ValoreHoughQ(Incrocio(4).X, Incrocio(4).Y) > Soglia) Or Not NessunVoto(4) Then
                Voto += 1
            Else
                Incrocio(4).X = 99
            End If
        End If

        ' A second-best slot cannot stand without its best partner, so it is dropped and its vote
        ' withdrawn.
        If (Incrocio(3).X <> 99) And (Incrocio(1).X = 99) Then
            Incrocio(3).X = 99
            Voto -= 1
        End If

        If (Incrocio(4).X <> 99) And (Incrocio(2).X = 99) Then
            Incrocio(4).X = 99
            Voto -= 1
        End If

        ' Recodes a lone survivor in the slot not matching ColoreMossa(Mosse) as 5, and a best and
        ' second-best pair from one list as 6.
        If Voto = 1 And Incrocio(2).X <> 99 And ColoreMossa(Mosse) = D("W", -1) Then
            Voto = 5
        End If

        If Voto = 1 And Incrocio(1).X <> 99 And ColoreMossa(Mosse) = D("B", -1) Then
            Voto = 5
        End If

        If Voto = 2 And ((Incrocio(1).X <> 99 And Incrocio(3).X <> 99) Or (Incrocio(2).X <> 99 And Incrocio(4).X <> 99)) Then
            Voto = 6
        End If

        ' For codes 0, 5 and 6 the fallback list decides. Marked HoughS entries are scored with
        ' ValoreHoughQ and the others with 0, and after QuickSortH slots 1 and 2 are read as the
        ' top two scores. The top one wins only if it exceeds 2/3 and is more than 1.225 times the
        ' second: 0.9 against 0.7 passes (0.9 > 0.8575), while 0.8 against 0.7 fails.
        If Voto = 0 Or Voto = 5 Or Voto = 6 Then
            For I = 1 To 50
                If HoughS(0, I) <> 99 Then
                    HoughS(2, I) = ValoreHoughQ(HoughS(0, I), HoughS(1, I))
                Else
                    HoughS(2, I) = 0
                End If
            Next

            QuickSortH()

            Soglia = 3 / 3 * 2 / 3

            If HoughS(2, 1) > 1.225 * HoughS(2, 2) And HoughS(2, 1) > Soglia Then
                Voto = 1
                If ColoreMossa(Mosse) = D("W", -1) Then
                    Incrocio(1).X = HoughS(0, 1)
                    Incrocio(1).Y = HoughS(1, 1)
                Else
                    Incrocio(2).X = HoughS(0, 1)
                    Incrocio(2).Y = HoughS(1, 1)
                End If
            End If

        End If

        Return Voto


    End Function


    ''' <summary>
    ''' Runs only when both list checks pass. StrM keeps the larger of Numero and NumeroAttuale so
    ''' that, for photos, the board can be carried forward to that frame at the end.
    ''' </summary>
    Private Sub RicostruzioneStruttura()


        Dim X As Integer, Y As Integer, I As Integer, C As String
        Dim Col As Integer
        Dim N As Integer

        Dim StrM As Integer, Prima As Integer

        StrM = Max(Numero, NumeroAttuale)

        If CheckSintassiLista(True) And CheckSovrapposizioni() Then

            ' Reallocation clears every board; the size is always 19 by 19 with frames 0 to 1000,
            ' whatever NN1 is.
            ReDim Partita.Stones(18, 18, 1000)
            ReDim Partita.Precedenti(999)
            ReDim Partita.Quante(999)
            ReDim Partita.Ins(999, 9)

            ' Leading rows with no move number and text starting with D("B", -1) are setup stones.
            ' They are set to 1 in frame NumeroOK-1 for a photo series with NumeroOK above 0, and
            ' in frame 0 otherwise. The first row that does not match ends the scan, and the last
            ' grid row is never read, here or below.
            For I = 0 To lstMosse.Rows.Count - 2
                C = UCase(CStr(lstMosse.Rows(I).Cells(1).Value))
                If CStr(lstMosse.Rows(I).Cells(0).Value) = "" And Strings.Left(Trim(C), 1) = D("B", -1) Then
                    If NumeroOK > 0 And txtPrimoFile.Text.ToLower.EndsWith(".sgf") = False Then
                        Partita.Stones(Go2XY(C).X, Go2XY(C).Y, NumeroOK - 1) = 1
                    Else
                        Partita.Stones(Go2XY(C).X, Go2XY(C).Y, 0) = 1
                    End If
                Else
                    Exit For
                End If

            Next

            ' Manuale stays True while moves replay through MossaOK and is cleared after drawing.
            Manuale = True

            If txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then
                Numero = 0
            Else
                Numero = NumeroOK
            End If

            Mosse = 1


            ' Numbered rows replay in grid order; for photo series the frame is chosen and the
            ' earlier board copied in before the move is applied, while for .sgf the frame does
            ' not change here.
            For I = 0 To lstMosse.Rows.Count - 2
                If CStr(lstMosse.Rows(I).Cells(0).Value) <> "" Then

                    If txtPrimoFile.Text.ToLower.EndsWith(".sgf") = False Then

                        ' The frame of the row before: its photo, or for a row with no photo the
                        ' frame it was given.
                        Prima = Numero
                        If lstMosse.Rows(I).Tag Is Nothing Then
                            Numero += 1
                        Else
                            Numero = lstMosse.Rows(I).Tag
                        End If

                        If I > 0 Then
                            If lstMosse.Rows(I - 1).Tag IsNot Nothing Then Prima = lstMosse.Rows(I - 1).Tag
                            For X = 0 To NN1 : For Y = 0 To NN1
                                    Partita.Stones(X, Y, Numero) = Partita.Stones(X, Y, Prima)
                                Next : Next

                            ' Frames skipped between two rows get the earlier board; with
                            ' tags 4 and 7, frames 5 and 6 copy frame 4.
                            If Numero - Prima > 1 Then
                                For N = Prima + 1 To Numero - 1
                                    For X = 0 To NN1 : For Y = 0 To NN1
                                            Partita.Stones(X, Y, N) = Partita.Stones(X, Y, Prima)
                                        Next : Next
                                Next
                            End If
                        End If

                    End If

                    ' Text starting with D("W", -1) plays as -1 and anything else as 1. A rejected
                    ' move leaves the Sub at once, before Mosse, drawing and Manuale are reset.
                    C = lstMosse.Rows(I).Cells(1).Value
                    If Strings.Left(Trim(C), 1) = D("W", -1) Then
                        Col = -1
                    Else
                        Col = 1
                    End If

                    If MossaOK(New Point(Go2XY(C).X, Go2XY(C).Y), Col) = False Then Exit Sub

                End If

            Next

            ' Anomalia is cleared only in the error state, once the last numbered row goes past
            ' MossePrima; Mosse then points one past that row's number.
            If Anomalia And Status = "Error" And CInt(lstMosse.Rows(lstMosse.Rows.Count - 2).Cells(0).Value) + 1 > MossePrima Then Anomalia = False
            Mosse = CInt(lstMosse.Rows(lstMosse.Rows.Count - 2).Cells(0).Value) + 1

            If txtPrimoFile.Text.ToLower.EndsWith(".sgf") Then
                DisegnaSGF(-1)
                DisegnaDecorazioniGoban(True, True, FontStyle.Regular, -1)
                DisegnaMiniGoban(Numero, -1, -1, True)
            Else
                picFoto.Image = FileAttuale.ToBitmap
                DisegnaDecorazioniGoban(True, True, FontStyle.Bold, -1)
                DisegnaMiniGoban(Numero, -1, -1, True)
            End If

            Manuale = False

            ' For photos, a rebuild that stops before StrM has its last board copied forward frame
            ' by frame, and that frame's photo is then loaded. With Numero 12 and StrM 15, frames
            ' 13 to 15 get frame 12's board.
            If Numero < StrM And txtPrimoFile.Text.ToLower.EndsWith(".sgf") = False Then
                Do While Numero <> StrM
                    For X = 0 To NN1 : For Y = 0 To NN1
                            Partita.Stones(X, Y, Numero + 1) = Partita.Stones(X, Y, Numero)
                        Next : Next
                    Numero += 1
                Loop
            End If

            If txtPrimoFile.Text.ToLower.EndsWith(".sgf") = False Then LoadFoto(Files(Numero), True)

        End If

    End Sub

    ''' <summary>
    ''' Fits Testo into Pixel pixels in font f. Text that fits is, with AddToFill, padded with
    ''' underscores until it first measures wider than Pixel. Longer text loses one character per
    ''' pass behind "...", so "Hello" becomes "Hell...", then "Hel...", then "He...". Empty text or
    ''' a width of zero or less gives an empty string.
    ''' </summary>
    Private Function Ridimensiona(ByVal Testo As String, ByRef f As Font, ByVal Pixel As Integer, Optional ByVal AddToFill As Boolean = True) As String

        Dim GG As String

        If Testo = "" Or Pixel <= 0 Then Return ""

        If TextRenderer.MeasureText(Testo, f).Width <= Pixel Then

            GG = Testo

            If AddToFill Then
                Do While TextRenderer.MeasureText(GG, f).Width <= Pixel
                    GG += "_"
                Loop
            End If

        Else

            GG = Strings.Left(Testo, Len(Testo) - 1) + "..."

            ' Stopping at "..." keeps Left from getting a negative length; "..." is returned even
            ' if it is still too wide.
            Do While TextRenderer.MeasureText(GG, f).Width > Pixel And GG <> "..."
                GG = Strings.Left(GG, Len(GG) - 4) + "..."
            Loop

        End If

        Return GG

    End Function

    ''' <summary>
    ''' Gives the mini board a fresh 287 by 287 image and a panel height of 341, clears the tags and
    ''' tooltip, redraws the frame held in picStones.Tag, and sets UltimoZoom to (-1, -1).
    ''' </summary>
    Private Sub RipristinaMiniGoban()
        picFoto.Cursor = Cursors.Default
        picStones.Image = New Bitmap(287, 287)
        fraPartita.Height = 341
        fraPartita.Tag = Nothing
        lblToolTip.Tag = ""

        EliminaToolTip()

        DisegnaMiniGoban(picStones.Tag, -1, -1, True)
        UltimoZoom = New Point(-1, -1)

    End Sub

    ''' <summary>
    ''' Maps a two-letter SGF point, with 'a' as 0, through the orientation in PosN: "S" leaves it
    ''' unchanged, "N" turns it half round, and "E" and "W" turn it a quarter each way. With NN1 18,
    ''' "ab" gives "sr" for N, "ra" for E and "bs" for W. A wrong length, an out-of-range point or
    ''' another PosN gives "".
    ''' </summary>
    Private Function RotazioneSGF(ByVal SGF As String) As String

        Dim X As Integer, Y As Integer

        If Len(SGF) = 2 Then
            X = AscW(Strings.Left(SGF, 1)) - 97
            Y = AscW(Strings.Right(SGF, 1)) - 97
        Else
            X = -1
            Y = -1
        End If

        If X < 0 Or X > NN1 Or Y < 0 Or Y > NN1 Then Return ""

        Select Case PosN

            Case "N"
                Return ChrW(NN1 - X + Asc("a")) + ChrW(NN1 - Y + Asc("a"))

            Case "S"
                Return ChrW(X + Asc("a")) + ChrW(Y + Asc("a"))

            Case "E"
                Return ChrW(NN1 - Y + Asc("a")) + ChrW(X + Asc("a"))

            Case "W"
                Return ChrW(Y + Asc("a")) + ChrW(NN1 - X + Asc("a"))

            Case Else
                Return ""

        End Select

    End Function

    ''' <summary>
    ''' Overwrites the settings file in HomePath with a header line, the language, the check box
    ''' states as True or False, and a [Kifu] section. With On Error Resume Next each failing
    ''' statement is skipped silently, so a file that cannot be created leaves no settings and no
    ''' message.
    ''' </summary>
    Private Sub SaveINI()

        On Error Resume Next

        Dim ff As StreamWriter

        ff = File.CreateText(HomePath + "PhotoKifu.ini")

        With ff

            .WriteLine("[PhotoKifu v" + Versione + " by Luca Ferri & Paolo Gatti]")

            If optIT.Checked Then
                .WriteLine("Language=IT")
            Else
                .WriteLine("Language=EN")
            End If

            .WriteLine("MaximiseOnError=" + Format(chkMassimizza.Checked))
            .WriteLine("SavePK=" + Format(chkPK.Checked))
            .WriteLine("SaveSGF=" + Format(chkSGF.Checked))
            .WriteLine("SaveKifu=" + Format(chkKifu.Checked))
            .WriteLine("ShowCoordinates=" + Format(chkDecorazioni.Checked))
            .WriteLine("ShowElaboration=" + Format(chkMostraFoto.Checked))
            .WriteLine("ShowRectification=" + Format(chkRettifica.Checked))

            .WriteLine(vbCrLf + "[Kifu]")

            ' Index 0 saves cm and index 2 saves px; any other index, including no selection,
            ' saves in.
            Select Case cboLarghezza.SelectedIndex
                Case 0
                    .WriteLine("Unit=cm")
                Case 2
                    .WriteLine("Unit=px")
                Case Else
                    .WriteLine("Unit=in")
            End Select

            ' Val reads the leading number, so "12abc" saves 12 and text with no leading number
            ' saves 0.
            .WriteLine("Width=" + Format(Val(txtLarghezza.Text)))
            .WriteLine("DPI=" + Format(Val(txtDPI.Text)))

            .Flush()
            .Close()

        End With

        On Error GoTo 0

    End Sub

End Class
