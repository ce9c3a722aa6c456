' Provides English/Italian text translation for the program, plus a few shared globals: a version
' string, the current language index and a natural-order string comparison from the Windows shell.
' Dizionari must run once to fill DictIT, which is keyed by the English text. D then turns an
' English key into the text for a chosen language, and DKey turns displayed text back into its
' English key. Both fall back to the global L when no valid language index is passed. Both need
' DictIT to be filled first, because even the English result depends on the key being present.
' Option Strict On forbids implicit narrowing conversions and late binding in the module.
Option Strict On

Module modPhotoKifu
    Public HomePath As String

    ''' <summary>
    ''' Language indices run from 0 upward and are used as Select Case labels in D and DKey; a new
    ''' language needs a constant here, a raise of LingueTotali, a dictionary of its own and a Case
    ''' branch in both functions.
    ''' </summary>
    Public Const en As Integer = 0
    Public Const it As Integer = 1
    ''' <summary>
    ''' Count of languages and the exclusive upper bound of a valid index, so 0 and 1 are accepted
    ''' and anything else is replaced by L.
    ''' </summary>
    Public Const LingueTotali As Integer = 2
    Public Const Pausa As Integer = 15
    ''' <summary>
    ''' Binds the shlwapi comparison that treats runs of digits as numbers, so "Photo2" sorts before
    ''' "Photo10"; it returns a negative, zero or positive integer like other string comparers.
    ''' </summary>
    Public Declare Unicode Function StrCmpLogicalW Lib "shlwapi.dll" (ByVal s1 As String, ByVal s2 As String) As Integer
    Public Versione As String = Format(My.Application.Info.Version.Major, "") & "." & Format(My.Application.Info.Version.Minor, "") & "." & Format(My.Application.Info.Version.Build, "")

    ''' <summary>
    ''' Current language index, used whenever D or DKey gets a negative or too-large index,
    ''' including the default -1; it starts as English.
    ''' </summary>
    Public L As Integer = en
    ''' <summary>
    ''' Maps each English UI string, used verbatim as the key, to its Italian text; keys are case-
    ''' and space-sensitive, so " and " and "and" would be different entries.
    ''' </summary>
    Public DictIT As New Dictionary(Of String, String)

    ''' <summary>
    ''' Translates an English key into the language given by Lingua, or into L when Lingua is
    ''' omitted or out of range; an empty key gives "".
    ''' </summary>
    Public Function D(ByVal DKey As String, Optional ByVal Lingua As Integer = -1) As String
        'all the possible languages are listed
        D = ""
        ' Or evaluates both comparisons, which is harmless here; for example D("Pass", 5) is
        ' treated as D("Pass", L).
        If Lingua < 0 Or Lingua >= LingueTotali Then Lingua = L
        If DKey <> "" Then
            Select Case Lingua
                Case en
                    ' Inside D the name DKey is the parameter, not the reverse-lookup function, so
                    ' this returns the key text itself. English output therefore requires the key
                    ' to be in DictIT: D("Pass", en) gives "Pass", while a key absent from DictIT
                    ' gives "". The language-name key is special-cased because its Italian entry
                    ' holds "Italiano".
                    If DKey = "PhotoKifu_Language" Then D = "English" Else If DictIT.ContainsKey(DKey) Then D = DKey
                Case it
                    ' Uses the dictionary indexer directly, so the key must be present in DictIT;
                    ' for example D("Black", it) gives "Nero".
                    D = DictIT(DKey)
            End Select
        End If
    End Function
    ''' <summary>
    ''' Fills DictIT with every English/Italian pair. It must run before D or DKey return anything
    ''' useful, and only once: Dictionary.Add raises ArgumentException on a key that already exists,
    ''' so a second call or a duplicated key below stops at that line.
    ''' </summary>
    Public Sub Dizionari()
        'all the couples are listed
        DictIT.Add("PhotoKifu_Language", "Italiano")
        ' Keys with leading or trailing spaces are fragments meant to be joined with other text;
        ' the spaces belong to the key and must match exactly.
        DictIT.Add(" -- 0.  Table of Contents", " -- 0.  Sommario")
        ' Identity entries such as "  N.", "&OK" or "0" exist because English output is produced
        ' only for keys found in DictIT; removing one makes D return "" for it in English.
        DictIT.Add("  N.", "  N.")
        DictIT.Add(" and ", " e ")
        DictIT.Add(" by ", " di ")
        DictIT.Add(" Game analysis saving was cancelled by user.", " Salvataggio dell'analisi della partita annullato dall'utente.")
        DictIT.Add(" handicap stones were declared, yet none was found.", " pietre di handicap sono state impostate, ma non ne è stata trovata alcuna.")
        DictIT.Add(" handicap stones were declared, yet they are ", " pietre di handicap sono state impostate, ma ne sono state trovate ")
        DictIT.Add(" is a suicide, which is not allowed by declared rules (they will be ignored).", " è una mossa suicida, non ammessa dalle regole impostate (che saranno ignorate).")
        ' The key itself contains vbCrLf, so a lookup must join the same pieces with the same line
        ' break to match. The "###" marker is kept in the translation too.
        DictIT.Add(" made suicide (###), which is not allowed by declared rules." & vbCrLf & "The game should end here, with the defeat of ", " ha effettuato una mossa suicida (###), non ammessa dalle regole." & vbCrLf & "La partita dovrebbe terminare qua, con la sconfitta di ")
        DictIT.Add(" making a total of ", " per un totale di ")
        DictIT.Add(" passed", " passa")
        DictIT.Add(" pictures has been examined", " fotografie sono state esaminate")
        DictIT.Add("1 picture has been examined", "È stata esaminata 1 fotografia")
        DictIT.Add(" point", " punto")
        DictIT.Add(" points", " punti")
        DictIT.Add(" second.", " secondo.")
        DictIT.Add(" seconds.", " secondi.")
        DictIT.Add(" WARNING! ", " ATTENZIONE! ")
        DictIT.Add("&Game details", "&Dettagli della partita")
        DictIT.Add("&OK", "&OK")
        DictIT.Add("(area scoring", "(conteggio della superficie")
        DictIT.Add("(territory scoring", "(conteggio del territorio")
        DictIT.Add("0", "0")
        DictIT.Add("AGA", "AGA")
        DictIT.Add("Black", "Nero")
        ' In Italian Black is Nero, so "B" becomes "N" and result strings like "B+R" become "N+A".
        DictIT.Add("B", "N")
        DictIT.Add("B+", "N+")
        DictIT.Add("B+F", "N+F")
        DictIT.Add("B+Forfeit", "N+Forfeit")
        DictIT.Add("B+R", "N+A")
        DictIT.Add("B+Resign", "N+Abbandono")
        DictIT.Add("B+T", "N+T")
        DictIT.Add("B+Time", "N+Tempo")
        DictIT.Add("Byo-yomi:", "Byo-yomi:")
        DictIT.Add("Chinese", "Cinesi")
        DictIT.Add("Date (yyyy-mm-dd):", "Data (aaaa-mm-gg):")
        DictIT.Add("Date: ", "Data: ")
        DictIT.Add("Draw", "Patta")
        DictIT.Add("DP&I:", "DP&I:")
        DictIT.Add("Event: ", "Evento: ")
        DictIT.Add("evaluation in progress... please, wait!", "calcolo in corso... si prega di attendere!")
        DictIT.Add("GOE", "GOE")
        DictIT.Add("Handicap", "Handicap")
        DictIT.Add("http://creativecommons.org/licenses/by-nc-nd/4.0/", "http://creativecommons.org/licenses/by-nc-nd/4.0/deed.it")
        DictIT.Add("Japanese", "Giapponesi")
        DictIT.Add("Komi:", "Komi:")
        DictIT.Add("Game name:", "Nome della partita:")
        DictIT.Add("Main time (seconds):", "Tempo principale (sec.):")
        DictIT.Add("moves", "mosse")
        DictIT.Add("NZ", "Neozelandesi")
        DictIT.Add("Pass", "Passo")
        DictIT.Add("Passes:", "Passi:")
        DictIT.Add("Place:", "Luogo:")
        DictIT.Add("Please, select a suitable set of rules.", "Si prega di selezionare un regolamento appropriato.")
        DictIT.Add("Result:", "Esito:")
        DictIT.Add("Round:", "Turno:")
        DictIT.Add("Rules:", "Regole:")
        DictIT.Add("Spacing:", "Spaziatura:")
        DictIT.Add("Team:", "Squadra:")
        DictIT.Add("The estimated result of the game is: ", "L'esito stimato della partita è: ")
        DictIT.Add("The game was possibly resigned or suspended.", "Probabilmente la partita è stata abbandonata o non si è conclusa.")
        DictIT.Add("The result of the game can not be estimated!", "Impossibile stimare l'esito della partita!")
        DictIT.Add("Time: ", "Tempo: ")
        DictIT.Add("Void", "Sospesa")
        ' White is Bianco in Italian, so English "W" becomes "B". Italian "B" therefore means
        ' White, and DKey("B", it) returns "W", not "B".
        DictIT.Add("W", "B")
        DictIT.Add("White", "Bianco")
        DictIT.Add("W+", "B+")
        DictIT.Add("W+F", "B+F")
        DictIT.Add("W+Forfeit", "B+Forfeit")
        DictIT.Add("W+R", "B+A")
        DictIT.Add("W+Resign", "B+Abbandono")
        DictIT.Add("W+T", "B+T")
        DictIT.Add("W+Time", "B+Tempo")
        ' In a WinForms label "&" marks the access key and "&&" shows a literal ampersand, so both
        ' texts keep the doubled form and each has its own single "&" mnemonic.
        DictIT.Add("&First file (double click for searching or drag&&drop):", "&Primo file (doppio click per cercare o drag&&drop):")
        DictIT.Add("&Last file (double click for searching or drag&&drop):", "&Ultimo file (doppio click per cercare o drag&&drop):")
        DictIT.Add("Abnormal situation.", "Situazione anomala.")
        DictIT.Add("Abnormal situations management", "Gestione situazioni anomale")
        DictIT.Add("About PhotoKifu", "Informazioni su PhotoKifu")
        DictIT.Add("Always show coordinates and recognized stones", "Mostra sempre le coordinate e le pietre riconosciute")
        DictIT.Add("Automatically maximise/demaximise the main window", "Massimizza/demassimizza automaticamente la finestra principale")
        DictIT.Add("Black move found (###), but it is White's turn", "Trovata una mossa di Nero (###), ma tocca a Bianco.")
        DictIT.Add("Black wins by ", "Nero vince di ")
        DictIT.Add("Create SGF file and/or kifu", "Creazione file SGF e/o Kifu")
        DictIT.Add("Creating kifu. Please wait...", "Creazione del kifu. Attendere prego...")
        DictIT.Add("Creating kifu.", "Creazione del kifu.")
        DictIT.Add("Currently analysed photo (###)", "Foto attualmente elaborata (###)")
        DictIT.Add("Data entry.", "Immissione dati.")
        DictIT.Add("Declared rules will be ignored.", "Le regole impostate saranno ignorate.")
        DictIT.Add("Discard photo", "Scartare la foto")
        DictIT.Add("Display (enabling these options will slow down PhotoKifu)", "Visualizzazione (attivare queste opzioni rallenterà PhotoKifu)")
        ' File names such as this image and the ReadMe below are also looked up through D, so each
        ' language can point to its own file.
        DictIT.Add("Donate.png", "Donazione.png")
        DictIT.Add("Error ", "Errore ")
        DictIT.Add("Error: the file contents are corrupt.", "Errore: il contenuto del file è corrotto.")
        DictIT.Add("Exit PhotoKifu", "Chiusura di PhotoKifu")
        DictIT.Add("Fast forward 10 photos", "Avanza di 10 foto")
        DictIT.Add("First photo", "Prima foto")
        DictIT.Add("Four moves found: ", "Trovate quattro mosse: ")
        DictIT.Add("Game analysis already existing in the file:", "L'analisi della partita era già esistente nel file:")
        DictIT.Add("Game analysis saved in the file:", "L'analisi della partita è stata salvata nel file:")
        DictIT.Add("Game options", "Opzioni della partita")
        DictIT.Add("Ignore photo (it could be a duplicate of the previous one)", "Ignorare la foto (potrebbe essere un duplicato della precedente)")
        DictIT.Add("Insert new row in the selected position", "Inserimento riga nella posizione selezionata")
        DictIT.Add("It is impossible to load the file:", "Impossibile caricare il file:")
        DictIT.Add("It is impossible to save the analysis of the game.", "Impossibile salvare l'analisi della partita.")
        DictIT.Add("It is not ###'s turn anymore.", "Non è più il turno di ###.")
        DictIT.Add("Last photo", "Ultima foto")
        DictIT.Add("Load SGF file", "Caricamento file SGF")
        ' This Italian value is the same as the one for "Load SGF file", so DKey can return only
        ' one of the two English keys for it: whichever the loop meets first.
        DictIT.Add("Loading SGF file", "Caricamento file SGF")
        DictIT.Add("Locating goban position.", "Riconoscimento della posizione del goban.")
        DictIT.Add("Looking for player's moves.", "Riconoscimento delle mosse.")
        DictIT.Add("Move ", "La mossa ")
        DictIT.Add("Move", "Mossa")
        DictIT.Add("Next photo", "Foto successiva")
        DictIT.Add("No moves found.", "Nessuna mossa trovata.")
        DictIT.Add("One move found: ", "Trovata una mossa: ")
        DictIT.Add("Open file", "Scelta file")
        DictIT.Add("Outside", "Esterno")
        DictIT.Add("Pause between pictures: ", "Pausa tra le foto: ")
        DictIT.Add("Photo number ......: ", "Numero fotografia .: ")
        DictIT.Add("Photo ", "Foto ")
        ' Both markers "###" and "#T#" appear unchanged in the translation, so the same text
        ' replacement works on either language.
        DictIT.Add("Photo ### (out of #T#)", "Foto ### (su #T#)")
        DictIT.Add("PhotoKifu - Elaboration", "PhotoKifu - Elaborazione")
        DictIT.Add("PhotoKifu can NOT open the user manual", "PhotoKifu NON riesce a aprire il manuale dell'utente")
        DictIT.Add("PhotoKifu completed the processing of the game.", "PhotoKifu ha terminato l'elaborazione della partita.")
        DictIT.Add("PhotoKifu options", "Opzioni di PhotoKifu")
        DictIT.Add("Previous photo", "Foto precedente")
        DictIT.Add("Press <Yes> to overwrite it, <No> to save it with another name, <Cancel> to cancel.", "Premere <Sì> per sovrascriverlo, <No> per salvare in un altro file, <Annulla> per annullare il salvataggio.")
        DictIT.Add("Processing completed.", "Elaborazione terminata.")
        DictIT.Add("ReadMe.EN", "ReadMe.IT")
        DictIT.Add("Realign the grid on the goban and reanalyse photo", "Ricalibrare la griglia del goban e ripetere l'analisi della foto")
        DictIT.Add("Reanalyse photo", "Ripetere l'analisi della foto")
        DictIT.Add("Remove selected row", "Rimozione riga selezionata")
        DictIT.Add("Repetitions:", "Ripetizioni:")
        DictIT.Add("Restart processing to refresh the display", "Riavviare l'elaborazione per aggiornare la visualizzazione")
        DictIT.Add("Restore it from a distribution of PhotoKifu v", "Ripristinarlo da una distribuzione di PhotoKifu v")
        DictIT.Add("Rewind 10 photos", "Indietreggia di 10 foto")
        DictIT.Add("Create &kifu", "Genera &kifu")
        DictIT.Add("Save game &analysis", "Salva &analisi della partita")
        DictIT.Add("Save &SGF file", "Salva file &SGF")
        DictIT.Add("Save &SGF file (in ", "Salva file &SGF (in ")
        DictIT.Add("Save analysis now", "Salva analisi adesso")
        DictIT.Add("Saving kifu.", "Salvataggio del kifu.")
        DictIT.Add("Selecting point of view for SGF file and/or kifu.", "Scelta del punto di vista per file SGF e/o kifu.")
        ' File-dialog filters alternate description and pattern, separated by "|". The Italian
        ' text keeps the same number of segments and the same patterns, and translates only the
        ' descriptions.
        DictIT.Add("SGF files|*.sgf|All files|*.*", "File SGF|*.sgf|Tutti i file|*.*")
        DictIT.Add("JPEG images|*.jpg;*.jpeg|All files|*.*", "Immagini JPEG|*.jpg;*.jpeg|Tutti i file|*.*")
        DictIT.Add("JPEG images|*.jpg;*.jpeg|PhotoKifu analyses|*.pk|All files|*.*", "Immagini JPEG|*.jpg;*.jpeg|Analisi di PhotoKifu|*.pk|Tutti i file|*.*")
        DictIT.Add("Show pictures during processing", "Mostrare le foto durante l'elaborazione")
        DictIT.Add("Show rectified pictures", "Mostra foto rettificate")
        DictIT.Add("Start/pause processing", "Avvio/pausa elaborazione")
        DictIT.Add("Terminate processing", "Termine elaborazione")
        DictIT.Add("The analysis of this game up to this position was previously saved in the file ", "Esiste già un salvataggio dell'analisi di questa partita, in questa posizione, nel file ")
        DictIT.Add("The kifu can not be saved.", "Non è stato possibile creare il kifu.")
        DictIT.Add("Kifu saved at the address:", "Il kifu è stato creato all'indirizzo:")
        DictIT.Add("The SGF file can not be saved.", "Non è stato possibile creare il file SGF.")
        DictIT.Add("SGF file saved at the address:", "Il file SGF è stato creato all'indirizzo:")
        DictIT.Add("Three moves found: ", "Trovate tre mosse: ")
        DictIT.Add("Too many moves in the same photo!", "Troppe mosse nella stessa foto!")
        DictIT.Add("Two moves found: ", "Trovate due mosse: ")
        DictIT.Add("Two moves expected, only one found: ", "Attese due mosse, trovata una sola: ")
        DictIT.Add("Two moves found", "Trovate due mosse")
        DictIT.Add("Two moves found, both of White: ", "Trovate due mosse, entrambe di Bianco: ")
        DictIT.Add("Two moves found, both of Black: ", "Trovate due mosse, entrambe di Nero: ")
        DictIT.Add("&User manual", "&Manuale utente")
        ' The "?.?.?" part is kept as it is in both languages, matching the three-part shape of
        ' Versione.
        DictIT.Add("Version ?.?.? for Windows operating systems", "Versione ?.?.? per sistemi operativi Windows")
        DictIT.Add("Warning!", "Attenzione!")
        DictIT.Add("White move found (###), but it is Black's turn", "Trovata una mossa di Bianco (###), ma tocca a Nero.")
        DictIT.Add("White wins by ", "Bianco vince di ")
        DictIT.Add("Abnormal situation. Analysis of the game not saved.", "Situazione anomala. Impossibile salvare l'analisi della partita.")
        DictIT.Add("Abnormal situation. Analysis up to this position saved.", "Situazione anomala. L'analisi della partita è stata salvata.")
        DictIT.Add("Abnormal situation. Game analysis previously saved.", "Situazione anomala. L'analisi della partita era già salvata.")
        DictIT.Add("Language", "Lingua")
        DictIT.Add("Select with the mouse or arrow keys the point of view from which SGF file and/or kifu of the game will be created.", "Selezionare, con il mouse o i tasti freccia, il lato del goban dal punto di vista del quale verranno creati il file SGF e/o il kifu della partita.")
        DictIT.Add("Confirm only the first move (###) and carry on", "Confermare solo la prima mossa (###) e proseguire")
        DictIT.Add("Confirm both moves, with a pass in-between (###)", "Confermare entrambe le mosse, inserendo in mezzo un passo (###)")
        DictIT.Add("Confirm only the second move (###) and carry on", "Confermare solo la seconda mossa (###) e proseguire")
        DictIT.Add("Confirm move, preceded by Pass", "Confermare la mossa, preceduta da un passo")
        DictIT.Add("Confirm the first sequence (###) and carry on", "Confermare la prima sequenza (###) e proseguire")
        DictIT.Add("Confirm the second sequence (###) and carry on", "Confermare la seconda sequenza (###) e proseguire")
        DictIT.Add("Confirm the third sequence (###) and carry on", "Confermare la terza sequenza (###) e proseguire")
        DictIT.Add("Confirm the fourth sequence (###) and carry on", "Confermare la quarta sequenza (###) e proseguire")
        DictIT.Add("Confirm both moves and carry on", "Confermare entrambe le mosse e proseguire")
        ' A multi-line key built with vbCrLf; any change to the spacing or breaks of the English
        ' text must be made in this key too, or the lookup will not match.
        DictIT.Add("Click on a cell:" & vbCrLf & "in the left column to show the corresponding photo" & vbCrLf & "in the right column to highlight the move" & vbCrLf & "on the text of the move to edit it", "Fare click sulle celle:" & vbCrLf & "nella colonna sinistra per visualizzare la relativa foto" & vbCrLf & "nella colonna destra per evidenziare la mossa" & vbCrLf & "sul testo della mossa per modificarla")
        DictIT.Add("cm", "cm")
        DictIT.Add("in", "pollici")
        DictIT.Add("initial position", "posizione iniziale")
        DictIT.Add("pixel", "pixel")
        DictIT.Add("&Verify alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys.", "&Verificare che la griglia rossa coincida col goban e eventualmente correggere con il mouse e/o i tasti freccia.")
        DictIT.Add("&Width:", "La&rghezza:")
        DictIT.Add("; default komi: ", "; komi predefinito: ")
        DictIT.Add("; komi: ", "; komi: ")
        DictIT.Add("?", "?")
        DictIT.Add("<Esc> to change the grid (at the moment: ", "<Esc> per cambiare griglia (attualmente: ")
        DictIT.Add("<Esc> to restore the grid.", "<Esc> per ripristinare la griglia.")
        ' ControlChars.CrLf is the same two-character break as vbCrLf. Line breaks fall in
        ' different places in the two languages, so only the whole joined string serves as the
        ' key.
        DictIT.Add("Click or use the arrow keys" & ControlChars.CrLf & "for precisely pinpointing the" & ControlChars.CrLf & "corner of the grid (the red dot).", "Fare click o usare i tasti freccia per" & ControlChars.CrLf & "localizzare con precisione il vertice" & ControlChars.CrLf & "della griglia (il punto rosso).")
        DictIT.Add("Click to use the magnified area" & ControlChars.CrLf & "on the right or use the arrow keys" & ControlChars.CrLf & "for precisely pinpointing the" & ControlChars.CrLf & "corner of the grid (the red dot).", "Fare click per sfruttare l'ingrandimento" & ControlChars.CrLf & "a destra o usare i tasti freccia per" & ControlChars.CrLf & "localizzare con precisione il vertice" & ControlChars.CrLf & "della griglia (il punto rosso).")
        DictIT.Add(", computed spacing).", ", spaziatura calcolata).")
        DictIT.Add(", projective spacing).", ", spaziatura proiettiva).")
        DictIT.Add("### rules were declared, yet handicap stones are not placed on hoshi points.", "Sono state impostate le regole ###, ma le pietre di handicap non sono posizionate sugli hoshi.")
        DictIT.Add("White moved first and this is not compatible with declared rules (that will be ignored).", "La prima mossa è stata di Bianco e questo è incompatibile con le regole impostate (che saranno ignorate).")
        DictIT.Add("White moved first. Did Black pass?", "Bianco ha mosso per primo. Nero ha passato?")
        ' The report labels pad with dots to line up a column of values, and each language pads to
        ' its own width. Keys must still be matched character for character, dots and spaces
        ' included.
        DictIT.Add("White ....: ", "Bianco .....: ")
        DictIT.Add("White rank: ", "Rank Bianco : ")
        DictIT.Add("White team: ", "Team Bianco : ")
        DictIT.Add("Black ....: ", "Nero .......: ")
        DictIT.Add("Black rank: ", "Rank Nero ..: ")
        DictIT.Add("Black team: ", "Team Nero ..: ")
        DictIT.Add("Komi .....: ", "Komi .......: ")
        DictIT.Add("Handicap .: ", "Handicap ...: ")
        DictIT.Add("Rules ....: ", "Regole .....: ")
        DictIT.Add("Main time : ", "Tempo ......: ")
        DictIT.Add("Byo-yomi .: ", "Byo-yomi ...: ")
        DictIT.Add("Result ...: ", "Esito ......: ")
        DictIT.Add("Place ....: ", "Luogo ......: ")
        DictIT.Add("Date .....: ", "Data .......: ")
        DictIT.Add("Event ....: ", "Evento .....: ")
        DictIT.Add("Round ....: ", "Turno ......: ")
        DictIT.Add("Game name : ", "Nome partita: ")
        DictIT.Add("PK version .....: ", "Versione PK ..: ")
        DictIT.Add("First file .....: ", "Primo file ...: ")
        DictIT.Add("Last file ......: ", "Ultimo file ..: ")
        DictIT.Add("Processed photos: ", "Foto esaminate: ")
        DictIT.Add("First photo ....: ", "Prima foto ...: ")
        DictIT.Add("Goban ..........: ", "Goban ........: ")
        DictIT.Add("Spacing ........: Computed", "Spaziatura ...: Calcolata")
        DictIT.Add("Spacing ........: Projective", "Spaziatura ...: Proiettiva")
        DictIT.Add("Average colour .: ", "Colore medio .: ")
        DictIT.Add("Black stones ...: ", "Pietre Nere ..: ")
        DictIT.Add("White stones ...: ", "Pietre Bianche: ")
        DictIT.Add("Photo name ........: ", "Nome fotografia ...: ")
        DictIT.Add("Previous moves ....: ", "Mosse precedenti ..: ")
        DictIT.Add("Present moves .....: ", "Mosse presenti ....: ")
        DictIT.Add("Vertices ..........: ", "Vertici ...........: ")
        ' This key and the next one differ in more than "Yes"/"No", and each must be looked up in
        ' exactly the form written here.
        DictIT.Add("Discarded photo ...: Yes", "Foto scartata .....: Sì")
        DictIT.Add("Discarded photo....: No", "Foto scartata .....: No")
        ' Ordinal move labels run from first to ninth; a tenth would need its own entry, or D
        ' returns "" for it in English.
        DictIT.Add("First move", "Prima mossa")
        DictIT.Add("Second move", "Seconda mossa")
        DictIT.Add("Third move", "Terza mossa")
        DictIT.Add("Fourth move", "Quarta mossa")
        DictIT.Add("Fifth move", "Quinta mossa")
        DictIT.Add("Sixth move", "Sesta mossa")
        DictIT.Add("Seventh move", "Settima mossa")
        DictIT.Add("Eighth move", "Ottava mossa")
        DictIT.Add("Ninth move", "Nona mossa")
    End Sub

    ''' <summary>
    ''' Reverse lookup: finds the English key whose text in language Lingua equals DValue, falling
    ''' back to L for an invalid index. It returns "" when nothing matches or DValue is empty.
    ''' </summary>
    Public Function DKey(ByVal DValue As String, ByVal Lingua As Integer) As String
        'all the possible languages are listed
        DKey = ""
        If Lingua < 0 Or Lingua >= LingueTotali Then Lingua = L
        ' Leaving here returns the "" set just above, without scanning the dictionary.
        If DValue = "" Then Exit Function
        Select Case Lingua
            Case en
                ' English text is its own key, so it is returned unchanged only if DictIT has that
                ' key; "English" maps back to the language-name key, so DKey("English", en) gives
                ' "PhotoKifu_Language".
                If DValue = "English" Then DKey = "PhotoKifu_Language" Else If DictIT.ContainsKey(DValue) Then DKey = DValue
            Case it
                ' Values are not indexed, so this scans every pair until the first value match, in
                ' the dictionary's enumeration order. When several keys share one Italian value,
                ' only the first one met is returned.
                For Each pair As KeyValuePair(Of String, String) In DictIT
                    If pair.Value = DValue Then
                        DKey = pair.Key
                        ' Stops at the first match; without this exit a later pair with the same
                        ' value would overwrite the result.
                        Exit Function
                    End If
                Next pair
        End Select
    End Function
End Module
