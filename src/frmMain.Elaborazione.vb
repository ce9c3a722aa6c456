Imports System.IO
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The processing loop: from the photo sequence to the list of moves. It runs inside
    ''' cmdElabora_Click, keeping the form alive with DoEvents, and ends through FineElaborazione.
    ''' </summary>
    Private Sub Elaborazione()
        Dim Mossa(3) As Point, N As Integer, Suicidio As Point

        If CaricatoPK Then
            ' The loader restored Files, Partita, the list, the grid and the counters. A photo
            ' saved at an anomaly has no moves yet: it is analysed again.
            CaricatoPK = False
            NumeroOK = NumeroAttuale + If(Partita.Quante(NumeroAttuale) = 0 And NumeroAttuale >= NumeroOK, 0, 1)
        Else
            Files = ElencoFoto(Path.GetDirectoryName(txtPrimoFile.Text))
            Numero1 = Array.FindIndex(Files, Function(f) String.Equals(Path.GetFileName(f), Path.GetFileName(txtPrimoFile.Text), StringComparison.OrdinalIgnoreCase))
            Numero2 = Array.FindIndex(Files, Function(f) String.Equals(Path.GetFileName(f), Path.GetFileName(txtUltimoFile.Text), StringComparison.OrdinalIgnoreCase))
            Numero2 = Math.Min(Numero2, 999)

            lstMosse.Rows.Clear()
            DimensionaPartita()
            NxN = -1 : NN1 = -1
            Hoshi = "" : HandicapSGF = "" : BiancheSGF = "" : SpaziaturaHT = False : Anomalia = False : EvitareAMR = False
            Semaforo = 1 : Risposta = R_Nessuna : Mosse = 1 : MossaAttuale = 1 : Foto = 0 : Cronometro = Now
            lblPrimoFile.Enabled = False : txtPrimoFile.Enabled = False
            lblUltimoFile.Enabled = False : txtUltimoFile.Enabled = False
            prbWork.Minimum = Numero1 : prbWork.Maximum = Math.Max(Numero2, Numero1) : prbWork.Value = Numero1 : prbWork.Visible = True
            Numero = Numero1 : NumeroAttuale = Numero1
            InizializzaSliderMosse()

            ' The first photo gives the grid, which the user confirms.
            Text = D("Photo ", -1) & Format(Numero) & ": " & Files(Numero) & " - PhotoKifu by Sample Author & Other Author"
            lblStatus.Text = D("Locating goban position.", -1)
            LoadFoto(Files(Numero))
            If Not H2CercaGoban(True) Then InizializzaGoban()
            InizializzaMiniGoban() : DisegnaMiniGoban(Numero, -1, -1, True)
            Enabler(False, True)
            CalibrazioneManuale(False)
            CalcolaHoshi()
            ColoreMedioGoban()
            Partita.NomeFile(Numero) = Files(Numero)
            NumeroOK = Numero + 1
            cmdElabora.Enabled = True : cmdArresta.Enabled = True
            DisegnaMiniGoban(Numero)
        End If

        Numero = NumeroOK
        Do While Numero <= Numero2
            ' a. Pause and stop.
            If Semaforo = 0 Then
                Status = "Pause" : Numero = NumeroAttuale
                cmdElabora.Enabled = True : Enabler(True, False) : cmdSavePK.Enabled = chkPK.Checked
                Do While Semaforo = 0
                    Application.DoEvents() : Thread.Sleep(Pausa)
                Loop
                ' The list may have been edited during the pause.
                Numero = NumeroAttuale + 1 : Mosse = MossaAttuale + 1
                Enabler(False, False) : Status = "Run" : Continue Do
            End If
            If Semaforo = Rosso Then
                Numero2 = NumeroAttuale : InizializzaSliderMosse()
                Exit Do
            End If

            ' b. The photo the run has reached.
            NumeroAttuale = Numero : MossaAttuale = Mosse : Status = "Run"
            Text = D("Photo ", -1) & Format(Numero) & ": " & Files(Numero) & " - PhotoKifu by Sample Author & Other Author"
            lblStatus.Text = D("Photo ### (out of #T#)", -1).Replace("###", Format(Numero - Numero1 + 1)).Replace("#T#", Format(Numero2 - Numero1 + 1)) &
                " " & D("Looking for player's moves.", -1)
            prbWork.Value = Numero : trbMosse.Value = Math.Min(Math.Max(Numero, trbMosse.Minimum), trbMosse.Maximum)
            Application.DoEvents()

            ' c. The frame starts again from the position of the previous photo.
            PuliziaFotogramma(Numero)
            ' d.
            LoadFoto(Files(Numero)) : Partita.NomeFile(Numero) = Files(Numero)

            ' e. The new stones.
            N = CercaMosse(Mossa)
            Suicidio = Passo
            If N = 1 Then
                MossaOK(Mossa(0))
                If Mossa(0).X >= 0 AndAlso Partita.Stones(Mossa(0).X, Mossa(0).Y, Numero) = 0 Then Suicidio = Mossa(0)
            End If
            ' After the answer the run goes on with the next photo, or analyses this one again.
            If (N <> 1 Or Suicidio <> Passo) AndAlso GestioneAnomalia(N, Mossa, Suicidio) = R_Rianalizza Then Continue Do

            ' f. Redraw and wait. MossaAttuale is the last move of the photo reached.
            MossaAttuale = Mosse - 1
            If chkMostraFoto.Checked Then DisegnaDecorazioniGoban(chkDecorazioni.Checked, True)
            DisegnaMiniGoban(Numero)
            Foto += 1
            Dim Fine As DateTime = Now.AddSeconds(CInt(2 ^ (trbPausa.Value - 1)) / 2)
            Do While Now < Fine And Semaforo = 1
                Application.DoEvents() : Thread.Sleep(Pausa)
            Loop
            Numero += 1
        Loop

        Numero = Numero2
        FineElaborazione()
    End Sub

    ''' <summary>The JPEG files of a folder in natural order (StrCmpLogicalW).</summary>
    Private Function ElencoFoto(ByVal Cartella As String) As String()
        Dim Lista() As String = Array.FindAll(Directory.GetFiles(Cartella), Function(f) f.ToLower.EndsWith(".jpg") Or f.ToLower.EndsWith(".jpeg"))
        Dim t As String
        For i As Integer = 0 To UBound(Lista) - 1
            For ii As Integer = i + 1 To UBound(Lista)
                If StrCmpLogicalW(Lista(i), Lista(ii)) = 1 Then
                    t = Lista(i) : Lista(i) = Lista(ii) : Lista(ii) = t
                End If
            Next ii
        Next i
        Return Lista
    End Function

    ''' <summary>The hoshi: a 3x3 lattice d lines either side of the centre, as InizializzaMiniGoban draws it.</summary>
    Private Sub CalcolaHoshi()
        Dim d As Integer = (NxN * NxN - 12 * NxN + 107) \ 40
        Hoshi = ""
        For x As Integer = -d To d Step d
            For y As Integer = -d To d Step d
                Hoshi &= ChrW(97 + NN1 \ 2 + x) & ChrW(97 + NN1 \ 2 + y)
            Next y
        Next x
    End Sub

    ''' <summary>Empties frame n and gives it the position of frame n - 1.</summary>
    Private Sub PuliziaFotogramma(ByVal n As Integer)
        For i As Integer = 0 To 9
            Partita.Ins(n, i) = Point.Empty
        Next i
        Partita.Quante(n) = 0 : Partita.Precedenti(n) = Mosse - 1
        For x As Integer = 0 To 18
            For y As Integer = 0 To 18
                Partita.Stones(x, y, n) = Partita.Stones(x, y, n - 1)
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Finds the new stones of photo Numero. While a colour has no stone on the board, the stones
    ''' are found here (RicercaPietra cannot score a colour it has never seen); afterwards by
    ''' RicercaPietra. Returns RicercaPietra's code, with Mossa(0..3) the stones in the order of
    ''' the move or of Incrocio(1..4). 1 is one stone of the colour to move.
    ''' </summary>
    Private Function CercaMosse(ByRef Mossa() As Point) As Integer
        Dim Nere As Integer = 0, Bianche As Integer = 0, Jap As Boolean = True
        Dim Nuove As New List(Of Point), Colori As New List(Of Integer)
        Dim PrimaMossa As Boolean = True

        For x As Integer = 0 To NN1
            For y As Integer = 0 To NN1
                If Partita.Stones(x, y, Numero) = 1 Then Nere += 1
                If Partita.Stones(x, y, Numero) = -1 Then Bianche += 1
            Next y
        Next x
        For i As Integer = Numero1 To Numero - 1
            If Partita.Quante(i) <> 0 Then PrimaMossa = False
        Next i

        If Nere > 0 And Bianche > 0 Then
            NMosse = RicercaPietra(PrimaMossa)
            For i As Integer = 0 To 3
                Mossa(i) = Incrocio(i + 1)
            Next i
            Select Case NMosse
                Case 1, 5
                    ' The lone candidate is in slot 1 (White) or 2 (Black).
                    If Incrocio(1).X <> 99 Then Mossa(0) = Incrocio(1) Else Mossa(0) = Incrocio(2)
                Case 2, 3, 4
                    ' Colour to move first, then the other: C1 O1 C2 O2.
                    If ColoreMossa(Mosse) = D("W", -1) Then
                        Mossa(0) = Incrocio(1) : Mossa(1) = Incrocio(2) : Mossa(2) = Incrocio(3) : Mossa(3) = Incrocio(4)
                    Else
                        Mossa(0) = Incrocio(2) : Mossa(1) = Incrocio(1) : Mossa(2) = Incrocio(4) : Mossa(3) = Incrocio(3)
                    End If
                    If NMosse = 3 And Mossa(2).X = 99 Then Mossa(2) = Mossa(3)
                Case 6
                    If Incrocio(1).X <> 99 Then Mossa(0) = Incrocio(1) : Mossa(1) = Incrocio(3) Else Mossa(0) = Incrocio(2) : Mossa(1) = Incrocio(4)
            End Select
            Return NMosse
        End If

        ' An empty point whose ring of edges scores over 2/3 holds a stone: Black when its luma is
        ' clearly below the mean luma of the empty points, White when clearly above (a third of
        ' the way to black or to white); with the luma of the empty board it is no stone.
        Dim Luma(NN1, NN1) As Double, Media As Double = 0, Vuote As Integer = 0
        For x As Integer = 0 To NN1
            For y As Integer = 0 To NN1
                If Partita.Stones(x, y, Numero) = 0 Then
                    Luma(x, y) = AnalizzaIncrocio(x, y)(1)
                    If ValoreHoughQ(x, y) > 2 / 3 Then
                        Nuove.Add(New Point(x, y))
                    Else
                        Media += Luma(x, y) : Vuote += 1
                    End If
                End If
            Next y
            Application.DoEvents()
        Next x
        If Vuote > 0 Then Media /= Vuote
        Dim NuoveNere As Integer = 0
        For Each p As Point In Nuove.ToArray()
            If Luma(p.X, p.Y) < Media * 2 / 3 Then
                Colori.Add(1) : NuoveNere += 1
                If InStr(Hoshi, ChrW(97 + p.X) & ChrW(97 + p.Y)) = 0 Then Jap = False
            ElseIf Luma(p.X, p.Y) > Media + (255 - Media) / 3 Then
                Colori.Add(-1)
            Else
                Nuove.Remove(p)
            End If
        Next

        Dim Handicap As Boolean = False
        If Nuove.Count > 0 And Nere = 0 And Bianche = 0 Then
            ' The first photo with stones.
            Dim NereTrovate As Integer = NuoveNere
            HandicapCheck(NereTrovate, Jap)
            If NereTrovate = 998 Then MossaOK(Passo)
            If NereTrovate > 1 And NereTrovate < 998 Then
                Handicap = True
                For i As Integer = 0 To Nuove.Count - 1
                    If Colori(i) = 1 Then
                        If cboRegole.Text = D("Japanese", -1) Or cboRegole.Text = D("AGA", -1) Then
                            ' Handicap stones are unnumbered rows, as LoadSGF writes them.
                            lstMosse.Rows.Add("", " " + D("B", -1) + ": " + XY2Go(Nuove(i).X, Nuove(i).Y, -1))
                            lstMosse.Rows.Item(lstMosse.Rows.Count - 2).Tag = Numero
                            Partita.Stones(Nuove(i).X, Nuove(i).Y, Numero) = 1
                            HandicapSGF &= "[" & ChrW(97 + Nuove(i).X) & ChrW(97 + Nuove(i).Y) & "]"
                        Else
                            MossaOK(Nuove(i), 1)
                        End If
                    End If
                Next i
                For i As Integer = Nuove.Count - 1 To 0 Step -1
                    If Colori(i) = 1 Then Nuove.RemoveAt(i) : Colori.RemoveAt(i)
                Next i
            End If
        End If

        ' As RicercaPietra: stones of the colour to move first.
        Dim DiTurno As Integer = If(ColoreMossa(Mosse) = D("W", -1), -1, 1)
        Dim C As New List(Of Point), O As New List(Of Point)
        For i As Integer = 0 To Nuove.Count - 1
            If Colori(i) = DiTurno Then C.Add(Nuove(i)) Else O.Add(Nuove(i))
        Next i
        For i As Integer = 0 To 3
            Mossa(i) = New Point(99, 99)
        Next i
        If C.Count > 0 Then Mossa(0) = C(0)
        If O.Count > 0 Then Mossa(1) = O(0)
        If C.Count > 1 Then Mossa(2) = C(1)
        If O.Count > 1 Then Mossa(3) = O(1)
        Incrocio(1) = If(DiTurno = -1, Mossa(0), Mossa(1)) : Incrocio(2) = If(DiTurno = -1, Mossa(1), Mossa(0))
        Incrocio(3) = If(DiTurno = -1, Mossa(2), Mossa(3)) : Incrocio(4) = If(DiTurno = -1, Mossa(3), Mossa(2))
        If Nuove.Count = 0 Then
            ' Handicap stones alone are a whole photo: nothing to ask.
            NMosse = If(Handicap, -1, 0)
        ElseIf Nuove.Count = 1 Then
            NMosse = If(C.Count = 1, 1, 5)
            If NMosse = 5 Then Mossa(0) = O(0)
        ElseIf C.Count = 2 And O.Count = 0 Or O.Count = 2 And C.Count = 0 Then
            NMosse = 6
            If C.Count = 2 Then Mossa(0) = C(0) : Mossa(1) = C(1) Else Mossa(0) = O(0) : Mossa(1) = O(1)
        ElseIf C.Count > 2 Or O.Count > 2 Then
            NMosse = 0
        Else
            NMosse = Nuove.Count
            If NMosse = 3 And Mossa(2).X = 99 Then Mossa(2) = Mossa(3)
        End If
        Return NMosse
    End Function

    ''' <summary>
    ''' Stops at an anomaly, asks through the buttons of tabErrori and carries out the answer.
    ''' Returns the answer; R_Rianalizza means that photo Numero must be analysed again.
    ''' </summary>
    Private Function GestioneAnomalia(ByVal N As Integer, ByVal Mossa() As Point, ByVal Suicidio As Point) As Integer
        Dim Messaggio As String = "", Elenco As String = "", Esistente As Boolean, Salvato As String
        If N = -1 Then Return R_Nessuna

        Anomalia = True : MossePrima = Mosse : Status = "Error"
        For i As Integer = 0 To If(N = 2 Or N = 6, 1, If(N = 3 Or N = 4, N - 1, 0))
            If Mossa(i).X <> 99 Then Elenco &= If(Elenco = "", "", D(" and ", -1)) & XY2Go(Mossa(i).X, Mossa(i).Y)
        Next i
        Select Case N
            Case 0 : Messaggio = D("No moves found.", -1)
            Case 1
                ' A suicide that CheckSuicidio removed: the game is lost by who made it.
                Dim Chi As String = If(ColoreMossa(Mosse - 1) = D("W", -1), D("White", -1), D("Black", -1))
                Messaggio = Chi & D(" made suicide (###), which is not allowed by declared rules." & vbCrLf & "The game should end here, with the defeat of ", -1).Replace("###", XY2Go(Suicidio.X, Suicidio.Y)) & Chi & "."
            Case 2 : Messaggio = D("Two moves found: ", -1) & Elenco
            Case 3 : Messaggio = D("Three moves found: ", -1) & Elenco
            Case 4 : Messaggio = D("Four moves found: ", -1) & Elenco
            Case 5
                If ColoreMossa(Mosse) = D("W", -1) Then
                    Messaggio = D("Black move found (###), but it is White's turn", -1).Replace("###", Elenco)
                Else
                    Messaggio = D("White move found (###), but it is Black's turn", -1).Replace("###", Elenco)
                End If
            Case 6
                If Mossa(0) = Incrocio(1) Then Messaggio = D("Two moves found, both of White: ", -1) & Elenco Else Messaggio = D("Two moves found, both of Black: ", -1) & Elenco
        End Select
        lblSituazione.Text = Messaggio
        If chkPK.Checked Then
            Salvato = SavePK(False, Esistente)
            If Salvato.StartsWith(" ") Then
                lblStatus.Text = D("Abnormal situation. Analysis of the game not saved.", -1)
            ElseIf Esistente Then
                lblStatus.Text = D("Abnormal situation. Game analysis previously saved.", -1)
            Else
                lblStatus.Text = D("Abnormal situation. Analysis up to this position saved.", -1)
            End If
        Else
            lblStatus.Text = D("Abnormal situation.", -1)
        End If

        ' The captions of the answers, with the moves they confirm.
        Dim m1 As String = XY2Go(Mossa(0).X, Mossa(0).Y), m2 As String = XY2Go(Mossa(1).X, Mossa(1).Y)
        Dim m3 As String = XY2Go(Mossa(2).X, Mossa(2).Y), m4 As String = XY2Go(Mossa(3).X, Mossa(3).Y)
        cmdPrimaMossa.Text = D("Confirm only the first move (###) and carry on", -1).Replace("###", m1)
        cmdSecondaMossa.Text = D("Confirm only the second move (###) and carry on", -1).Replace("###", m2)
        cmdMossa1PassoMossa2.Text = D("Confirm both moves, with a pass in-between (###)", -1).Replace("###", m1 & ", " & D("Pass", -1) & ", " & m2)
        cmdMossa2PassoMossa1.Text = D("Confirm both moves, with a pass in-between (###)", -1).Replace("###", m2 & ", " & D("Pass", -1) & ", " & m1)
        cmdPrimaSequenza.Text = D("Confirm the first sequence (###) and carry on", -1).Replace("###", m1 & ", " & m2 & ", " & m3)
        cmdSecondaSequenza.Text = D("Confirm the second sequence (###) and carry on", -1).Replace("###", m3 & ", " & m2 & ", " & m1)
        cmdPrimaSeq4.Text = D("Confirm the first sequence (###) and carry on", -1).Replace("###", m1 & ", " & m2 & ", " & m3 & ", " & m4)
        cmdSecondaSeq4.Text = D("Confirm the second sequence (###) and carry on", -1).Replace("###", m1 & ", " & m4 & ", " & m3 & ", " & m2)
        cmdTerzaSeq4.Text = D("Confirm the third sequence (###) and carry on", -1).Replace("###", m3 & ", " & m2 & ", " & m1 & ", " & m4)
        cmdQuartaSeq4.Text = D("Confirm the fourth sequence (###) and carry on", -1).Replace("###", m3 & ", " & m4 & ", " & m1 & ", " & m2)
        cmdPasso.Text = If(ColoreMossa(Mosse) = D("W", -1), D("White", -1), D("Black", -1)) & D(" passed", -1)

        If chkMassimizza.Checked Then MassimizzaForm()
        cmdElabora.ImageKey = "cmdPlay.png"
        ' The answers, disabled since the calibration, are enabled with the editing.
        Enabler(True, True)
        BottoniErrore(N = 0, N = 2 Or N = 6, N = 2 Or N = 6, N = 3, N = 4, N = 5, N = 6, True)

        Risposta = R_Nessuna
        Do While Risposta = R_Nessuna And Semaforo <> Rosso
            Application.DoEvents() : Thread.Sleep(Pausa)
        Loop

        Dim Risultato As Integer = Risposta
        Select Case Risposta
            Case R_Passo : MossaOK(Passo)
            Case R_PrimaMossa : MossaOK(Mossa(0))
            Case R_SecondaMossa : MossaOK(Mossa(1))
            Case R_DueMosse : MossaOK(Mossa(0)) : MossaOK(Mossa(1))
            Case R_PrimaSequenza : MossaOK(Mossa(0)) : MossaOK(Mossa(1)) : MossaOK(Mossa(2))
            Case R_SecondaSequenza : MossaOK(Mossa(2)) : MossaOK(Mossa(1)) : MossaOK(Mossa(0))
            Case R_PrimaSeq4 : MossaOK(Mossa(0)) : MossaOK(Mossa(1)) : MossaOK(Mossa(2)) : MossaOK(Mossa(3))
            Case R_SecondaSeq4 : MossaOK(Mossa(0)) : MossaOK(Mossa(3)) : MossaOK(Mossa(2)) : MossaOK(Mossa(1))
            Case R_TerzaSeq4 : MossaOK(Mossa(2)) : MossaOK(Mossa(1)) : MossaOK(Mossa(0)) : MossaOK(Mossa(3))
            Case R_QuartaSeq4 : MossaOK(Mossa(2)) : MossaOK(Mossa(3)) : MossaOK(Mossa(0)) : MossaOK(Mossa(1))
            Case R_PassoMossa : MossaOK(Passo) : MossaOK(Mossa(0))
            Case R_Mossa1PassoMossa2 : MossaOK(Mossa(0)) : MossaOK(Passo) : MossaOK(Mossa(1))
            Case R_Mossa2PassoMossa1 : MossaOK(Mossa(1)) : MossaOK(Passo) : MossaOK(Mossa(0))
            Case R_Scarta
                ' No move: the grid and FotoBN go back to the last good photo.
                AnnullaFoto()
                For x As Integer = 0 To 1
                    For y As Integer = 0 To 1
                        Partita.Vertici(x, y, Numero) = Partita.Vertici(x, y, Numero - 1)
                        Goban(x * NN1, y * NN1) = Partita.Vertici(x, y, Numero)
                    Next y
                Next x
                CalcolaGriglia(True)
                FotoBN = FotoBNOld
            Case R_Ricalibra, R_Rianalizza
                If Risposta = R_Ricalibra Then
                    Enabler(False, True)
                    CalibrazioneManuale(True)
                    fraPartita.Tag = Nothing
                End If
                AnnullaFoto()
                Risultato = R_Rianalizza
            Case R_Elabora
                ' Play: the list edits may have settled the anomaly; otherwise the photo is
                ' analysed again.
                If Anomalia Then AnnullaFoto() : Risultato = R_Rianalizza
        End Select

        BottoniErrore(False, False, False, False, False, False, False, False)
        tmrLabel.Enabled = False
        DeMassimizzaForm()
        Anomalia = False : Status = "Run"
        Enabler(False, False)
        cmdSavePK.Enabled = False
        cmdElabora.ImageKey = "cmdPause.png"
        Return Risultato
    End Function

    ''' <summary>Undoes the rows and the frame of photo Numero.</summary>
    Private Sub AnnullaFoto()
        For i As Integer = lstMosse.Rows.Count - 2 To 0 Step -1
            If lstMosse.Rows(i).Tag = Numero Then lstMosse.Rows.RemoveAt(i)
        Next i
        Mosse = MossaAttuale
        PuliziaFotogramma(Numero)
    End Sub
End Class
