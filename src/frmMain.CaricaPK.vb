Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads an analysis that SavePK wrote (its labels in the language of the "-EN"/"-IT" suffix
    ''' of its version), shows it as after a pause and sets CaricatoPK, so that Play resumes the run
    ''' with the next photo. The photos are looked for in the folder of the .pk file.
    ''' </summary>
    Private Sub CaricaPK(ByVal FilePK As String)
        Dim Righe() As String = File.ReadAllLines(FilePK)
        ' The label language comes from the suffix on the first line; any suffix other than "-IT"
        ' falls back to English.
        Dim Lingua As Integer = If(Righe(0).TrimEnd.EndsWith("-IT"), it, en)
        Dim k As Integer = 0, Cartella As String = Path.GetDirectoryName(FilePK)
        ' The value after a label, looked for from line k onwards.
        Dim Valore = Function(Etichetta As String) As String
                         Dim e As String = D(Etichetta, Lingua)
                         Do While k < Righe.Length AndAlso Not Righe(k).StartsWith(e)
                             k += 1
                         Loop
                         If k >= Righe.Length Then Return ""
                         k += 1
                         ' The text after the translated label, e.g. "19" from the Goban line.
                         Return Righe(k - 1).Substring(e.Length)
                     End Function

        Dim Primo As String = Valore("First file .....: "), Ultimo As String = Valore("Last file ......: ")
        Dim Elaborate As Integer = CInt(Val(Valore("Processed photos: ")))
        NumeroOK = CInt(Val(Valore("First photo ....: ")))
        NxN = CInt(Val(Valore("Goban ..........: "))) : NN1 = NxN - 1
        ' Reads the line at k without moving k, so the spacing line must come directly after the
        ' Goban line.
        SpaziaturaHT = Righe(k).StartsWith(D("Spacing ........: Computed", Lingua))
        ' The colour is stored as three numbers joined by "-", e.g. "200-170-90".
        Dim RGB() As String = Valore("Average colour .: ").Split("-"c)
        GobanRGB = Color.FromArgb(CInt(Val(RGB(0))), CInt(Val(RGB(1))), CInt(Val(RGB(2))))
        HandicapSGF = Valore("Black stones ...: ") : BiancheSGF = Valore("White stones ...: ")

        ' The file names are saved without their folder, so they are rebuilt against the .pk
        ' file's folder.
        txtPrimoFile.Text = Path.Combine(Cartella, Primo) : txtUltimoFile.Text = Path.Combine(Cartella, Ultimo)
        txtBianco.Text = Valore("White ....: ") : cboRankBianco.Text = Valore("White rank: ") : txtTeamBianco.Text = Valore("White team: ")
        txtNero.Text = Valore("Black ....: ") : cboRankNero.Text = Valore("Black rank: ") : txtTeamNero.Text = Valore("Black team: ")
        cboKomi.Text = Valore("Komi .....: ") : cboHandicap.Text = Valore("Handicap .: ") : cboRegole.Text = Valore("Rules ....: ")
        txtTempo.Text = Valore("Main time : ") : txtByoyomi.Text = Valore("Byo-yomi .: ") : cboEsito.Text = Valore("Result ...: ")
        txtLuogo.Text = Valore("Place ....: ") : txtData.Text = Valore("Date .....: ") : txtEvento.Text = Valore("Event ....: ")
        txtTurno.Text = Valore("Round ....: ") : txtTitolo.Text = Valore("Game name : ")
        ' Moves k past the "Spacing:" header. The next four lines each hold space-separated
        ' values, and at most NN1 + 1 of them are read per line.
        Valore("Spacing:")
        For i As Integer = 0 To 3
            Dim v() As String = Righe(k + i).Split(" "c)
            For ii As Integer = 0 To Math.Min(NN1, UBound(v))
                SpaziHT(ii, i) = CInt(Val(v(ii)))
            Next ii
        Next i
        k += 4

        Files = ElencoFoto(Cartella)
        ' Elaborate is used as an index into Files, so the folder needs more than Elaborate
        ' photos.
        If UBound(Files) < Elaborate Then
            ' The photos are no longer beside the analysis.
            MsgBox(D("It is impossible to load the file:", -1) + vbCrLf + """" + FilePK + """", MsgBoxStyle.Exclamation, "PhotoKifu")
            ResetGlobale()
            Exit Sub
        End If
        DimensionaPartita()
        lstMosse.Rows.Clear()
        CalcolaHoshi()
        ' Handicap stones placed as such are unnumbered rows.
        For i As Integer = 0 To Len(HandicapSGF) \ 4 - 1
            lstMosse.Rows.Add("", " " + D("B", -1) + ": " + XY2Go(AscW(Mid(HandicapSGF, i * 4 + 2, 1)) - 97, AscW(Mid(HandicapSGF, i * 4 + 3, 1)) - 97, -1))
            ' Count - 2 is the row just added, because the grid keeps one more row after it.
            lstMosse.Rows.Item(lstMosse.Rows.Count - 2).Tag = NumeroOK
        Next i

        Numero1 = -1
        Do
            Dim Testo As String = Valore("Photo number ......: ")
            If Testo = "" Then Exit Do
            Dim n As Integer = CInt(Val(Testo))
            ' Numero1 keeps the first photo number read and Numero2 the last.
            If Numero1 < 0 Then Numero1 = n
            Numero2 = n
            Partita.NomeFile(n) = Path.Combine(Cartella, Valore("Photo name ........: "))
            Partita.Precedenti(n) = CInt(Val(Valore("Previous moves ....: ")))
            Partita.Quante(n) = CInt(Val(Valore("Present moves .....: ")))
            For ii As Integer = 0 To Partita.Quante(n) - 1
                ' "... (m) ....: (X;Y)" or "(Pass)"
                Dim Mossa As String = Righe(k).Substring(Righe(k).LastIndexOf("(") + 1).TrimEnd(")"c)
                ' This is the move number across the whole game, e.g. 41 for the first move of a
                ' photo with 40 previous moves.
                Dim m As Integer = Partita.Precedenti(n) + ii + 1
                If Mossa.Contains(";") Then
                    Partita.Ins(n, ii) = New Point(CInt(Val(Mossa.Split(";"c)(0))), CInt(Val(Mossa.Split(";"c)(1))))
                Else
                    Partita.Ins(n, ii) = Passo
                End If
                ' Move 7 shows as "  007.".
                lstMosse.Rows.Add(Format(m, "  000") + ".", " " + XY2Go(Partita.Ins(n, ii).X, Partita.Ins(n, ii).Y, m))
                lstMosse.Rows.Item(lstMosse.Rows.Count - 2).Tag = n
                k += 1
            Next ii
            Dim Vertici() As String = Valore("Vertices ..........: ").Split("|"c)
            For ii As Integer = 0 To 3
                ' ii Mod 2 and ii \ 2 place the four vertices at (0,0), (1,0), (0,1) and (1,1).
                Partita.Vertici(ii Mod 2, ii \ 2, n) = New Point(CInt(Val(Vertici(ii).Split(";"c)(0))), CInt(Val(Vertici(ii).Split(";"c)(1))))
            Next ii
            ' The board: a header, then a row a line; each point two characters from column 3.
            For y As Integer = 0 To NN1
                ' The board rows start two lines past k.
                Dim Riga As String = Righe(k + 2 + y)
                For x As Integer = 0 To NN1
                    Select Case Riga.Chars(3 + 2 * x)
                        Case "●"c : Partita.Stones(x, y, n) = 1
                        Case "o"c : Partita.Stones(x, y, n) = -1
                        Case Else : Partita.Stones(x, y, n) = 0
                    End Select
                Next x
            Next y
            ' This moves k to the line after the last board row, ready for the next "Photo number"
            ' label.
            k += NN1 + 3
        Loop

        Numero = Elaborate : NumeroAttuale = Elaborate
        ' With 40 previous and 3 present moves, Mosse is 44 and MossaAttuale is 43.
        Mosse = Partita.Precedenti(Numero) + Partita.Quante(Numero) + 1 : MossaAttuale = Mosse - 1
        Anomalia = False : Semaforo = 1 : Risposta = R_Nessuna : Foto = 0 : Cronometro = Now

        ' The grid of the photo reached, as cmdConferma_Click sets it up.
        EvitareAMR = True
        ' The stored vertices become the four corners of Goban, so the grid is rebuilt without
        ' searching the photo again.
        LoadFoto(Files(Numero))
        FotoRettRosso = FileAttuale.Clone
        For x As Integer = 0 To 1
            For y As Integer = 0 To 1
                Goban(x * NN1, y * NN1) = Partita.Vertici(x, y, Numero)
            Next y
        Next x
        InizializzaRitagli() : CalcolaGriglia(True)
        H2ImpostaVariabiliGlobali(Nothing, Nothing, Nothing, -1, 0, 0)
        InizializzaBirapporti()
        PdV7D = PdV()
        InizializzaMiniGoban()
        InizializzaSliderMosse()
        DisegnaDecorazioniGoban(chkDecorazioni.Checked, True)
        DisegnaMiniGoban(Numero)

        lblPrimoFile.Enabled = False : txtPrimoFile.Enabled = False
        lblUltimoFile.Enabled = False : txtUltimoFile.Enabled = False
        ' The "Pause" status and CaricatoPK together make Play continue from the photo after
        ' Elaborate.
        Status = "Pause" : CaricatoPK = True
        cmdElabora.Enabled = True : cmdElabora.ImageKey = "cmdPlay.png" : cmdArresta.Enabled = True
        Enabler(True, False)
    End Sub
End Class
