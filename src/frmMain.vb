Imports Emgu.CV
Imports Emgu.CV.Structure

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' There are 19 column letters with no "I", so index 0 to 18 maps to a letter. For example,
    ''' index 7 gives "H" and index 8 gives "J".
    ''' </summary>
    Private Const Coord As String = "ABCDEFGHJKLMNOPQRST"
    Private Const DP As Integer = 48
    Private Const Giallo As Integer = 0
    Private Const LatoMax As Integer = 1600
    ''' <summary>
    ''' This starts at (-1, -1), which is outside every 0-based board index.
    ''' </summary>
    Private Passo As Point = New Point(-1, -1)
    ''' <summary>
    ''' These are the four angles 0, 45, 90 and 135 degrees in radians, in quarter-pi steps over
    ''' half a turn.
    ''' </summary>
    Private PiQuarti() As Double = {0, Math.PI / 4, Math.PI / 2, 3 * Math.PI / 4}
    ''' <summary>
    ''' Multiplying radians by this gives degrees. For example, Math.PI / 2 * RadToDeg = 90.
    ''' </summary>
    Private Const RadToDeg As Double = 180.0 / Math.PI
    ''' <summary>
    ''' Rosso, Giallo and Verde are -1, 0 and 1, so the sign of the value separates the three.
    ''' </summary>
    Private Const Rosso As Integer = -1
    Private Const Verde As Integer = 1
    Private Const Zoom As Integer = 5

    ''' <summary>
    ''' The R_ codes are distinct integers from 0 to 18, and Risposta holds one of them.
    ''' </summary>
    Private Const R_Nessuna As Integer = 0          'Non restituisce nulla.
    Private Const R_Passo As Integer = 1            'Restituisce il punto giocato.
    Private Const R_Ignora As Integer = 2           'Restituisce che deve saltare l'analisi della foto.
    Private Const R_PrimaMossa As Integer = 3       'Restituisce che è la prima mossa.
    Private Const R_SecondaMossa As Integer = 4     'Restituisce che è la seconda mossa
    Private Const R_DueMosse As Integer = 5
    Private Const R_PrimaSequenza As Integer = 6    'Restituisce che è la prima mossa, passo mossa
    Private Const R_SecondaSequenza As Integer = 7  'Restituisce che è la seconda mossa, passo mossa
    Private Const R_PrimaSeq4 As Integer = 8        '1a mossa di una sequenza 4 mosse (cmdPrima)
    Private Const R_SecondaSeq4 As Integer = 9      '2a mossa di una sequenza 4 mosse (cmdPrima)
    Private Const R_TerzaSeq4 As Integer = 10       '3a mossa di una sequenza 4 mosse (cmdPrima)
    Private Const R_QuartaSeq4 As Integer = 11      '4a mossa di una sequenza 4 mosse (cmdPrima)
    Private Const R_PassoMossa As Integer = 12      'Restituisce che è passo mossa
    Private Const R_Mossa1PassoMossa2 As Integer = 13 'Restituisce che è pseudo-comando ("PPX")
    Private Const R_Mossa2PassoMossa1 As Integer = 14 'Restituisce che è pseudo-comando ("PXP")
    Private Const R_Scarta As Integer = 15          'Restituisce che deve scartare la foto (non è Go!).
    Private Const R_Ricalibra As Integer = 16       'Restituisce che si deve ricalibrare.
    Private Const R_Rianalizza As Integer = 17      'Restituisce che si deve rianalizzare
    Private Const R_Elabora As Integer = 18         'Restituisce che è passo mossa, pseudo-comando.

    Private AnnullaRipristinoMiniGoban As Boolean = False
    Private Anomalia As Boolean
    Private BiancheSGF As String
    ''' <summary>
    ''' This starts at Complex.Zero until a cross-ratio is computed.
    ''' </summary>
    Private BirapportoVertici As System.Numerics.Complex = Numerics.Complex.Zero  'Birapporto tra i vertici
    Private bmpFoto As Bitmap
    Private BVToll As Double
    Private CannyQ As Image(Of Gray, Byte)
    Private CaricatoPK As Boolean = False
    Private CopiaMosse(,) As String
    Private Cronometro As DateTime
    ''' <summary>
    ''' With a bound of 360 there are 361 entries, so both index 0 and index 360 are valid.
    ''' </summary>
    Private Cos(360) As Double   'Lookup Table
    Private Dprb As Integer
    ''' <summary>
    ''' This holds 33 entries, indexed 0 to 32.
    ''' </summary>
    Private DR(32) As Integer    'Distanza minima per retta
    Private EffettuataCalibrazioneManuale As Boolean = False
    Private Evidenzia As Boolean = True
    Private EvitareAMR As Boolean = False
    Private FHTee As Boolean = True
    Private FileAttuale As Image(Of Bgr, Byte)
    ''' <summary>
    ''' This is preallocated at 960 x 960 before any photo is loaded.
    ''' </summary>
    Private FileAttualeQ As New Image(Of Bgr, Byte)(960, 960) 'Consente di modificare le dimensioni dell'immagine con CvInvoke.Resize
    Private FileHLS As Image(Of Hls, Byte)
    Private Files() As String
    Private FontRatio As Double = 1
    Private FormStatus(4) As Integer
    Private Foto As Integer
    Private FotoBN As Image(Of Gray, Byte)
    Private FotoBNOld As Image(Of Gray, Byte)
    Private FotoRettRosso As Image(Of Bgr, Byte)
    Private FotoTemporanea As Image(Of Bgr, Byte)
    ''' <summary>
    ''' There are 11 rows with indexes 0 to 10, each with 365 columns.
    ''' </summary>
    Private Funzione(10, 364) As Double
    ''' <summary>
    ''' With bounds of 18 this holds 19 x 19 entries, indexed 0 to 18 on each axis.
    ''' </summary>
    Private Goban(18, 18) As Point            'Coordinate delle intersezioni assolute
    ''' <summary>
    ''' This holds 36 rows of 2 entries, with indexes 0 to 35 and 0 to 1.
    ''' </summary>
    Private GobanEsteso(35, 1) As RettaHS     'Versione allargata del Goban con linee teoriche
    Private GobanEstInd As Point              'Indici della Goban esteso
    Private GobanRGB As Color                 'Colore per la schacchiera 
    Private GrigliaNera As Boolean = False    'Griglia nera sulla Goban estesa
    ''' <summary>
    ''' This has the same 19 x 19 shape as Goban, with the same indexes.
    ''' </summary>
    Private Gruppo(18, 18) As Integer         'Gruppi dei membri della Goban
    Private HandicapSGF As String
    Private Hoshi As String                   'Posizione dei punti cardinali
    ''' <summary>
    ''' This holds 3 rows of 51 entries.
    ''' </summary>
    Private HoughS(2, 50) As Double           'Struttura per Sinusoidi di Hough
    Private HSee As Boolean = False           'Per la visualizzazione debug della Hough Space Analysis
    ''' <summary>
    ''' A bound of 4 gives 5 points, indexed 0 to 4.
    ''' </summary>
    Private Incrocio(4) As Point
    Private LatoOrtogonale As Double = 1
    Private Manuale As Boolean
    Private Matrice As Mat
    Private MatriceInversa As Mat
    Private MediaD As Double
    Private MediaL As Double
    ''' <summary>
    ''' This holds 3 images, and MGPietre holds 2.
    ''' </summary>
    Private MG(2) As Image(Of Bgr, Byte)
    Private MGPietre(1) As Image(Of Bgr, Byte)
    Private MossaAttuale As Integer           'Indice della mossa attuale
    Private Mosse As Integer                  'Numero della prossima mossa della lista
    Private MossePrima As Integer             'Numero massimo di mosse rimaste indietro
    Private MosseSGF As String
    Private NMosse As Integer
    Private NN1 As Integer                    'NxN - 1
    ''' <summary>
    ''' A bound of 4 gives 5 points, indexed 0 to 4.
    ''' </summary>
    Private NodoGeometrico(4) As PointF       'Punto di intersezione geometrica delle rette
    Private NumeroAttuale As Integer          'Foto attualmente elaborata
    Private Numero As Integer                 'Foto mostrata o elaborata (indice in Files)
    Private Numero1 As Integer                'Indice della prima foto in Files
    Private Numero2 As Integer                'Indice dell'ultima foto in Files
    Private NumeroOK As Integer               'Prima foto dopo quella della calibrazione
    Private NxN As Integer                    'Linee del goban (19 sul 19x19)
    Private PdV7D As Point7D
    Private Partita As Struttura
    Private Pietre(3) As Integer
    ''' <summary>
    ''' There are 10 slots, indexed 0 to 9.
    ''' </summary>
    Private PKNMossa(9) As String 'Memorizza mosse PhotoKifu
    Private PosN As String = "S"              'Variabile "cerniera" per non cambiare ogni voce.
    Private Risposta As Integer               'Nessuna, Mossa, Ignora, Prima, Seconda, Due, Passo.
    ''' <summary>
    ''' Ritaglio and RitaglioROI both have 4 slots, indexed 0 to 3.
    ''' </summary>
    Private Ritaglio(3) As Image(Of Gray, Byte)
    Private RitaglioROI(3) As Point           'Per le immagini ritagliate
    Private Semaforo As Integer = 1
    ''' <summary>
    ''' This has the same 19 x 19 shape as Goban.
    ''' </summary>
    Private SG(18, 18) As Size                'Dimensione del Goban
    ''' <summary>
    ''' There are 256 rows, one for each byte value from 0 to 255, so any Gray byte can index it
    ''' directly.
    ''' </summary>
    Private Sigmoid As New Matrix(Of Byte)(256, 1) 'Simula una funzione Sigmoid per smussare il brutto della Threshold
    ''' <summary>
    ''' This has the same 0 to 360 inclusive range as Cos.
    ''' </summary>
    Private Sin(360) As Double   'Lookup Table
    Private SpaziaturaHT As Boolean = False   'Indica incroci mancanti o in eccesso
    ''' <summary>
    ''' This holds 20 rows of 4 counters, with indexes 0 to 19 and 0 to 3.
    ''' </summary>
    Private SpaziHT(19, 3) As Integer         'Contatori per le ampiezze dello spazio di Hough
    Private Status As String = "Start"        'Start, Run, Pause, Kifu, End o Error
    Private TabSelezionabili As Boolean = False
    Private ToolTipP As PointF                'Indica il punto dello schermo attuale per il tooltip
    ''' <summary>
    ''' This starts at (-1, -1), outside every 0-based board index.
    ''' </summary>
    Private UltimoZoom As New Point(-1, -1)

    Private components As System.ComponentModel.IContainer
    Friend WithEvents txtTurno As TextBox
    Friend WithEvents lblTurno As Label
    Friend WithEvents txtLuogo As TextBox
    Friend WithEvents lblLuogo As Label
    Friend WithEvents txtData As TextBox
    Friend WithEvents lblData As Label
    Friend WithEvents txtEvento As TextBox
    Friend WithEvents lblEvento As Label
    Friend WithEvents cmdRicalibra As Button
    Friend WithEvents cmdDueMosse As Button
    Friend WithEvents cmdScarta As Button
    Friend WithEvents fraPartita As GroupBox
    Friend WithEvents cmdDX As Button
    Friend WithEvents cmdSX As Button
    Friend WithEvents lstMosse As DataGridView
    Friend WithEvents picStones As PictureBox
    Friend WithEvents cmdExit As Button
    Friend WithEvents cmdInfo As Button
    Friend WithEvents cmdAggiungi As Button
    Friend WithEvents cmdTogli As Button
    Friend WithEvents stsStatus As StatusStrip
    Friend WithEvents lblStatus As ToolStripStatusLabel
    Friend WithEvents prbWork As ToolStripProgressBar
    Friend WithEvents tabContenitore As TabControl
    Friend WithEvents tabOpzioni As TabPage
    Friend WithEvents tabErrori As TabPage
    Friend WithEvents fraComandi As GroupBox
    Friend WithEvents picIcona As PictureBox
    Friend WithEvents cmdPosizioneNero As Button
    Friend WithEvents imlBottoni As ImageList
    Friend WithEvents chkPK As CheckBox
    Friend WithEvents cboEsito As ComboBox
    Friend WithEvents cmd0 As Button
    Friend WithEvents imlFlags As ImageList
    Friend WithEvents cmdCreate As Button
    Friend WithEvents tmrLabel As System.Windows.Forms.Timer
    Friend WithEvents fraFoto As GroupBox
    Friend WithEvents fraFlusso As GroupBox
    Friend WithEvents cmdPasso As Button
    Friend WithEvents cmdIgnora As Button
    Friend WithEvents lblSituazione As Label
    Friend WithEvents lblToolTip As Label
    Friend WithEvents tmrArresta As System.Windows.Forms.Timer
    Friend WithEvents tmrHover As System.Windows.Forms.Timer
    Friend WithEvents tipInfo As ToolTip
    Friend WithEvents clmN As DataGridViewTextBoxColumn
    Friend WithEvents clmMossa As DataGridViewTextBoxColumn
    Friend WithEvents tabPhotoKifu As TabPage
    Friend WithEvents cmdSavePK As Button
    Friend WithEvents chkMassimizza As CheckBox
    Friend WithEvents fraLingua As GroupBox
    Friend WithEvents optIT As RadioButton
    Friend WithEvents optEN As RadioButton
    Friend WithEvents fraVisualizzazione As GroupBox
    Friend WithEvents chkDecorazioni As CheckBox
    Friend WithEvents chkRettifica As CheckBox
    Friend WithEvents chkMostraFoto As CheckBox
    Friend WithEvents lblPausa As Label
    Friend WithEvents trbMosse As TrackBar
    Friend WithEvents trbPausa As TrackBar
    Friend WithEvents cmdConferma As Button
    Friend WithEvents cmdMossa1PassoMossa2 As Button
    Friend WithEvents cmdPassoMossa As Button
    Friend WithEvents cmdRianalizza As Button
    Friend WithEvents cmdSecondaSequenza As Button
    Friend WithEvents cmdPrimaSequenza As Button
    Friend WithEvents cmdSecondaMossa As Button
    Friend WithEvents cmdPrimaMossa As Button
    Friend WithEvents cmdMossa2PassoMossa1 As Button
    Friend WithEvents cmdTerzaSeq4 As Button
    Friend WithEvents cmdQuartaSeq4 As Button
    Friend WithEvents cmdSecondaSeq4 As Button
    Friend WithEvents cmdPrimaSeq4 As Button
    Friend WithEvents optKO As RadioButton
    Friend WithEvents cmdOK As Button

    ''' <summary>
    ''' InitializeComponent must run first, because every WithEvents control field is Nothing until
    ''' it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The arrays exist before the handles are made: under Mono, making lstMosse's handle
        ' already raises CellLeave, which reads Partita.
        DimensionaPartita()
    End Sub

    ''' <summary>
    ''' Per-photo arrays hold photos 0 to 999. Stones holds a 19x19 board for each of 1001
    ''' entries.
    ''' </summary>
    Private Sub DimensionaPartita()
        ReDim Partita.Ins(999, 9) : ReDim Partita.NomeFile(999)
        ReDim Partita.Precedenti(999) : ReDim Partita.Quante(999)
        ReDim Partita.Stones(18, 18, 1000)
        ReDim Partita.Vertici(1, 1, 999)
    End Sub

End Class
