' Writes the analysis of a photographed game to disk in two text forms, and holds helpers for
' board geometry, sorting and thresholding. SavePK builds the whole .pk text in memory before it
' chooses a file: a header, the form fields, a spacing table, then for each photo its moves,
' vertices and a drawn board. Because the text exists first, it can be compared with earlier files
' for the same photo count, and an identical file can be reused. SaveSGF streams the form fields,
' setup stones and move list into a new .sgf file. The SpaziHT table that ShiftGoban fills is the
' one SavePK prints, and SetHandicap and SaveSGF share the rule that list index k stands for
' handicap k + 1.
Imports System.IO
Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Salva sotto forma di file di testo l'analisi della partita organizzata in una struttura dati
    ''' </summary>
    ''' <returns>Il nome utilizzato per il salvataggio o il messaggio di errore</returns>
    ''' <remarks></remarks>
    Private Function SavePK(ChiediConferma As Boolean, ByRef Esistente As Boolean) As String
        ' Returns either the chosen .pk path or, when the user cancels or an I/O step fails, a
        ' message text. Esistente tells the caller whether an identical earlier file was reused
        ' instead of written. With ChiediConferma False no dialog appears, and a clash with the
        ' default name is sent to NomeFileNuovo.
        Dim NomeFile As String, Testo As String, ListaFile() As String
        Dim i As Integer, ii As Integer, iii As Integer, Stringa As String
        Dim Trovato As Boolean
        Dim PosizIniziale As String
        Dim FileOut As System.IO.TextWriter
        Dim FileIn As System.IO.TextReader

        Testo = ""
        ' PosN holds "S" only while Lista2SGF runs and gets its previous value back right after,
        ' so the caller sees it unchanged; PosizIniziale is then reused as a scratch string.
        PosizIniziale = PosN
        PosN = "S"
        Lista2SGF()
        PosN = PosizIniziale
        Esistente = False
        ' The default name is the details name plus " [", the D("Photo ", -1) text, Numero as
        ' three digits and "].pk"; Numero = 7 gives the digits 007 just before "].pk".
        If File.Exists(NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000") & "].pk") Then
            ' si decide se sovrascrivere il file già esistente (Yes), crearne uno nuovo (No) o annullare (Cancel)
            If ChiediConferma Then
                ' Or-ing AbortRetryIgnore (2) with OkCancel (1) gives 3, the Yes/No/Cancel button
                ' set, so the three Case branches match the buttons; closing the box counts as
                ' Cancel.
                Select Case MsgBox(D("The analysis of this game up to this position was previously saved in the file ", -1) & Chr(34) & NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000") & "].pk" & Chr(34) & String.Concat(".", vbCrLf, vbCrLf, D("Press <Yes> to overwrite it, <No> to save it with another name, <Cancel> to cancel.", -1)), MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, D("PhotoKifu - Elaboration", -1))
                    Case Is = MsgBoxResult.Yes
                        NomeFile = NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000") & "].pk"
                    Case Is = MsgBoxResult.No
                        NomeFile = NomeFileNuovo(NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000"), ".pk")
                    Case Else
                        On Error GoTo 0
                        SavePK = D(" Game analysis saving was cancelled by user.", -1)
                        Exit Function
                End Select
            Else
                NomeFile = NomeFileNuovo(NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000"), ".pk")
            End If
        Else
            NomeFile = NomeFileDaDettagli() & " [" & D("Photo ", -1) & Format(Numero, "000") & "].pk"
        End If
        ' The version line records the language option as the suffix -IT or -EN.
        If optIT.Checked Then
            Testo = Testo & D("PK version .....: ", -1) & Versione & "-IT" & vbCrLf
        Else
            Testo = Testo & D("PK version .....: ", -1) & Versione & "-EN" & vbCrLf
        End If
        Testo = Testo & D("First file .....: ", -1) & Path.GetFileName(txtPrimoFile.Text) & vbCrLf
        Testo = Testo & D("Last file ......: ", -1) & Path.GetFileName(txtUltimoFile.Text) & vbCrLf
        Testo = Testo & D("Processed photos: ", -1) & Format(Numero) & vbCrLf
        Testo = Testo & D("First photo ....: ", -1) & Format(NumeroOK) & vbCrLf
        Testo = Testo & D("Goban ..........: ", -1) & Format(NxN) & "x" & Format(NxN) & vbCrLf
        ' SpaziaturaHT only chooses which of the two spacing labels is stored; the numbers
        ' themselves come from SpaziHT below.
        If SpaziaturaHT Then
            Testo = Testo & D("Spacing ........: Computed", -1) & vbCrLf
        Else
            Testo = Testo & D("Spacing ........: Projective", -1) & vbCrLf
        End If
        ' Each colour channel is padded to three digits, so 12, 200, 7 is written 012-200-007.
        Testo = Testo & D("Average colour .: ", -1) & Format(GobanRGB.R, "000") & "-" & Format(GobanRGB.G, "000") & "-" & Format(GobanRGB.B, "000") & vbCrLf
        Testo = Testo & D("Black stones ...: ", -1) & HandicapSGF & vbCrLf
        Testo = Testo & D("White stones ...: ", -1) & BiancheSGF & vbCrLf & vbCrLf
        Testo = Testo & D("White ....: ", -1) & txtBianco.Text & vbCrLf
        Testo = Testo & D("White rank: ", -1) & cboRankBianco.Text & vbCrLf
        Testo = Testo & D("White team: ", -1) & txtTeamBianco.Text & vbCrLf
        Testo = Testo & D("Black ....: ", -1) & txtNero.Text & vbCrLf
        Testo = Testo & D("Black rank: ", -1) & cboRankNero.Text & vbCrLf
        Testo = Testo & D("Black team: ", -1) & txtTeamNero.Text & vbCrLf
        Testo = Testo & D("Komi .....: ", -1) & cboKomi.Text & vbCrLf
        Testo = Testo & D("Handicap .: ", -1) & cboHandicap.Text & vbCrLf
        Testo = Testo & D("Rules ....: ", -1) & cboRegole.Text & vbCrLf
        Testo = Testo & D("Main time : ", -1) & txtTempo.Text & vbCrLf
        Testo = Testo & D("Byo-yomi .: ", -1) & txtByoyomi.Text & vbCrLf
        Testo = Testo & D("Result ...: ", -1) & cboEsito.Text & vbCrLf
        Testo = Testo & D("Place ....: ", -1) & txtLuogo.Text & vbCrLf
        Testo = Testo & D("Date .....: ", -1) & txtData.Text & vbCrLf
        Testo = Testo & D("Event ....: ", -1) & txtEvento.Text & vbCrLf
        Testo = Testo & D("Round ....: ", -1) & txtTurno.Text & vbCrLf
        Testo = Testo & D("Game name : ", -1) & txtTitolo.Text & vbCrLf & vbCrLf
        Testo = Testo & D("Spacing:", -1) & vbCrLf
        ' Four rows of spacing values, one for each second index of SpaziHT, each holding NN1 + 1
        ' numbers padded to six digits and separated by single spaces; 1234 prints as 001234.
        For i = 0 To 3
            PosizIniziale = ""
            For ii = 0 To NN1
                PosizIniziale = PosizIniziale & Format(SpaziHT(ii, i), "000000") & " "
            Next ii
            Testo = Testo & Trim(PosizIniziale) & vbCrLf
        Next i
        ' One section per photo from Numero1 to Numero2, each preceded by three line breaks,
        ' listing the moves added by that photo, its vertices and a text drawing of the board.
        For i = Numero1 To Numero2
            Testo = Testo & vbCrLf & vbCrLf & vbCrLf
            Testo = Testo & D("Photo number ......: ", -1) & Format(i) & vbCrLf
            Testo = Testo & D("Photo name ........: ", -1) & Path.GetFileName(Partita.NomeFile(i)) & vbCrLf
            Testo = Testo & D("Previous moves ....: ", -1) & Format(Partita.Precedenti(i)) & vbCrLf
            Testo = Testo & D("Present moves .....: ", -1) & Format(Partita.Quante(i)) & vbCrLf
            ' Moves are numbered across the game: photo i adds Partita.Quante(i) moves after
            ' Partita.Precedenti(i) earlier ones, so with 20 earlier moves the third move here is
            ' shown as (23).
            For ii = 1 To Partita.Quante(i)
                iii = Partita.Precedenti(i) + ii
                ' Only the first nine moves of a photo get a PKNMossa label; from the tenth on,
                ' the label is just the move number.
                If ii < 10 Then
                    Stringa = PKNMossa(ii)
                Else
                    Stringa = ""
                End If
                Stringa = Stringa & " (" & Format(iii, "##0") & ")"
                ' Pads the label so that it ends at a fixed column: a 19-character label gets ":
                ' ", a 17-character one gets " " plus ".: ", and every length from 14 to 19 ends
                ' at 21 characters; shorter labels get all of "....: ".
                If Len(Stringa) = 19 Then
                    Stringa = Stringa & ": "
                Else
                    Stringa = Stringa & " " & Strings.Right("....: ", 20 - Len(Stringa))
                End If
                ' An X of -1 in Partita.Ins marks a pass, written as the D("Pass", -1) text
                ' instead of coordinates.
                If Partita.Ins(i, ii - 1).X <> -1 Then
                    Testo = Testo & Stringa & "(" & Format(Partita.Ins(i, ii - 1).X) & ";" & Format(Partita.Ins(i, ii - 1).Y) & ")" & vbCrLf
                Else
                    Testo = Testo & Stringa & "(" & D("Pass", -1) & ")" & vbCrLf
                End If
            Next ii
            ' Vertices are visited with ii as the outer index, so the order is (0,0), (1,0),
            ' (0,1), (1,1) in the first two indexes of Vertici, each written as XXXX;YYYY and
            ' joined by "|".
            PosizIniziale = ""
            For ii = 0 To 1
                For iii = 0 To 1
                    ' For photos 1 to Numero, a zero X or Y is taken from the previous photo and
                    ' written back into Partita, so it carries forward to later photos and later
                    ' saves; photo 0 has no predecessor and is left as is.
                    If i > 0 And i <= Numero Then
                        If Partita.Vertici(iii, ii, i).X = 0 Then Partita.Vertici(iii, ii, i).X = Partita.Vertici(iii, ii, i - 1).X
                        If Partita.Vertici(iii, ii, i).Y = 0 Then Partita.Vertici(iii, ii, i).Y = Partita.Vertici(iii, ii, i - 1).Y
                    End If
                    PosizIniziale = PosizIniziale & Format(Partita.Vertici(iii, ii, i).X, "0000") & ";" & Format(Partita.Vertici(iii, ii, i).Y, "0000") & "|"
                Next iii
            Next ii
            ' Cuts off the "|" left after the last vertex.
            Testo = Testo & D("Vertices ..........: ", -1) & Strings.Left(PosizIniziale, Len(PosizIniziale) - 1) & vbCrLf & vbCrLf
            ' Column header: two spaces for the row-number margin, then each of the first NxN
            ' letters of Coord preceded by a space, matching the two-character cells below.
            PosizIniziale = "  "
            For ii = 1 To NxN
                PosizIniziale = PosizIniziale & " " & Mid(Coord, ii, 1)
            Next ii
            Testo = Testo & PosizIniziale & vbCrLf
            For ii = 0 To NN1
                ' Rows run from top to bottom, labelled NxN down to 1 in two digits on both sides;
                ' each cell is a mark followed by a separator.
                PosizIniziale = Format(NxN - ii, "00") & " "
                For iii = 0 To NN1
                    Select Case Partita.Stones(iii, ii, i)
                        Case Is = 0 ' pietra grigia
                            ' Hoshi is searched for the two-letter code of column and row, each
                            ' counted from "a" (column 3, row 3 gives "dd"); empty points found
                            ' there print "+", others "∙".
                            If InStr(Hoshi, ChrW(iii + 97) & ChrW(ii + 97)) > 0 Then
                                PosizIniziale = PosizIniziale & "+ "
                            Else
                                PosizIniziale = PosizIniziale & "∙ "
                            End If
                        Case Is = 1 ' pietra nera
                            ' A stone counts as new when its point is among this photo's
                            ' Partita.Ins entries. A new stone is bracketed by replacing the
                            ' separator before it: "[" normally, or "|" when the previous cell
                            ' already closed with "]", so two new neighbours read [●|●].
                            Trovato = False
                            For iv = 0 To Partita.Quante(i) - 1
                                If iii = Partita.Ins(i, iv).X And ii = Partita.Ins(i, iv).Y Then Trovato = True
                            Next iv
                            If Trovato Then
                                If Strings.Right(PosizIniziale, 1) = "]" Then
                                    PosizIniziale = Strings.Left(PosizIniziale, Len(PosizIniziale) - 1) & "|"
                                Else
                                    ' In the first column the replaced character is the space
                                    ' after the row number.
                                    PosizIniziale = Strings.Left(PosizIniziale, Len(PosizIniziale) - 1) & "["
                                End If
                                PosizIniziale = PosizIniziale & "●]"
                            Else
                                PosizIniziale = PosizIniziale & "● "
                            End If
                        ' White stones follow the same bracketing as black, with "o" as the mark.
                        Case Is = -1 ' pietra bianca
                            Trovato = False
                            For iv = 0 To Partita.Quante(i) - 1
                                If iii = Partita.Ins(i, iv).X And ii = Partita.Ins(i, iv).Y Then Trovato = True
                            Next iv
                            If Trovato Then
                                If Strings.Right(PosizIniziale, 1) = "]" Then
                                    PosizIniziale = Strings.Left(PosizIniziale, Len(PosizIniziale) - 1) & "|"
                                Else
                                    PosizIniziale = Strings.Left(PosizIniziale, Len(PosizIniziale) - 1) & "["
                                End If
                                PosizIniziale = PosizIniziale & "o]"
                            Else
                                PosizIniziale = PosizIniziale & "o "
                            End If
                    End Select
                Next iii
                Testo = Testo & PosizIniziale & Format(NxN - ii, "00") & vbCrLf
            Next ii
            PosizIniziale = "  "
            For ii = 1 To NxN
                PosizIniziale = PosizIniziale & " " & Mid(Coord, ii, 1)
            Next ii
            Testo = Testo & PosizIniziale & vbCrLf
        Next i

        On Error GoTo L1
        ' Lists every file in the save folder whose name contains "[", the D("Photo ", -1) text
        ' and the same three-digit photo count, whatever follows. Directory.GetFiles treats only *
        ' and ? as wildcards, so the bracket is matched literally.
        ListaFile = Directory.GetFiles(Path.GetDirectoryName(NomeFileDaDettagli), "*[" & D("Photo ", -1) & Format(Numero, "000") & "*")
        ' An exchange sort puts the names in StrCmpLogicalW order, which compares digit runs as
        ' numbers, so "x 2.pk" comes before "x 10.pk". With no matches UBound is -1 and neither
        ' loop runs.
        For i = 0 To UBound(ListaFile) - 1
            For ii = i + 1 To UBound(ListaFile)
                If StrCmpLogicalW(ListaFile(i), ListaFile(ii)) = 1 Then
                    PosizIniziale = ListaFile(i)
                    ListaFile(i) = ListaFile(ii)
                    ListaFile(ii) = PosizIniziale
                End If
            Next ii
        Next i
        For i = 0 To UBound(ListaFile)
            FileIn = File.OpenText(ListaFile(i))
            ' When no confirmation is asked, a file whose whole content equals the new text is
            ' reused: its name is returned, Esistente is set and nothing is written. With
            ' ChiediConferma True this test is always False, so a file is always written.
            If FileIn.ReadToEnd = Testo And Not ChiediConferma Then
                Esistente = True
                NomeFile = ListaFile(i)
                FileIn.Close()
                Exit For
            End If
            FileIn.Close()
        Next i
        ' File.CreateText replaces NomeFile if it already exists, which is how the Yes answer
        ' overwrites the earlier analysis.
        If Not Esistente Then
            FileOut = File.CreateText(NomeFile)
            FileOut.Write(Testo)
            FileOut.Flush()
            FileOut.Close()
        End If
        On Error GoTo 0
        Return NomeFile

L1:
        ' The returned message starts with a space and carries the error number and description.
        PosizIniziale = " " & D("Error ", -1) & Err.Number & ":" & vbCrLf & Err.Description() & vbCrLf & vbCrLf & D("It is impossible to save the analysis of the game.", -1)
        If FileIn IsNot Nothing Then FileIn.Dispose()
        If FileOut IsNot Nothing Then FileOut.Dispose()
        ' Only a file this call began to write is deleted: an analysis chosen for overwriting stays.
        If FileOut IsNot Nothing AndAlso File.Exists(NomeFile) Then
            Kill(NomeFile)
        End If
        On Error GoTo 0
        Return PosizIniziale

    End Function

    ''' <summary>
    ''' Salva sotto forma di file SGF l'analisi della partita organizzata in una struttura dati
    ''' </summary>
    ''' <returns>Il nome utilizzato per il salvataggio</returns>
    ''' <remarks></remarks>
    Private Function SaveSGF() As String
        ' With Resume Next, a failing step is skipped; the name is returned only when none failed.
        On Error Resume Next

        ' Returns the new .sgf path, which is also kept in chkSGF.Tag, or an empty string when any
        ' step raised an error.
        Dim NomeFile As String, Testo As String, Scrivi As Boolean, OutFile As TextWriter, Stringa As String, Stringa2 As String
        Dim lpMosse As Integer, i As Integer

        ' si individua il numero degli elementi referenziati
        If Status = "End" Then
            ' lpMosse is the move count placed in the file name, one fewer outside the "End"
            ' status; further down it is reused as a character position.
            lpMosse = Mosse
        Else
            lpMosse = Mosse - 1
        End If
        ' si crea il file in formato SGF
        NomeFile = NomeFileNuovo(NomeFileDaDettagli() & " [" & Format(lpMosse, "000"), ".sgf")
        OutFile = File.CreateText(NomeFile)
        chkSGF.Tag = NomeFile
        ' Scrivi records whether any game-info property was written, so the blank line below
        ' appears only when there is something to separate from the setup stones.
        Scrivi = False
        ' si scrive l'intestazione del file
        OutFile.WriteLine("(;FF[4]GM[1]SZ[" & Format(NxN) & "]CA[UTF-8]AP[PhotoKifu:" & Versione & "]" & vbCrLf)
        ' si scrivono le informazioni generali sulla partita
        If txtBianco.Text <> "" Then
            Stringa = "PW[" & txtBianco.Text & "]"
            ' A rank is written only when a list entry is selected; typed rank text with no
            ' selection is left out.
            If cboRankBianco.SelectedIndex >= 0 Then
                Stringa = Stringa & "WR[" & cboRankBianco.Text & "]"
            End If
            OutFile.WriteLine(Stringa)
            Scrivi = True
        End If
        If txtTeamBianco.Text <> "" Then
            OutFile.WriteLine("WT[" & txtTeamBianco.Text & "]")
            Scrivi = True
        End If
        If txtNero.Text <> "" Then
            Stringa = "PB[" & txtNero.Text & "]"
            If cboRankNero.SelectedIndex >= 0 Then
                Stringa = Stringa & "BR[" & cboRankNero.Text & "]"
            End If
            OutFile.WriteLine(Stringa)
            Scrivi = True
        End If
        If txtTeamNero.Text <> "" Then
            OutFile.WriteLine("BT[" & txtTeamNero.Text & "]")
            Scrivi = True
        End If
        If cboKomi.Text <> "" Then
            OutFile.WriteLine("KM[" & cboKomi.Text & "]")
            Scrivi = True
        End If
        ' Index k stands for k + 1 handicap stones, as in SetHandicap, so index 3 writes HA[4];
        ' index 0 or no selection writes nothing.
        If cboHandicap.SelectedIndex > 0 Then
            OutFile.WriteLine("HA[" & Format(cboHandicap.SelectedIndex + 1) & "]")
            Scrivi = True
        End If
        If cboRegole.Text <> "" Then
            ' A rule name found in the list is written as D(DKey(text, L), 0); text typed by the
            ' user is written as it stands.
            If IndiceElemento(cboRegole, cboRegole.Text) >= 0 Then OutFile.WriteLine("RU[" & D(DKey(cboRegole.Text, L), 0) & "]") Else OutFile.WriteLine("RU[" & cboRegole.Text & "]")
            Scrivi = True
        End If
        If txtTempo.Text <> "" Then
            OutFile.WriteLine("TM[" & txtTempo.Text & "]")
            Scrivi = True
        End If
        If txtByoyomi.Text <> "" Then
            OutFile.WriteLine("OT[" & txtByoyomi.Text & "]")
            Scrivi = True
        End If
        If txtLuogo.Text <> "" Then
            OutFile.WriteLine("PC[" & txtLuogo.Text & "]")
            Scrivi = True
        End If
        If txtData.Text <> "" Then
            OutFile.WriteLine("DT[" & txtData.Text & "]")
            Scrivi = True
        End If
        If txtEvento.Text <> "" Then
            OutFile.WriteLine("EV[" & txtEvento.Text & "]")
            Scrivi = True
        End If
        If txtTurno.Text <> "" Then
            OutFile.WriteLine("RO[" & txtTurno.Text & "]")
            Scrivi = True
        End If
        If txtTitolo.Text <> "" Then
            OutFile.WriteLine("GN[" & txtTitolo.Text & "]")
            Scrivi = True
        End If
        If cboEsito.Text <> "" Then
            If IndiceElemento(cboEsito, cboEsito.Text) >= 0 Then
                OutFile.WriteLine("RE[" & D(DKey(cboEsito.Text, L), 0) & "]")
            Else
                ' Free result text that begins with the letter returned by D("W", -1) or D("B",
                ' -1) has that first letter replaced by W or B, keeping the rest; any other text
                ' is written unchanged.
                Select Case Strings.Left(cboEsito.Text, 1)
                    Case Is = D("W", -1)
                        OutFile.WriteLine("RE[W" & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1) & "]")
                    Case Is = D("B", -1)
                        OutFile.WriteLine("RE[B" & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1) & "]")
                    Case Else
                        OutFile.WriteLine("RE[" & cboEsito.Text & "]")
                End Select
            End If
            Scrivi = True
        End If
        If Scrivi Then
            OutFile.WriteLine("")
        End If
        ' si scrive la situazione dei neri e dei bianchi
        If HandicapSGF <> "" Then
            ' Setup stones are split into lines of 64 characters, the first prefixed by AB and the
            ' others by two spaces; 130 characters give lines of 64, 64 and 2. The loop runs Len \
            ' 64 + 1 times, so a length that is an exact multiple of 64 adds a final line holding
            ' only the two spaces.
            For i = 0 To Len(HandicapSGF) \ 64
                If i = 0 Then
                    Stringa2 = "AB"
                Else
                    Stringa2 = "  "
                End If
                OutFile.WriteLine(Stringa2 & Mid(HandicapSGF, i * 64 + 1, 64))
            Next i
        End If
        ' White setup stones use the same 64-character split under AW.
        If BiancheSGF <> "" Then
            For i = 0 To Len(BiancheSGF) \ 64
                If i = 0 Then
                    Stringa2 = "AW"
                Else
                    Stringa2 = "  "
                End If
                OutFile.WriteLine(Stringa2 & Mid(BiancheSGF, i * 64 + 1, 64))
            Next i
        End If
        ' si scrivono tutte le mosse della partita
        Testo = MosseSGF & ")"
        While Testo <> ""
            lpMosse = 0
            ' Each pass finds semicolon number 11 and cuts just before it. When fewer
            ' remain, the whole rest becomes the last line, which ends the loop.
            For i = 0 To 10
                If InStr(lpMosse + 1, Testo, ";") > 0 Then
                    lpMosse = InStr(lpMosse + 1, Testo, ";")
                Else
                    lpMosse = -1
                    Exit For
                End If
            Next i
            If lpMosse > 0 Then Stringa = Strings.Left(Testo, lpMosse - 1) Else Stringa = Testo
            ' Testo keeps everything from the eleventh semicolon on, so each line written holds at
            ' most ten semicolons.
            Testo = Strings.Right(Testo, Len(Testo) - Len(Stringa))
            OutFile.WriteLine(Stringa)
        End While

        OutFile.Flush()
        OutFile.Close()

        ' A step that failed leaves the file missing or incomplete: no name is returned.
        If Err.Number <> 0 Then NomeFile = ""
        On Error GoTo 0
        Return NomeFile

    End Function

    ''' <summary>
    ''' Permette all'utente di scegliere l'angolo nero quando questo non è individuato in automatico
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SceltaPosizioneNero()
        ' The button is made visible first, because the wait loop below ends as soon as it is
        ' hidden. DisegnaPosN gets True only in the "End" status when the first file is not an
        ' .sgf.
        cmdPosizioneNero.Visible = True
        DisegnaPosN(Status = "End" And Not txtPrimoFile.Text.ToLower.EndsWith(".sgf"))
        ' Waits until cmdPosizioneNero is hidden, sleeping Pausa milliseconds between checks.
        ' DoEvents lets any form event run meanwhile, including ones that re-enter this form.
        Do While cmdPosizioneNero.Visible
            Application.DoEvents()
            Threading.Thread.Sleep(Pausa)
        Loop

    End Sub

    ''' <summary>
    ''' Setta il valore del handicap nella combo box
    ''' </summary>
    ''' <param name="h">Il valore del handicap</param>
    ''' <remarks></remarks>
    Private Sub SetHandicap(h As Integer)
        Dim i As Integer

        ' Values 0 and 1 both become 0, which selects index -1 and so clears the selection; h = 4
        ' selects index 3. Values of NxN * NxN or more leave the box unchanged. When h exceeds the
        ' item count, items Count + 1 to h are appended and the last one is selected.
        If h <= 1 Then h = 0
        If h < (NxN * NxN) Then
            If h > cboHandicap.Items.Count Then
                For i = cboHandicap.Items.Count + 1 To h
                    cboHandicap.Items.Add(Format(i))
                Next i
                cboHandicap.SelectedIndex = cboHandicap.Items.Count - 1
            Else
                cboHandicap.SelectedIndex = h - 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' ShiftGoban
    ''' </summary>
    ''' <returns>True se il calcolo delle spaziature è andato a buon fine, altrimenti false</returns>
    ''' <remarks>Calcola la matrice interna del goban con il metodo della intersezione tra rette e la spaziatura</remarks>
    Private Function ShiftGoban() As Boolean
        Dim i As Integer, ii As Integer, Ok As Boolean

        ' Returns False and leaves Goban and SpaziHT untouched unless all four corner
        ' intersections pass H2Interno.
        Ok = True
        ' Step NN1 visits only offsets 0 and NN1, i.e. the four corners; each point is where a
        ' line of GobanEsteso set 0 meets one of set 1, counted from GobanEstInd.
        For i = 0 To NN1 Step NN1
            For ii = 0 To NN1 Step NN1
                Ok = Ok And H2Interno(Point.Round(DuRetteCV(GobanEsteso(GobanEstInd.X + i, 0).RH, GobanEsteso(GobanEstInd.Y + ii, 1).RH)))
            Next ii
        Next i

        If Not Ok Then
            ShiftGoban = False
            Exit Function
        Else
            ShiftGoban = True
        End If

        ' Every intersection is then computed the same way and rounded to whole pixels.
        For i = 0 To NN1
            For ii = 0 To NN1
                Goban(i, ii) = Point.Round(DuRetteCV(GobanEsteso(GobanEstInd.X + i, 0).RH, GobanEsteso(GobanEstInd.Y + ii, 1).RH))
            Next ii
        Next i
        ' si calcolano e salvano i dati sulla spaziatura
        For ii = 0 To 3
            For i = 0 To NN1
                ' For each of the four rows of AMRp, the Modulo value between its first Goban
                ' point and each of its points is stored times 100 as an integer; 12.345 gives
                ' 1234.5, which CInt rounds to the even 1234.
                SpaziHT(i, ii) = CInt(Modulo(Goban(AMRp(0, ii).X, AMRp(0, ii).Y), Goban(AMRp(i, ii).X, AMRp(i, ii).Y)) * 100)
            Next i
            ' Slots from NxN to 18 are cleared, so values left by a larger board don't
            ' remain.
            For i = NxN To 18
                SpaziHT(i, ii) = 0
            Next i
        Next ii
        ' Slot (19, 0) stores the board size alongside the spacing values.
        SpaziHT(19, 0) = NxN

    End Function

    ''' <summary>
    ''' Calcola il parallelogramma di schiacciamento locale
    ''' </summary>
    ''' <param name="PV">Il punto (x, y, z) spaziale virtuale</param>
    ''' <param name="x">La casella dopo la prima mossa</param>
    ''' <param name="y">La riga dopo la prima mossa</param>
    ''' <param name="z">Lo spessore della pietra</param>
    ''' <returns>Il size dello schiacciamento locale</returns>
    ''' <remarks></remarks>
    Private Function ShiftLocale(PV As Point7D, x As Integer, y As Integer, z As Double) As Size
        Dim PVp As PointF, PVp2 As PointF
        Dim Pu As PointF

        ' The board point is mapped to the plan and then to the photo twice, at height 0 and at
        ' height 2 * z / NN1. The difference, rounded by CInt on each axis, is the pixel offset
        ' returned.
        Pu = PdVPiantaDaGoban(New PointF(x, y), LatoOrtogonale)
        PVp2 = PdVFotoDaPianta(Pu.X, Pu.Y, 0, PV)
        PVp = PdVFotoDaPianta(Pu.X, Pu.Y, 2 * z / NN1, PV)
        ShiftLocale.Width = CInt(PVp.X - PVp2.X)
        ShiftLocale.Height = CInt(PVp.Y - PVp2.Y)

    End Function

    ''' <summary>
    ''' Computa l'immagine ortografica di un punto da rettificare
    ''' </summary>
    ''' <param name="P">Il punto (x, y) planare osservato</param>
    ''' <returns>Il punto (x, y) planare rettificato</returns>
    ''' <remarks></remarks>
    Private Function QDaFoto(P As Point) As Point
        Dim PFoto(0), PQuadro(0) As PointF

        ' Without a Matrice the point is returned unchanged. Otherwise
        ' CvInvoke.PerspectiveTransform applies the matrix to the single point and the result is
        ' rounded to whole pixels.
        If IsNothing(Matrice) Then
            Return P
        Else
            PFoto(0) = P
            PQuadro = CvInvoke.PerspectiveTransform(PFoto, Matrice)
            QDaFoto = Point.Round(PQuadro(0))
        End If

    End Function

    ''' <summary>
    ''' Ordina un array secondo l'algoritmo Quick-Sort
    ''' </summary>
    ''' <param name="Element">Il parametro secondo cui confrontare i risultati</param>
    ''' <param name="Start">Il parametro in cui iniziare il ciclo del quick-sort</param>
    ''' <remarks></remarks>
    Private Sub QuickSortF(Element As Integer, Start As Integer)
        ' Works as a gap-halving exchange sort: for each gap, passes swap items that far apart
        ' until a pass makes no swap, and the final gap of 1 leaves the range fully ordered.
        ' Swapped = 1 means a pass changed nothing. With Start at NxN * NxN - 1 or later the first
        ' gap is 0 and nothing moves.
        Dim Interval As Integer
        Dim i As Integer, Swapped As Integer
        Dim Swap As Double

        ' Repeatedly compare and swap items.
        Interval = (NxN * NxN - Start) \ 2
        Do While Interval >= 1
            Do
                Swapped = 1
                ' Orders columns Start to NxN * NxN of Funzione ascending by row Element. Rows 0
                ' to 10 move together, so each column stays whole.
                For i = Start To NxN * NxN - Interval
                    If Funzione(Element, i) > Funzione(Element, i + Interval) Then
                        For ii = 0 To 10
                            Swap = Funzione(ii, i)
                            Funzione(ii, i) = Funzione(ii, i + Interval)
                            Funzione(ii, i + Interval) = Swap
                        Next ii
                        Swapped = 0
                    End If
                Next i
            Loop Until Swapped = 1
            Interval = Interval \ 2
        Loop

    End Sub

    ''' <summary>
    ''' Ordina la nuvola di punti delle simmetrie individuate secondo l'algoritmo Quick-Sort
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub QuickSortH()
        ' Uses the same gap-halving scheme over columns 1 to 50 of HoughS, ordered descending by
        ' row 2, with rows 0 to 2 moved together; column 0 is never touched. Gaps run 25, 12, 6,
        ' 3, 1.
        Dim Interval As Integer
        Dim i As Integer, Swapped As Integer
        Dim Swap As Double

        ' Repeatedly compare and swap items.
        Interval = 50 \ 2
        Do While Interval >= 1
            Do
                Swapped = 1
                For i = 1 To 50 - Interval
                    If HoughS(2, i) < HoughS(2, i + Interval) Then
                        For ii = 0 To 2
                            Swap = HoughS(ii, i)
                            HoughS(ii, i) = HoughS(ii, i + Interval)
                            HoughS(ii, i + Interval) = Swap
                        Next ii
                        Swapped = 0
                    End If
                Next i
            Loop Until Swapped = 1
            Interval = Interval \ 2
        Loop

    End Sub

    ''' <summary>
    ''' Determina la soglia che automaticamente discrimina lo scuro dal luminoso con la procedura di Otsu
    ''' </summary>
    ''' <param name="img">L'immagine cui applicare la funzione</param>
    ''' <returns>La soglia ottenuta con tale procedura</returns>
    ''' <remarks></remarks>
    Private Function SogliaOtsu(ByRef img As Image(Of Bgr, Byte)) As Integer
        ' Works on a grey copy that is disposed at the end; img itself is not changed.
        Dim im As Image(Of Gray, Byte) = img.Convert(Of Gray, Byte)
        Dim histData(255) As Integer
        Dim Soglia As Integer = 170

        Dim total As Integer

        Dim Score As Double = 0
        Dim w(255) As Double
        Dim m(255) As Double
        Dim p(255) As Double
        Dim criteria As Double

        Dim i As Integer, ii As Integer

        ' im.Data is indexed by row, column, channel, hence (ii, i, 0).
        For i = 0 To im.Width - 1
            For ii = 0 To im.Height - 1
                histData(im.Data(ii, i, 0)) += 1
            Next ii
        Next i

        ' Total number of pixels
        total = img.Width * img.Height

        ' Weights and means are accumulated from level 0 (whose mean term is 0).
        p(0) = histData(0) / total
        m(0) = 0
        ' p(i) is the share of pixels at levels 0 to i and m(i) the running sum of level times
        ' share, so m(255) is the mean grey of the whole image.
        For i = 0 To 255
            w(i) = histData(i) / total
            If i > 0 Then
                p(i) = p(i - 1) + w(i)
                m(i) = m(i - 1) + i * w(i)
            End If
        Next i

        ' The criterion is the between-class variance for splitting after level i, and the first
        ' highest value wins. Where p(i) is 0 or 1 the division is 0 / 0 and gives NaN, which
        ' never compares greater, so an image with a single grey level keeps the default 170.
        For i = 0 To 255
            criteria = ((m(255) * p(i) - m(i)) ^ 2) / (p(i) * (1 - p(i)))
            If criteria > Score Then
                Score = criteria
                Soglia = i
            End If
        Next i
        im.Dispose()

        Return Soglia

    End Function

    Private Function SpaziResidui(Testo As String) As String
        ' Text ending in an underscore gets six more, so "ab_" becomes "ab_______"; empty text and
        ' other endings are returned unchanged.
        If Testo <> "" Then
            If Testo.EndsWith("_") Then Testo = Testo & "______"
        End If
        Return Testo

    End Function

End Class
