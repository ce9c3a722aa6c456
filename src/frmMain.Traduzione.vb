' Re-captions the form when the language index changes, drives the hover label over the photo,
' reads SGF field values and settings lines, and scores grid vertices on the rectified edge image.
' Traduzione finds fragments of the current captions by calling D with the previous language, then
' rebuilds them with the new one. It also fills chkSGF through WriteTo. ToolTipFoto turns a board
' point into a label through XY2Go and highlights the matching rows of lstMosse. The shared board
' size NxN, its last index NN1 and the column letters in Coord drive every coordinate conversion
' and range check here.
Imports System.IO
Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function StripC(ByVal riga As String) As String
        '
        ' Rimozione degli elementi [C[]] in un commento
        '

        Dim NuovaRiga As String = riga
        Dim i As Integer, Chiusa As Integer

        ' Finds the first "C[" not preceded by "P", so PC[ is left alone, and removes from the "C"
        ' through the next "]", or to the end when no "]" follows. Only the first match is removed,
        ' and a "C[" at the very start of the line is never examined. For example, "B[dd]C[ok]"
        ' becomes "B[dd]".
        For i = 1 To Len(riga) - 3
            ' UCase makes a lower-case "c[" match too, and the three-character test at i rules out
            ' "PC[" whatever its case. The loop stops at Len - 3, so a "C[" whose bracket is the
            ' last character is not examined.
            If UCase(Mid(riga, i, 3)) <> "PC[" And UCase(Mid(riga, i + 1, 2)) = "C[" Then
                Chiusa = InStr(i + 1, riga, "]")
                ' Left(riga, i) keeps the character before the "C", and Right keeps what follows
                ' the "]"; for "xC[ab]y", i = 1 and Chiusa = 6, giving "x" & "y" = "xy".
                NuovaRiga = Strings.Left(riga, i) & If(Chiusa > 0, Strings.Right(riga, Len(riga) - Chiusa), "")
                Exit For
            End If
        Next

        Return NuovaRiga
    End Function

    ''' <summary>
    ''' Elapsed ticks since Cronometro are 100 ns each, so dividing by 10000 gives milliseconds and
    ''' N averages over N repetitions: 2,500,000 ticks with N = 5 show "50.0 ms.".
    ''' </summary>
    Private Sub TempoParziale(ByVal Testo As String, Optional ByVal N As Integer = 1)
        Dim TW As TextWriter
        Dim ms As String = Testo + Format(Now.Subtract(Cronometro).Ticks / (10000 * N), "0.0") + " ms."
        fraInformazioni.Text = ms

        ' HomePath is concatenated directly, so it must end with a backslash, and its temp folder
        ' must already exist; the file is created on the first call and appended to afterwards.
        If File.Exists(HomePath & "temp\TempoParziale.txt") Then
            TW = File.AppendText(HomePath & "temp\TempoParziale.txt")
        Else
            TW = File.CreateText(HomePath & "temp\TempoParziale.txt")
        End If

        TW.WriteLine(ms)
        TW.Flush()
        TW.Close()
    End Sub

    ''' <summary>
    ''' P is in grid units; rounding picks the nearest intersection, and nothing is recomputed while
    ''' cmdConferma is visible.
    ''' </summary>
    Private Sub ToolTipFoto(ByVal P As PointF)
        Dim Pi As Point
        Dim np As String
        Dim x As Integer
        Dim a As String

        If Not (cmdConferma.Visible) Then
            Pi = Point.Round(P)
            If Pi.X < 0 Or Pi.X > NN1 Or Pi.Y < 0 Or Pi.Y > NN1 Then
                lblToolTip.Text = D("Outside", -1)
            Else
                a = XY2Go(Pi.X, Pi.Y)
                If Len(a) >= 4 Then
                    lblToolTip.Text = ""
                ElseIf a <> "" And Strings.Left(lblToolTip.Text, Len(a)) <> a Then
                    np = ""
                    ' The last row of lstMosse is never examined. A row matches when its move text
                    ' ends with the coordinate label.
                    For x = 0 To lstMosse.Rows.Count - 2
                        If Strings.Right(CStr(lstMosse(1, x).Value), Len(a)) = a Then
                            ' An empty move number marks a stone placed before play: it is
                            ' described as handicap when BiancheSGF is empty, otherwise as initial
                            ' position.
                            If Trim(lstMosse(0, x).Value) = "" Then
                                If BiancheSGF = "" Then
                                    np &= LCase(D("Handicap", -1)) & ControlChars.CrLf
                                Else
                                    np &= D("initial position", -1) & ControlChars.CrLf
                                End If
                            Else
                                np &= LCase(D("Move", -1)) & " " & Trim(lstMosse(0, x).Value) & ControlChars.CrLf
                            End If

                            ' Rows whose move cell is red keep their colours both when highlighted
                            ' and when restored.
                            If lstMosse(1, x).Style.BackColor <> Color.Red Then
                                lstMosse(0, x).Style.BackColor = SystemColors.Highlight
                                lstMosse(0, x).Style.ForeColor = SystemColors.ControlText
                                lstMosse(1, x).Style.BackColor = SystemColors.Highlight
                                lstMosse(1, x).Style.ForeColor = SystemColors.ControlText
                            End If
                        ElseIf lstMosse(1, x).Style.BackColor <> Color.Red Then
                            lstMosse(0, x).Style.BackColor = lstMosse.DefaultCellStyle.BackColor
                            lstMosse(0, x).Style.ForeColor = SystemColors.ControlText
                            lstMosse(1, x).Style.BackColor = ColoreEvidenziazione(x)
                            lstMosse(1, x).Style.ForeColor = SystemColors.ControlText
                        End If
                    Next

                    ' Each appended line ends with CrLf, so the last one is cut off: a = "D4" and
                    ' np = "move 12" & CrLf yield "D4" & CrLf & "move 12".
                    If np <> "" Then a &= ControlChars.CrLf & Strings.Left(np, Len(np) - Len(ControlChars.CrLf))

                    lblToolTip.Text = a
                End If
            End If
        End If

        If lblToolTip.Text <> "" Then
            If lblToolTip.Visible = False Then lblToolTip.Visible = True
        Else
            EliminaToolTip()
        End If

        ' Lets the label repaint at once while the mouse is still moving.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' LinguaPrecedente must be the language the current captions were built with, because several
    ''' captions and grid cells are matched against D(..., LinguaPrecedente) before being replaced.
    ''' </summary>
    Private Sub Traduzione(ByVal Lingua As Integer, ByVal LinguaPrecedente As Integer)
        Dim i As Integer
        Dim LarCur As Integer

        dlgBrowser.Title = "PhotoKifu - " & D("Open file", Lingua)

        cmdPosizioneNero.Text = D("Select with the mouse or arrow keys the point of view from which SGF file and/or kifu of the game will be created.", Lingua)
        ' A caption starting with "Px: " is left as it is; otherwise the optional suffixes are
        ' re-added only when their previous-language form is found in the current text.
        If Not (cmdConferma.Text.StartsWith("Px: ")) Then
            Dim ts As String = D("&Verify alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys.", Lingua)
            If InStr(cmdConferma.Text, D("<Esc> to change the grid (at the moment: ", LinguaPrecedente)) > 0 Then
                ts &= " " & D("<Esc> to change the grid (at the moment: ", Lingua) & Format(NxN) & "x" & Format(NxN)
            End If
            If InStr(cmdConferma.Text, D(", computed spacing).", LinguaPrecedente)) > 0 Then
                ts &= D(", computed spacing).", Lingua)
            End If
            If InStr(cmdConferma.Text, D(", projective spacing).", LinguaPrecedente)) > 0 Then
                ts &= D(", projective spacing).", Lingua)
            End If
            If InStr(cmdConferma.Text, D("<Esc> to restore the grid.", LinguaPrecedente)) > 0 Then
                ts &= ControlChars.CrLf & D("<Esc> to restore the grid.", Lingua)
            End If
            cmdConferma.Text = ts
        End If

        tipInfo.SetToolTip(cmdSX, D("Previous photo", Lingua))
        tipInfo.SetToolTip(cmd0, D("Currently analysed photo (###)", Lingua).Replace("###", Format(Numero)))
        tipInfo.SetToolTip(cmdDX, D("Next photo", Lingua))

        tabOpzioni.Text = D("Game options", Lingua)
        lblPrimoFile.Text = D("&First file (double click for searching or drag&&drop):", Lingua)
        lblUltimoFile.Text = D("&Last file (double click for searching or drag&&drop):", Lingua)
        chkPK.Text = D("Save game &analysis", Lingua)
        ' WriteTo calls D with -1 rather than Lingua, so this caption follows whatever language D
        ' resolves for -1.
        chkSGF.Text = WriteTo()
        chkKifu.Text = D("Create &kifu", Lingua)
        lblLarghezza.Text = D("&Width:", Lingua)
        ' Items.Clear drops the selection, so the index is saved and restored; the three units are
        ' re-added in the same order, keeping the index valid.
        LarCur = cboLarghezza.SelectedIndex
        cboLarghezza.Items.Clear()
        cboLarghezza.Items.Add(D("cm", Lingua))
        cboLarghezza.Items.Add(D("in", Lingua))
        cboLarghezza.Items.Add(D("pixel", Lingua))
        cboLarghezza.SelectedIndex = LarCur
        lblDPI.Text = D("DP&I:", Lingua)

        tabPhotoKifu.Text = D("PhotoKifu options", Lingua)
        chkMassimizza.Text = D("Automatically maximise/demaximise the main window", Lingua)
        fraLingua.Text = D("Language", Lingua)
        ' The current caption is passed through DKey with the previous language, and the result
        ' goes to D with the new one.
        fraVisualizzazione.Text = D(DKey(fraVisualizzazione.Text, LinguaPrecedente), Lingua)
        chkMostraFoto.Text = D("Show pictures during processing", Lingua)
        chkDecorazioni.Text = D("Always show coordinates and recognized stones", Lingua)
        chkRettifica.Text = D("Show rectified pictures", Lingua)
        cmdSavePK.Text = D("Save analysis now", Lingua)
        ' The slider value v gives 2^(v-1)/2 seconds: v = 1 shows 0.5, v = 2 shows 1 (hence the
        ' singular wording), v = 3 shows 2.
        lblPausa.Text = D("Pause between pictures: ", Lingua) & Format(CInt(2 ^ (trbPausa.Value - 1)) / 2)
        If trbPausa.Value = 2 Then
            lblPausa.Text &= D(" second.", Lingua)
        Else
            lblPausa.Text &= D(" seconds.", Lingua)
        End If

        tabErrori.Text = D("Abnormal situations management", Lingua)
        cmdIgnora.Text = D("Ignore photo (it could be a duplicate of the previous one)", Lingua)
        cmdDueMosse.Text = D("Confirm both moves and carry on", Lingua)
        cmdPassoMossa.Text = D("Confirm move, preceded by Pass", Lingua)
        cmdScarta.Text = D("Discard photo", Lingua)
        cmdRicalibra.Text = D("Realign the grid on the goban and reanalyse photo", Lingua)
        cmdRianalizza.Text = D("Reanalyse photo", Lingua)

        tipInfo.SetToolTip(cmdElabora, D("Start/pause processing", Lingua))
        tipInfo.SetToolTip(cmdArresta, D("Terminate processing", Lingua))

        fraInformazioni.Text = D("&Game details", Lingua)
        lblBianco.Text = D("White", Lingua) & ":"
        lblTeamBianco.Text = D("Team:", Lingua)
        lblNero.Text = D("Black", Lingua) & ":"
        lblTeamNero.Text = D("Team:", Lingua)
        lblKomi.Text = D("Komi:", Lingua)
        lblHandicap.Text = D("Handicap", Lingua) & ":"
        lblRegole.Text = D("Rules:", Lingua)
        lblTempo.Text = D("Main time (seconds):", Lingua)
        lblByoyomi.Text = D("Byo-yomi:", Lingua)
        lblEsito.Text = D("Result:", Lingua)
        lblLuogo.Text = D("Place:", Lingua)
        lblData.Text = D("Date (yyyy-mm-dd):", Lingua)
        lblEvento.Text = Trim(D("Event: ", Lingua))
        lblTurno.Text = D("Round:", Lingua)
        lblTitolo.Text = D("Game name:", Lingua)
        lstMosse.Columns(0).HeaderText = D("  N.", Lingua)
        lstMosse.Columns(1).HeaderText = D("Move", Lingua) : lstMosse.Invalidate()

        tipInfo.SetToolTip(cmdAggiungi, D("Load SGF file", Lingua))
        tipInfo.SetToolTip(cmdTogli, D("Remove selected row", Lingua))
        tipInfo.SetToolTip(cmdInfo, D("About PhotoKifu", Lingua))
        tipInfo.SetToolTip(cmdCreate, D("Create SGF file and/or kifu", Lingua))
        tipInfo.SetToolTip(cmdExit, D("Exit PhotoKifu", Lingua))

        lblStatus.Text = D(DKey(lblStatus.Text, LinguaPrecedente), Lingua)
        ' LarCur is reused to hold the rules index; the selection is restored only when the
        ' current text was found among the old items.
        Dim j As Integer = IndiceElemento(cboRegole, cboRegole.Text)
        LarCur = j
        cboRegole.Items.Clear()
        cboRegole.Items.Add(D("AGA", Lingua))
        cboRegole.Items.Add(D("Chinese", Lingua))
        cboRegole.Items.Add(D("Japanese", Lingua))
        cboRegole.Items.Add(D("GOE", Lingua))
        cboRegole.Items.Add(D("NZ", Lingua))
        If j >= 0 Then
            cboRegole.SelectedIndex = LarCur
        End If

        Dim Esito As Integer = IndiceElemento(cboEsito, cboEsito.Text)
        LarCur = Esito
        cboEsito.Items.Clear()
        cboEsito.Items.Add(D("W+", Lingua))
        cboEsito.Items.Add(D("W+F", Lingua))
        cboEsito.Items.Add(D("W+Forfeit", Lingua))
        cboEsito.Items.Add(D("W+R", Lingua))
        cboEsito.Items.Add(D("W+Resign", Lingua))
        cboEsito.Items.Add(D("W+T", Lingua))
        cboEsito.Items.Add(D("W+Time", Lingua))
        cboEsito.Items.Add(D("B+", Lingua))
        cboEsito.Items.Add(D("B+F", Lingua))
        cboEsito.Items.Add(D("B+Forfeit", Lingua))
        cboEsito.Items.Add(D("B+R", Lingua))
        cboEsito.Items.Add(D("B+Resign", Lingua))
        cboEsito.Items.Add(D("B+T", Lingua))
        cboEsito.Items.Add(D("B+Time", Lingua))
        cboEsito.Items.Add(D("0", Lingua))
        cboEsito.Items.Add(D("Draw", Lingua))
        cboEsito.Items.Add(D("Void", Lingua))
        cboEsito.Items.Add(D("?", Lingua))
        ' A result typed freely, not one of the listed items, keeps its text; only a leading
        ' letter equal to the previous "W" or "B" is swapped, so X+2.5 with X = D("W",
        ' LinguaPrecedente) becomes D("W", Lingua) & "+2.5".
        If Esito >= 0 Then
            cboEsito.SelectedIndex = LarCur
        Else
            Select Case Strings.Left(cboEsito.Text, 1)
                Case D("W", LinguaPrecedente)
                    cboEsito.Text = D("W", Lingua) & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1)
                Case D("B", LinguaPrecedente)
                    cboEsito.Text = D("B", Lingua) & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1)
            End Select
        End If

        ' Move cells hold a space, a colour letter, then the rest; the letter at position 2 is
        ' swapped, and a trailing pass word in the old language is replaced with the new one.
        For i = 0 To lstMosse.Rows.Count - 1
            Select Case Mid(CStr(lstMosse(1, i).Value), 2, 1)
                Case D("W", LinguaPrecedente)
                    lstMosse(1, i).Value = " " & D("W", Lingua) & Strings.Right(CStr(lstMosse(1, i).Value), Len(lstMosse(1, i).Value) - 2)
                Case D("B", LinguaPrecedente)
                    lstMosse(1, i).Value = " " & D("B", Lingua) & Strings.Right(CStr(lstMosse(1, i).Value), Len(lstMosse(1, i).Value) - 2)
            End Select
            If Strings.Right(lstMosse(1, i).Value, Len(D("Pass", LinguaPrecedente))) = D("Pass", LinguaPrecedente) Then
                lstMosse(1, i).Value = Strings.Left(lstMosse(1, i).Value, Len(CStr(lstMosse(1, i).Value)) - Len(D("Pass", LinguaPrecedente))) & D("Pass", Lingua)
            End If
        Next i

        ' Only indexes 1 to 9 of PKNMossa are filled here.
        PKNMossa(1) = D("First move", Lingua)
        PKNMossa(2) = D("Second move", Lingua)
        PKNMossa(3) = D("Third move", Lingua)
        PKNMossa(4) = D("Fourth move", Lingua)
        PKNMossa(5) = D("Fifth move", Lingua)
        PKNMossa(6) = D("Sixth move", Lingua)
        PKNMossa(7) = D("Seventh move", Lingua)
        PKNMossa(8) = D("Eighth move", Lingua)
        PKNMossa(9) = D("Ninth move", Lingua)
    End Sub

    ''' <summary>
    ''' i is the 1-based position just after the opening bracket. A single field returns the trimmed
    ''' text up to the next "]", so "KM[6.5]" with i = 4 gives "6.5", and a missing "]" gives "".
    ''' </summary>
    Private Function ValoreCampoSGF(ByVal SGF As String, ByVal i As Integer, Optional ByVal AB As Boolean = False) As String
        Dim iFine As Integer
        Dim esito As String

        ' Ricerca del campo per AB (che puo' essere multiplo)
        If AB Then
            Dim j As Integer

            ' Each AB value is assumed to be two characters in brackets: j starts on the "[",
            ' steps 4 past each "[xx]" and skips a repeated "AB". For "AB[dd]AB[pp]" with i = 4, j
            ' goes 3, 7, 9, 13, and Mid(SGF, 3, 10) minus "AB" is "[dd][pp]".
            j = i - 1
            Do While Mid(SGF, j + 3, 1) = "]"
                j = j + 4
                If Mid(SGF, j, 2) = "AB" Then j = j + 2
            Loop
            If j > i - 1 Then
                esito = Trim(Mid(SGF, i - 1, j - i + 1).Replace("AB", ""))
            Else
                esito = ""
            End If
        Else
            ' Tutti gli altri campi (che sono singoli)
            iFine = InStr(i, SGF, "]")
            If iFine > 0 Then
                esito = Trim(Mid(SGF, i, iFine - i))
            Else
                esito = ""
            End If
        End If

        Return esito
    End Function

    ''' <summary>
    ''' The expected vertex of cell (x, y) is at ((x + 1) * DP, (y + 1) * DP) on CannyQ, which is
    ''' built by CalcolaRettificazione on first use. CannyQ must extend 34 pixels past that point in
    ''' each direction, since centres shift up to 10 and the scan reaches 24 further.
    ''' </summary>
    Private Function ValoreHoughQ(ByVal x As Integer, ByVal y As Integer) As Double
        Dim a As Double
        Dim k As Integer
        Dim count As Integer
        Dim l As Integer
        Dim Xc As Integer
        Dim X1, Y1 As Integer
        Dim X2, Y2 As Integer
        Dim i, j As Integer
        Dim i1, j1 As Integer
        Dim d2 As Point
        Dim Valori(21, 21) As Integer

        '
        ' Determina il vertice della griglia per la rettificata Q piu vicino al punto (x, y)
        ' esprimendolo in coordinate RettG
        '

        Xc = (x + 1) * DP
        X1 = 10 - Xc
        l = (y + 1) * DP
        Y1 = 10 - l
        k = 0
        If IsNothing(CannyQ) Then CalcolaRettificazione(True)
        ' Candidate centres span 10 pixels each way from the expected vertex. Adding X1/Y1 maps
        ' them to 0..20 in Valori, which must hold 21 values.
        For j1 = l - 10 To l + 10
            For i1 = Xc - 10 To Xc + 10
                For Y2 = j1 - 23 - 1 To j1 + 23 + 1
                    For X2 = i1 - 23 - 1 To i1 + 23 + 1
                        ' count is the squared distance minus 441, so 0..184 keeps edge pixels
                        ' whose squared distance lies between 441 and 625, a ring of radius 21 to
                        ' 25: (21, 0) and (25, 0) count, (24, 8) at 640 does not.
                        count = (X2 - i1) * (X2 - i1) + (Y2 - j1) * (Y2 - j1) - 441
                        If count >= 0 And count <= 184 Then
                            If CannyQ.Data(Y2, X2, 0) <> 0 Then
                                If ((X2 + Y2) And 1) = 0 Then Valori(i1 + X1, j1 + Y1) += 1  ' Conta un punto solo se √... col + rig pari
                            End If
                        End If
                    Next
                Next
            Next
        Next
        ' Index 21 is never filled and stays zero. The strict comparison keeps the first maximum
        ' found on ties, and a map with no edge pixels returns 0.
        For j = 0 To 21
            For i = 0 To 21
                If Valori(i, j) > k Then
                    k = Valori(i, j)
                    d2 = New Point(i - X1, j - Y1)
                End If
            Next
        Next

        ' The best vote count is divided by 46, so a centre with 23 votes scores 0.5.
        a = k / 46

        Return a
    End Function

    ''' <summary>
    ''' Returns 0 to 3 for the corners Goban(0,0), (NN1,0), (NN1,NN1) and (0,NN1) in that order,
    ''' choosing the smallest Modulo value; ties go to the lower index.
    ''' </summary>
    Private Function VerticeVicino(ByVal P As PointF) As Integer
        Dim d(3) As Double
        Dim imin As Integer
        Dim i As Integer

        d(0) = Modulo(P, Goban(0, 0))
        d(1) = Modulo(P, Goban(NN1, 0))
        d(2) = Modulo(P, Goban(NN1, NN1))
        d(3) = Modulo(P, Goban(0, NN1))
        imin = 0

        For i = 1 To 3
            If d(i) < d(imin) Then imin = i
        Next

        Return imin
    End Function

    ''' <summary>
    ''' IniOK is only ever set to False, never back to True, so a caller can pass one flag through
    ''' many reads and check it once. Integer.MinValue as min or max means no bound on that side.
    ''' </summary>
    Private Function VRead(ByVal line As String, ByVal head As String, ByVal def As Object, ByRef IniOK As Boolean, Optional ByVal min As Integer = Integer.MinValue, Optional ByVal max As Integer = Integer.MinValue) As Object
        Dim a As Object

        ' An integer line must be shorter than head plus 10 characters.
        If TypeOf def Is Integer Then
            ' Legge un valore ad un intero
            If Strings.Left(line, Len(head)) = head And Len(line) > Len(head) And Len(line) < (Len(head) + 10) AndAlso IsNumeric(Strings.Right(line, Len(line) - Len(head))) Then
                ' La linea in formato corretto appartiene al record giusto
                a = CInt(Strings.Right(line, Len(line) - Len(head)))
                ' With head "Pausa=", min 1 and max 5, "Pausa=3" returns 3, while "Pausa=9"
                ' returns def and clears IniOK; CInt rounds a numeric text such as "3.7" to 4.
                If min > Integer.MinValue And CInt(a) < min Then
                    ' Il valore e under mininmo
                    a = def
                    IniOK = False
                End If
                If max > Integer.MinValue And CInt(a) > max Then
                    ' Il valore e over massimo
                    a = def
                    IniOK = False
                End If
            Else
                ' La linea e illeggibile
                a = def
                IniOK = False
            End If
        ElseIf TypeOf def Is Boolean Then
            ' Legge un valore a un booleano
            Select Case line
                ' The comparison is exact and case-sensitive, so "true" or trailing spaces fall to
                ' def.
                Case head & "True"
                    ' La linea in formato corretto appartiene al record giusto
                    a = True
                Case head & "False"
                    ' La linea in formato corretto appartiene al record giusto
                    a = False
                Case Else
                    ' La linea e illeggibile
                    a = def
                    IniOK = False
            End Select
        ElseIf Strings.Left(line, Len(head)) = head And TypeOf def Is String Then
            ' Legge un valore a una stringa
            a = Strings.Right(line, Len(line) - Len(head))
        Else
            ' La linea e illeggibile
            a = def
            IniOK = False
        End If

        Return a
    End Function

    Private Function WriteTo() As String
        ' The directory of the details file name gets a trailing backslash before being quoted in
        ' the caption.
        Dim a As String = Path.GetDirectoryName(NomeFileDaDettagli())

        If Not (a.EndsWith("\")) Then a &= "\"
        a = D("Save &SGF file (in ", -1) & """" & a & """)"
        ' With L the prefix length, Left(a, L + 4) keeps the quote and three more characters, such
        ' as a drive root, and c is the number of tail characters kept after " ... ". It shrinks
        ' by one until the text fits the check box width minus 32 pixels, or c reaches 0.
        Dim c As Integer = Len(a) - Len(D("Save &SGF file (in ", -1)) - 5
        Do While TextRenderer.MeasureText(a, chkSGF.Font).Width > chkSGF.Width - 32 And c > 0
            a = Strings.Left(a, Len(D("Save &SGF file (in ", -1)) + 4) & " ... " & Strings.Right(a, c)
            c -= 1
        Loop
        ' Whenever a backslash occurs from position L + 5 on, the text between those first four
        ' characters and that backslash becomes " ...", so the visible tail begins at a folder
        ' separator.
        If InStr(Len(D("Save &SGF file (in ", -1)) + 5, a, "\") > 0 Then a = Strings.Left(a, Len(D("Save &SGF file (in ", -1)) + 4) & " ..." & Strings.Right(a, Len(a) - InStr(Len(D("Save &SGF file (in ", -1)) + 5, a, "\") + 1)

        Return a
    End Function

    Private Function XY2Go(ByVal X As Integer, ByVal Y As Integer, Optional ByVal m As Integer = -1) As String
        Dim a As String

        ' (-1, -1) means a pass, any other point off the board gives "?", and a board point takes
        ' its column letter from Coord (X = 0 is the first letter) and its row number as NxN - Y:
        ' on 19x19, Y = 15 gives row 4.
        If X = -1 And Y = -1 Then
            a = D("Pass", -1)
        ElseIf X < 0 Or X > NN1 Or Y < 0 Or Y > NN1 Then
            a = "?"
        Else
            a = Mid(Coord, X + 1, 1) & Format(NxN - Y)
        End If

        ' A non-negative m prefixes the text from ColoreMossa(m) followed by ": ".
        If m >= 0 Then a = ColoreMossa(m) & ": " & a

        Return a
    End Function

    ' Seleziona tutto il contenuto all'ingresso
    Private Sub cboEsito_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEsito.Enter
        cboEsito.SelectAll()
    End Sub

    ' Limita gli ingressi a cboEsito
    Private Sub cboEsito_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboEsito.KeyPress
        ' Brackets are dropped because a "]" inside the text would end the SGF value early, as
        ' ValoreCampoSGF reads only up to the first "]"; a comma becomes a dot, so "B+2,5" is
        ' entered as "B+2.5".
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = Chr(0)
        If e.KeyChar = "," Then e.KeyChar = "."
    End Sub

End Class
