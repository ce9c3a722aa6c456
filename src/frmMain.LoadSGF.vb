' Loads an SGF game record into the form and provides helpers the form uses for move entry, list
' navigation, result display, output file names, colour adjustment, outlined text and perspective
' fitting. LoadSGF reads the file into one string and runs StripC on it until the output stops
' changing. It then copies header properties into the information controls and fills lstMosse and
' layer 0 of Partita.Stones with setup stones and moves, resolving captures as it goes. MossaOK
' records one move on layer Numero, and in photo mode also files it in Partita.Ins, Quante and
' Precedenti. MostraPreRisultati must come before MostraRisultati: the first disables editing, and
' the second waits until cmdOK is hidden and then re-enables editing.
Imports System.IO
Imports System.Threading

Partial Public Class frmMain
    Inherits Form

    Private Sub LoadSGF(ByVal FileSGF As String)
        Dim i, j, k, Colore As Integer
        Dim x, y As Integer
        Dim str, str0, str1 As String
        Dim Buf As StreamReader
        ' Until the On Error GoTo 0 below, any failure jumps to OpenSGF_Error. Error 666 is the
        ' code that handler reports as corrupt file contents.
        On Error GoTo OpenSGF_Error

        ' A name shorter than five characters cannot hold a base name plus ".sgf".
        If Len(FileSGF) < 5 Then Error 666
        If LCase(Strings.Right(FileSGF, 4)) = ".sgf" Then
            txtPrimoFile.Text = FileSGF
            txtUltimoFile.Text = ""
            Buf = New StreamReader(FileSGF)
            str1 = ""
            ' Lines are trimmed and joined with no separator, so a value split across lines loses
            ' its line break and the whitespace at the break.
            While Buf.EndOfStream = False
                str = Buf.ReadLine
                str1 += Trim(str)
            End While
            Buf.Close()
            ' StripC is repeated until a pass changes nothing, so text that one pass exposes is
            ' removed by a later pass.
            str0 = StripC(str1)
            While str1 <> str0
                str1 = str0
                str0 = StripC(str1)
            End While
        Else
            Error 666
        End If

        'NxN
        j = InStr(str1, "SZ[")
        If j > 0 Then
            ' Only sizes 9, 13 and 19 are accepted. A file without SZ is taken as 19 without
            ' calling InizializzaMiniGoban.
            NxN = Val(ValoreCampoSGF(str1, j + 3, False))
            NN1 = NxN - 1
            If NxN <> 9 And NxN <> 13 And NxN <> 19 Then Error 666
            InizializzaMiniGoban()
        Else
            NxN = 19
            NN1 = 18
        End If
        ' From here on errors are no longer routed to the handler, so only reading and the size
        ' check produce the corrupt-file message.
        On Error GoTo 0

        Me.Text = FileSGF + " - PhotoKifu by John Doe & Richard Roe"

        lblPrimoFile.Enabled = False : txtPrimoFile.Enabled = False
        lblUltimoFile.Enabled = False : txtUltimoFile.Enabled = False
        Numero = 0 : Numero1 = 0 : Numero2 = 0
        'Informazioni
        j = InStr(str1, "PW[")
        ' Each property is found by its first occurrence anywhere in the string, and its value is
        ' read just past the opening bracket. The matching change handler is then called directly
        ' so that dependent state updates as if the user had typed.
        If j > 0 Then txtBianco.Text = ValoreCampoSGF(str1, j + 3, False) Else txtBianco.Text = ""
        txtBianco_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "WR[")
        If j > 0 Then cboRankBianco.Text = ValoreCampoSGF(str1, j + 3, False) Else cboRankBianco.Text = ""
        j = InStr(str1, "WT[")
        If j > 0 Then txtTeamBianco.Text = ValoreCampoSGF(str1, j + 3, False) Else txtTeamBianco.Text = ""
        txtTeamBianco_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "PB[")
        If j > 0 Then txtNero.Text = ValoreCampoSGF(str1, j + 3, False) Else txtNero.Text = ""
        txtNero_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "BR[")
        If j > 0 Then cboRankNero.Text = ValoreCampoSGF(str1, j + 3, False) Else cboRankNero.Text = ""
        j = InStr(str1, "BT[")
        If j > 0 Then txtTeamNero.Text = ValoreCampoSGF(str1, j + 3, False) Else txtTeamNero.Text = ""
        txtTeamNero_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "KM[")
        If j > 0 Then cboKomi.Text = ValoreCampoSGF(str1, j + 3, False) Else cboKomi.Text = ""
        cboKomi_Leave(Me, System.EventArgs.Empty)
        j = InStr(str1, "HA[")
        If j > 0 Then SetHandicap(Val(ValoreCampoSGF(str1, j + 3, False))) Else cboHandicap.SelectedIndex = -1
        j = InStr(str1, "RU[")
        If j > 0 Then
            str = ValoreCampoSGF(str1, j + 3, False)
            ' The RU value is mapped through DKey and D. When the mapping gives an empty text, the
            ' rules fall back to Japanese below.
            cboRegole.Text = D(DKey(str, 0), -1)
        End If
        If cboRegole.Text = "" Then cboRegole.Text = D("Japanese", -1)
        'TM OT
        j = InStr(str1, "TM[")
        If j > 0 Then txtTempo.Text = ValoreCampoSGF(str1, j + 3, False) Else txtTempo.Text = ""
        txtTempo_Leave(Me, System.EventArgs.Empty)
        j = InStr(str1, "OT[")
        If j > 0 Then txtByoyomi.Text = ValoreCampoSGF(str1, j + 3, False) Else txtByoyomi.Text = ""
        j = InStr(str1, "PC[")
        If j > 0 Then txtLuogo.Text = ValoreCampoSGF(str1, j + 3, False) Else txtLuogo.Text = ""
        txtLuogo_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "DT[")
        If j > 0 Then txtData.Text = ValoreCampoSGF(str1, j + 3, False) Else txtData.Text = ""
        txtData_Leave(Me, System.EventArgs.Empty)
        j = InStr(str1, "EV[")
        If j > 0 Then txtEvento.Text = ValoreCampoSGF(str1, j + 3, False) Else txtEvento.Text = ""
        txtEvento_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "RO[")
        If j > 0 Then txtTurno.Text = ValoreCampoSGF(str1, j + 3, False) Else txtTurno.Text = ""
        txtTurno_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "GN[")
        ' Without GN, the title becomes the file name without its folder or extension.
        If j > 0 Then txtTitolo.Text = ValoreCampoSGF(str1, j + 3, False) Else txtTitolo.Text = Path.GetFileNameWithoutExtension(FileSGF)
        txtTitolo_TextChanged(Me, System.EventArgs.Empty)
        j = InStr(str1, "RE[")
        If j > 0 Then
            cboEsito.Text = ""
            str = ValoreCampoSGF(str1, j + 3, False)
            ' When the result text has no mapping, it is kept as read. Only a leading colour
            ' letter that equals D("W", 0) or D("B", 0) is replaced, so in "W+3.5" the "+3.5"
            ' stays unchanged.
            cboEsito.Text = D(DKey(str, 0), -1)
            If cboEsito.Text = "" Then
                Dim ini As String = Strings.Left(str, 1)
                If ini = D("W", 0) Then
                    str = D("W", -1) + Strings.Right(str, Len(str) - 1)
                ElseIf ini = D("B", 0) Then
                    str = D("B", -1) + Strings.Right(str, Len(str) - 1)
                End If
                cboEsito.Text = str
            End If
        Else
            cboEsito.Text = ""
        End If
        cboEsito_Leave(Me, System.EventArgs.Empty)
        'Mosse
        j = InStr(str1, "AB[")
        ' With True, the value holds four-character points: characters 2 and 3 of each group are
        ' the coordinates. For example, "[pd][dp]" gives two stones, the first at x = 15, y = 3.
        If j > 0 Then HandicapSGF = ValoreCampoSGF(str1, j + 3, True) Else HandicapSGF = ""
        ' The handicap box is realigned to the number of AB stones only under AGA or Japanese
        ' rules and only when there are no AW stones. SelectedIndex + 1 is compared as the stone
        ' count.
        If Len(HandicapSGF) \ 4 <> cboHandicap.SelectedIndex + 1 And (cboRegole.Text = D("AGA", -1) Or cboRegole.Text = D("Japanese", -1)) And InStr(str1, "AW[") <= 0 Then SetHandicap(Len(HandicapSGF) \ 4)
        lstMosse.Rows.Clear()
        ' Only the cells up to NN1 on layer 0 are cleared, which are the ones the current board
        ' size uses.
        For i = 0 To NN1
            For j = 0 To NN1
                Partita.Stones(i, j, 0) = 0
            Next
        Next
        For i = 0 To Len(HandicapSGF) \ 4 - 1
            x = AscW(Mid(HandicapSGF, i * 4 + 2, 1)) - AscW("a")
            y = AscW(Mid(HandicapSGF, i * 4 + 3, 1)) - AscW("a")
            If x >= 0 And y >= 0 And x <= NN1 And y <= NN1 Then
                ' Setup stones get an empty first cell, so they carry no move number.
                lstMosse.Rows.Add("", " " + D("B", -1) + ": " + XY2Go(x, y, -1))
                Partita.Stones(x, y, 0) = 1
            End If
        Next
        j = InStr(str1, "AW[")
        If j > 0 Then BiancheSGF = ValoreCampoSGF(str1, j + 3, True) Else BiancheSGF = ""
        For i = 0 To Len(BiancheSGF) \ 4 - 1
            x = AscW(Mid(BiancheSGF, i * 4 + 2, 1)) - AscW("a")
            y = AscW(Mid(BiancheSGF, i * 4 + 3, 1)) - AscW("a")
            If x >= 0 And y >= 0 And x <= NN1 And y <= NN1 Then
                lstMosse.Rows.Add("", " " + D("W", -1) + ": " + XY2Go(x, y, -1))
                ' A white setup stone never replaces a black one already on that point.
                If Partita.Stones(x, y, 0) = 0 Then Partita.Stones(x, y, 0) = -1
            End If
        Next
        Mosse = 0
        ' By default the scan stops near the end of the string. If any ";W[" exists, the scan
        ' stops at the first ")" after it. For "(;B[dd];W[pp](;B[dp])(;B[pd]))" the moves read are
        ' dd, pp and dp, and the second branch is ignored.
        k = Len(str1) - 3
        j = InStr(UCase(str1), ";W[")
        If j > 0 Then If InStr(j, str1, ")") > 0 Then k = InStr(j, str1, ")")
        For i = 1 To k - 2
            If Mid(str1, i, 3) = ";W[" Or Mid(str1, i, 3) = ";B[" Then
                'Inizia il moves
                Mosse += 1
                ' The three padding spaces make Mid return six characters even at the end of the
                ' string, for example ";B[dd]", with the coordinates in characters 4 and 5.
                str = Mid(str1 + "   ", i, 6)
                x = AscW(Mid(str, 4, 1)) - AscW("a")
                y = AscW(Mid(str, 5, 1)) - AscW("a")
                ' ";B[]" and ";W[tt]" are passes. They set x and y to -1, so the move is listed
                ' but no stone is placed.
                If Mid(str, 3, 2) = "[]" Or Strings.Right(str, 4) = "[tt]" Then
                    x = -1
                    y = -1
                End If
                'x, y adesso contengono le coordinate della mossa "Mosse, Numero"
                If Mid(str1, i, 3) = ";W[" Then
                    'bianco
                    str = " " + D("W", -1) + ": "
                    Colore = -1
                Else
                    'nero
                    str = " " + D("B", -1) + ": "
                    Colore = 1
                End If
                ' The format gives labels such as "  007.", which MostraCella searches for.
                lstMosse.Rows.Add(Format(Mosse, "  000") + ".", str + XY2Go(x, y, -1))
                ' Off-board coordinates still get a list row but never touch the board.
                If x >= 0 And y >= 0 And x <= NN1 And y <= NN1 Then
                    If Partita.Stones(x, y, 0) = 0 Then
                        Partita.Stones(x, y, 0) = Colore
                        CheckCatture(x, y, 0, True)
                    Else
                        'non considero una mossa sullo stesso posto
                        lstMosse.Item(1, lstMosse.Rows.Count - 2).Style.BackColor = Color.Red
                        lstMosse.Item(1, lstMosse.Rows.Count - 2).Style.ForeColor = Color.Yellow
                    End If
                End If
            End If
        Next
        lstMosse.CurrentCell = lstMosse.Rows(lstMosse.Rows.Count - 1).Cells(1)
        lstMosse.FirstDisplayedScrollingRowIndex = lstMosse.Rows.Count - 1
        Status = "End"
        FileAttuale = Nothing
        ' The index passed is that of the last coordinates parsed. For x = 3, y = 15 on a 19 board
        ' it is 3 + 285 = 288, and after a final pass it is -1 - 19 = -20.
        DisegnaSGF(x + y * NxN)
        ' Create needs at least one row besides the last row and either SGF or Kifu output
        ' checked.
        If lstMosse.Rows.Count > 1 Then cmdCreate.Enabled = chkSGF.Checked Or chkKifu.Checked Else cmdCreate.Enabled = False
        lblToolTip.Tag = "Show"
        tipInfo.SetToolTip(cmdAggiungi, D("Insert new row in the selected position", -1))
        MostraCella(-2)
        Exit Sub

OpenSGF_Error:
        ' Code 666 gives the corrupt-contents text. Any other error shows its number and
        ' description. The form is then reset through ResetGlobale.
        If Err().Number = 666 Then
            str = D("Error: the file contents are corrupt.", -1)
        Else
            str = D("Error ", -1) + CStr(Err().Number) + ":" + vbCrLf + Err().Description
        End If
        str += vbCrLf + vbCrLf + D("It is impossible to load the file:", -1) + vbCrLf + """" + FileSGF + """"
        MsgBox(str, MsgBoxStyle.Exclamation, "PhotoKifu")
        On Error GoTo 0
        ResetGlobale()
    End Sub

    Private Sub MassimizzaForm()
        ' The window state and bounds are stored in FormStatus(0 to 4) before any change. DoEvents
        ' lets the maximize take effect before the caller goes on.
        FormStatus(0) = WindowState : FormStatus(1) = Left : FormStatus(2) = Top : FormStatus(3) = Width : FormStatus(4) = Height
        If chkMassimizza.Checked Then
            If WindowState <> FormWindowState.Maximized Then WindowState = FormWindowState.Maximized
            Application.DoEvents()
        End If
    End Sub

    Private Function Minimo(ByVal ParamArray dati As Integer()) As Integer
        Dim i, t As Integer
        ' An empty argument list makes dati(0) throw, so at least one value is required.
        t = dati(0)
        For i = 1 To UBound(dati)
            If dati(i) < t Then t = dati(i)
        Next
        Return t
    End Function

    Private Function Modulo(ByVal P1 As PointF, Optional ByVal P0 As PointF = Nothing) As Double
        ' P0 defaults to the zero PointF, so a single argument gives the distance from the origin;
        ' for example, (3, 4) gives 5.
        Modulo = Math.Sqrt((P1.X - P0.X) * (P1.X - P0.X) + (P1.Y - P0.Y) * (P1.Y - P0.Y))
    End Function

    Private Function MossaOK(ByVal mossa As Point, Optional ByVal Colore As Integer = 0) As Boolean
        Dim i As Integer
        i = 0
        ' Slot bookkeeping happens only in photo mode, that is, when the first file is not an SGF.
        If txtPrimoFile.Text.ToLower.EndsWith(".sgf") = False Then
            ' The first Quante slots hold this photo's moves (a move on the first column has X = 0).
            Do While i < Partita.Quante(Numero)
                i += 1
                ' The loop leaves i equal to Quante(Numero), so ten slots (0 to 9) fit. An
                ' eleventh move is refused before anything is recorded.
                If i > 9 Then
                    MsgBox(D("Too many moves in the same photo!", -1), MsgBoxStyle.Critical, D("PhotoKifu - Elaboration", -1))
                    Return False
                End If
            Loop
            Partita.Ins(Numero, i).X = mossa.X
            Partita.Ins(Numero, i).Y = mossa.Y
            ' For example, with Mosse = 20 and two moves already in this photo, the move goes to
            ' slot 2, Precedenti becomes 17 and Quante becomes 3.
            Partita.Precedenti(Numero) = Mosse - i - 1
            Partita.Quante(Numero) = i + 1
        End If

        If Manuale = False Then
            lstMosse.Rows.Add(Format(Mosse, "  000") + ".", " " + XY2Go(mossa.X, mossa.Y, Mosse))
            ' The Tag links the row to the photo number Numero.
            lstMosse.Rows.Item(lstMosse.Rows.Count - 2).Tag = Numero
            lstMosse.CurrentCell = lstMosse.Rows(lstMosse.Rows.Count - 2).Cells(1)
            lstMosse.FirstDisplayedScrollingRowIndex = lstMosse.Rows.Count - 2
        End If

        If mossa.X <> -1 Then
            ' With no colour given, ColoreMossa(Mosse) decides: the localized white letter gives
            ' -1 and anything else gives 1 (black).
            If Colore = 0 Then
                If ColoreMossa(Mosse) = D("W", -1) Then Partita.Stones(mossa.X, mossa.Y, Numero) = -1 Else Partita.Stones(mossa.X, mossa.Y, Numero) = 1
            Else
                Partita.Stones(mossa.X, mossa.Y, Numero) = Colore
            End If
            ' Captures are removed before the suicide check, in line with Go's rule that a move's
            ' captures are taken before its own liberties are judged.
            CheckCatture(mossa.X, mossa.Y, Numero, True)
            CheckSuicidio(mossa.X, mossa.Y, Numero, True)
        End If

        ' The counter advances for passes too. True means the move was accepted.
        Mosse += 1
        Return True
    End Function

    Private Sub MostraCella(ByVal m As Integer)
        Dim i As Integer
        ' Errors are ignored here, for example selecting a row in an empty grid.
        On Error Resume Next
        Select Case m
            Case 0
                lstMosse.CurrentCell = lstMosse.Rows(0).Cells(1)
                lstMosse.FirstDisplayedScrollingRowIndex = 0
            Case -1
                lstMosse.CurrentCell = lstMosse.Rows(lstMosse.Rows.Count - 1).Cells(1)
                lstMosse.FirstDisplayedScrollingRowIndex = lstMosse.Rows.Count - 1
            ' -2 selects the row above the last, and only if such a row exists.
            Case -2 'semaforo
                If lstMosse.Rows.Count > 1 Then
                    lstMosse.CurrentCell = lstMosse.Rows(lstMosse.Rows.Count - 2).Cells(1)
                    lstMosse.FirstDisplayedScrollingRowIndex = lstMosse.Rows.Count - 2
                End If
            Case Else
                With lstMosse
                    ' If no label matches, the loop ends with i = Rows.Count - 1, so the last row
                    ' is selected.
                    For i = 0 To .Rows.Count - 2
                        If CStr(.Item(0, i).Value) = Format(m, "  000") + "." Then Exit For
                    Next
                    .CurrentCell = .Rows(i).Cells(1)
                    .FirstDisplayedScrollingRowIndex = i
                End With
        End Select
        On Error GoTo 0
    End Sub

    Private Sub MostraPreRisultati(ByVal PreRisultati As String)
        fraInformazioni.Enabled = False : fraPartita.Enabled = False : lstMosse.Enabled = False
        cmdAggiungi.Enabled = False : cmdTogli.Enabled = False
        ' cmdOK serves as a message panel while the result is computed. DoEvents repaints it
        ' before the caller's long work starts.
        cmdOK.Text = PreRisultati + vbCrLf + vbCrLf + D("The estimated result of the game is: ", -1) + vbCrLf + D("evaluation in progress... please, wait!", -1)
        cmdOK.Enabled = False : cmdOK.Visible = True
        Application.DoEvents()
    End Sub

    Private Sub MostraRisultati(ByVal Risultati As String)
        cmdOK.Text = Risultati
        cmdOK.Enabled = True : cmdOK.Visible = True
        ' The form polls every Pausa milliseconds, staying responsive, until cmdOK is made
        ' invisible elsewhere.
        While cmdOK.Visible = True
            Application.DoEvents()
            Thread.Sleep(Pausa)
        End While
        fraInformazioni.Enabled = True : fraPartita.Enabled = True : lstMosse.Enabled = True
        cmdAggiungi.Enabled = True : cmdTogli.Enabled = True
        If lstMosse.Rows.Count > 1 Then cmdCreate.Enabled = chkSGF.Checked Or chkKifu.Checked Else cmdCreate.Enabled = False
    End Sub

    Private Function NoCaratteriVietati(ByVal a As Char) As Char
        ' The quote, the characters Windows forbids in file names, and square brackets all become
        ' vbNullChar, so the caller can drop them.
        If a = CChar("""") Or InStr("\/:*?<>|[]", a) > 0 Then a = vbNullChar
        Return a
    End Function

    Private Function NomeFileDaDettagli() As String
        Dim str As String
        Dim pos As Integer

        ' The loop leaves pos at the last backslash (1-based, 0 if none). The Max below also
        ' allows for a later slash.
        pos = InStr(txtPrimoFile.Text, "\")
        Do While InStr(pos + 1, txtPrimoFile.Text, "\") > 0
            pos = InStr(pos + 1, txtPrimoFile.Text, "\")
        Loop
        ' Under Mono a chosen or dropped file has "/" separators: the files go beside it all the same.
        pos = Math.Max(pos, InStrRev(txtPrimoFile.Text, "/"))

        str = "PhotoKifu"
        ' Each later test overrides the earlier ones, so the priority is title, then event (with
        ' round), then place/date, then players, then "PhotoKifu". Event "Cup" with round "3"
        ' gives "Cup - 3".
        If Trim(txtBianco.Text) <> "" And Trim(txtNero.Text) <> "" Then str = Trim(txtBianco.Text) + " - " + Trim(txtNero.Text)
        If Trim(txtLuogo.Text) <> "" Or Trim(txtData.Text) <> "" Then str = Trim(txtLuogo.Text + " " + txtData.Text)
        If Trim(txtEvento.Text) <> "" Then
            str = Trim(txtEvento.Text)
            If Trim(txtTurno.Text) <> "" Then str = Trim(txtEvento.Text + " - " + txtTurno.Text)
        End If
        If Trim(txtTitolo.Text) <> "" Then str = Trim(txtTitolo.Text)

        ' The name goes in the first file's folder, separator included, or in HomePath when the
        ' path has no folder. No extension is added.
        If pos > 0 Then
            str = Strings.Left(txtPrimoFile.Text, pos) + str
        Else
            str = HomePath + str
        End If

        Return str
    End Function

    Private Function NomeFileNuovo(ByVal NomeBaseSenzaQuadra As String, ByVal EstensioneConPunto As String) As String
        Dim i As Integer = 1
        ' The free name is the base plus "]", or else the base plus "-01]", "-02]" and so on. For
        ' example, "Game [x" gives "Game [x].sgf" and then "Game [x-01].sgf".
        If File.Exists(NomeBaseSenzaQuadra + "]" + EstensioneConPunto) Then
            Do While File.Exists(NomeBaseSenzaQuadra + "-" + Format(i, "00") + "]" + EstensioneConPunto)
                i += 1
            Loop
            Return NomeBaseSenzaQuadra + "-" + Format(i, "00") + "]" + EstensioneConPunto
        End If
        Return NomeBaseSenzaQuadra + "]" + EstensioneConPunto
    End Function

    Private Function NormalizzaHSB(ByVal c As Color, Optional ByVal MinS As Double = -1, Optional ByVal MinB As Double = -1) As Color
        'Normalizza una penna e ne aumenta la saturazione sotto una certa soglia
        Dim h, s, b, r, g, v As Double

        h = c.GetHue
        s = c.GetSaturation
        b = c.GetBrightness
        ' GetSaturation and GetBrightness are HSL values: they become the HSV ones the conversion
        ' below takes.
        Dim Valore As Double = b + s * Math.Min(b, 1 - b)
        ' For pure red, L = 0.5 and S = 1, so Valore = 0.5 + 0.5 = 1 and the HSV saturation is
        ' 2·(1 − 0.5) = 1. A grey keeps saturation 0 and V = L.
        If Valore > 0 Then s = 2 * (1 - b / Valore) Else s = 0
        b = Valore

        ' A minimum applies only when it is in (0, 1]. The default -1 leaves the value unchanged.
        If MinS > 0 And MinS <= 1 Then
            If s < MinS Then s = MinS
        End If

        If MinB > 0 And MinB <= 1 Then
            If b < MinB Then b = MinB
        End If

        If s = 0 Then
            r = b
            g = b
            v = b
        Else
            Dim tempH As Double = h / 60.0
            ' Hue lies in [0, 360), so i is one of the sectors 0 to 5. For hue 120 with s = b = 1,
            ' i = 2 and f = 0, which gives (0, 1, 0), that is pure green.
            Dim i As Integer = Math.Floor(tempH)
            Dim f As Double = tempH - i
            Dim p As Double = b * (1 - s)
            Dim q As Double = b * (1 - (s * f))
            Dim t As Double = b * (1 - (s * (1 - f)))

            Select Case i
                Case 0
                    r = b
                    g = t
                    v = p
                Case 1
                    r = q
                    g = b
                    v = p
                Case 2
                    r = p
                    g = b
                    v = t
                Case 3
                    r = p
                    g = q
                    v = b
                Case 4
                    r = t
                    g = p
                    v = b
                Case 5
                    r = b
                    g = p
                    v = q
            End Select
        End If

        ' The 0–1 components are scaled to 0–255 and implicitly rounded to Integer.
        Return Color.FromArgb(r * 255, g * 255, v * 255)
    End Function

    Private Sub OutlinedPrint(ByRef gr As Graphics, ByRef f As Font, ByVal Testo As String, ByVal Punto As Point, Optional ByVal Nero As Boolean = True)
        Dim i, j As Integer
        ' White copies drawn at the four diagonal one-pixel offsets form a halo. With Nero false,
        ' only the halo is drawn.
        For i = -1 To 1 Step 2
            For j = -1 To 1 Step 2
                gr.DrawString(Testo, f, Brushes.White, Punto.X + i, Punto.Y + j)
            Next
        Next
        If Nero = True Then gr.DrawString(Testo, f, Brushes.Black, Punto.X, Punto.Y)
    End Sub

    Private Function PdV() As Point7D
        Dim LatoOrtVero As Integer = -1
        Dim LatoOrtTest() As Double = {1.0771349862258954, _
                                       0.928388746803069, _
                                       1.0381483069009858, _
                                       0.9632535094962841, _
                                       1.0}
        Dim DistanzaQuadrato(UBound(LatoOrtTest)) As Double
        Dim Minimo As Double = Double.PositiveInfinity
        Dim puntiv(UBound(LatoOrtTest)) As Point7D

        ' Each candidate side ratio is fitted by PdVMain and scored by PdVNorma. The lowest score
        ' wins, and on a tie the first candidate is kept.
        For i As Integer = 0 To UBound(LatoOrtTest)
            puntiv(i) = PdVMain(LatoOrtTest(i))
            DistanzaQuadrato(i) = PdVNorma(puntiv(i), LatoOrtTest(i))
        Next

        For i As Integer = 0 To UBound(LatoOrtTest)
            If DistanzaQuadrato(i) < Minimo Then
                Minimo = DistanzaQuadrato(i)
                LatoOrtVero = i
            End If
        Next

        LatoOrtogonale = LatoOrtTest(LatoOrtVero)

        ' SG receives a point for every intersection, computed by ShiftLocale from the winning
        ' fit.
        For x As Integer = 0 To NN1
            For y As Integer = 0 To NN1
                SG(x, y) = ShiftLocale(puntiv(LatoOrtVero), x, y, 1 / 6)
            Next
        Next

        PdV = puntiv(LatoOrtVero)
    End Function
End Class
