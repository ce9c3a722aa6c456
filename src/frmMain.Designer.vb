Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.picFoto = New System.Windows.Forms.PictureBox()
        Me.dlgBrowser = New System.Windows.Forms.OpenFileDialog()
        Me.lblPrimoFile = New System.Windows.Forms.Label()
        Me.txtPrimoFile = New System.Windows.Forms.TextBox()
        Me.lblUltimoFile = New System.Windows.Forms.Label()
        Me.txtUltimoFile = New System.Windows.Forms.TextBox()
        Me.chkSGF = New System.Windows.Forms.CheckBox()
        Me.fraKifu = New System.Windows.Forms.GroupBox()
        Me.txtDPI = New System.Windows.Forms.TextBox()
        Me.lblDPI = New System.Windows.Forms.Label()
        Me.cboLarghezza = New System.Windows.Forms.ComboBox()
        Me.txtLarghezza = New System.Windows.Forms.TextBox()
        Me.chkKifu = New System.Windows.Forms.CheckBox()
        Me.lblLarghezza = New System.Windows.Forms.Label()
        Me.cmdElabora = New System.Windows.Forms.Button()
        Me.imlBottoni = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdArresta = New System.Windows.Forms.Button()
        Me.fraInformazioni = New System.Windows.Forms.GroupBox()
        Me.cboEsito = New System.Windows.Forms.ComboBox()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.txtByoyomi = New System.Windows.Forms.TextBox()
        Me.txtTitolo = New System.Windows.Forms.TextBox()
        Me.lblByoyomi = New System.Windows.Forms.Label()
        Me.lblEsito = New System.Windows.Forms.Label()
        Me.txtTempo = New System.Windows.Forms.TextBox()
        Me.txtTurno = New System.Windows.Forms.TextBox()
        Me.lblTempo = New System.Windows.Forms.Label()
        Me.lblTurno = New System.Windows.Forms.Label()
        Me.cboRegole = New System.Windows.Forms.ComboBox()
        Me.txtLuogo = New System.Windows.Forms.TextBox()
        Me.lblRegole = New System.Windows.Forms.Label()
        Me.lblLuogo = New System.Windows.Forms.Label()
        Me.cboKomi = New System.Windows.Forms.ComboBox()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.lblKomi = New System.Windows.Forms.Label()
        Me.lblData = New System.Windows.Forms.Label()
        Me.cboHandicap = New System.Windows.Forms.ComboBox()
        Me.txtEvento = New System.Windows.Forms.TextBox()
        Me.lblEvento = New System.Windows.Forms.Label()
        Me.lblHandicap = New System.Windows.Forms.Label()
        Me.txtTeamBianco = New System.Windows.Forms.TextBox()
        Me.lblTeamBianco = New System.Windows.Forms.Label()
        Me.txtTeamNero = New System.Windows.Forms.TextBox()
        Me.lblTeamNero = New System.Windows.Forms.Label()
        Me.cboRankNero = New System.Windows.Forms.ComboBox()
        Me.cboRankBianco = New System.Windows.Forms.ComboBox()
        Me.txtNero = New System.Windows.Forms.TextBox()
        Me.lblNero = New System.Windows.Forms.Label()
        Me.txtBianco = New System.Windows.Forms.TextBox()
        Me.lblBianco = New System.Windows.Forms.Label()
        Me.cmdRicalibra = New System.Windows.Forms.Button()
        Me.cmdDueMosse = New System.Windows.Forms.Button()
        Me.cmdScarta = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.fraPartita = New System.Windows.Forms.GroupBox()
        Me.trbMosse = New System.Windows.Forms.TrackBar()
        Me.cmd0 = New System.Windows.Forms.Button()
        Me.cmdDX = New System.Windows.Forms.Button()
        Me.cmdSX = New System.Windows.Forms.Button()
        Me.picStones = New System.Windows.Forms.PictureBox()
        Me.cmdTogli = New System.Windows.Forms.Button()
        Me.cmdAggiungi = New System.Windows.Forms.Button()
        Me.lstMosse = New System.Windows.Forms.DataGridView()
        Me.clmN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMossa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.stsStatus = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.prbWork = New System.Windows.Forms.ToolStripProgressBar()
        Me.tabContenitore = New System.Windows.Forms.TabControl()
        Me.tabOpzioni = New System.Windows.Forms.TabPage()
        Me.chkPK = New System.Windows.Forms.CheckBox()
        Me.tabPhotoKifu = New System.Windows.Forms.TabPage()
        Me.trbPausa = New System.Windows.Forms.TrackBar()
        Me.lblPausa = New System.Windows.Forms.Label()
        Me.fraLingua = New System.Windows.Forms.GroupBox()
        Me.optKO = New System.Windows.Forms.RadioButton()
        Me.imlFlags = New System.Windows.Forms.ImageList(Me.components)
        Me.optIT = New System.Windows.Forms.RadioButton()
        Me.optEN = New System.Windows.Forms.RadioButton()
        Me.fraVisualizzazione = New System.Windows.Forms.GroupBox()
        Me.chkDecorazioni = New System.Windows.Forms.CheckBox()
        Me.chkRettifica = New System.Windows.Forms.CheckBox()
        Me.chkMostraFoto = New System.Windows.Forms.CheckBox()
        Me.cmdSavePK = New System.Windows.Forms.Button()
        Me.chkMassimizza = New System.Windows.Forms.CheckBox()
        Me.tabErrori = New System.Windows.Forms.TabPage()
        Me.cmdTerzaSeq4 = New System.Windows.Forms.Button()
        Me.cmdQuartaSeq4 = New System.Windows.Forms.Button()
        Me.cmdSecondaSeq4 = New System.Windows.Forms.Button()
        Me.cmdPrimaSeq4 = New System.Windows.Forms.Button()
        Me.cmdMossa2PassoMossa1 = New System.Windows.Forms.Button()
        Me.cmdMossa1PassoMossa2 = New System.Windows.Forms.Button()
        Me.cmdPassoMossa = New System.Windows.Forms.Button()
        Me.cmdRianalizza = New System.Windows.Forms.Button()
        Me.cmdSecondaSequenza = New System.Windows.Forms.Button()
        Me.cmdPrimaSequenza = New System.Windows.Forms.Button()
        Me.cmdSecondaMossa = New System.Windows.Forms.Button()
        Me.cmdPrimaMossa = New System.Windows.Forms.Button()
        Me.lblSituazione = New System.Windows.Forms.Label()
        Me.cmdPasso = New System.Windows.Forms.Button()
        Me.cmdIgnora = New System.Windows.Forms.Button()
        Me.fraComandi = New System.Windows.Forms.GroupBox()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.picIcona = New System.Windows.Forms.PictureBox()
        Me.cmdPosizioneNero = New System.Windows.Forms.Button()
        Me.tmrLabel = New System.Windows.Forms.Timer(Me.components)
        Me.fraFoto = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fraFlusso = New System.Windows.Forms.GroupBox()
        Me.lblToolTip = New System.Windows.Forms.Label()
        Me.tmrArresta = New System.Windows.Forms.Timer(Me.components)
        Me.tmrHover = New System.Windows.Forms.Timer(Me.components)
        Me.tipInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdConferma = New System.Windows.Forms.Button()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraKifu.SuspendLayout()
        Me.fraInformazioni.SuspendLayout()
        Me.fraPartita.SuspendLayout()
        CType(Me.trbMosse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picStones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstMosse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stsStatus.SuspendLayout()
        Me.tabContenitore.SuspendLayout()
        Me.tabOpzioni.SuspendLayout()
        Me.tabPhotoKifu.SuspendLayout()
        CType(Me.trbPausa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraLingua.SuspendLayout()
        Me.fraVisualizzazione.SuspendLayout()
        Me.tabErrori.SuspendLayout()
        Me.fraComandi.SuspendLayout()
        CType(Me.picIcona, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraFoto.SuspendLayout()
        Me.fraFlusso.SuspendLayout()
        Me.SuspendLayout()
        '
        'picFoto
        '
        Me.picFoto.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picFoto.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.picFoto.ErrorImage = Nothing
        Me.picFoto.InitialImage = CType(resources.GetObject("picFoto.InitialImage"), System.Drawing.Image)
        Me.picFoto.Location = New System.Drawing.Point(1, 7)
        Me.picFoto.Margin = New System.Windows.Forms.Padding(0)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(567, 333)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 5
        Me.picFoto.TabStop = False
        Me.picFoto.WaitOnLoad = True
        '
        'lblPrimoFile
        '
        Me.lblPrimoFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrimoFile.AutoSize = True
        Me.lblPrimoFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPrimoFile.Location = New System.Drawing.Point(2, 10)
        Me.lblPrimoFile.Name = "lblPrimoFile"
        Me.lblPrimoFile.Size = New System.Drawing.Size(71, 13)
        Me.lblPrimoFile.TabIndex = 15
        Me.lblPrimoFile.Text = "lblPrimoFile"
        '
        'txtPrimoFile
        '
        Me.txtPrimoFile.AllowDrop = True
        Me.txtPrimoFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrimoFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrimoFile.Location = New System.Drawing.Point(5, 26)
        Me.txtPrimoFile.Margin = New System.Windows.Forms.Padding(1)
        Me.txtPrimoFile.Name = "txtPrimoFile"
        Me.txtPrimoFile.Size = New System.Drawing.Size(328, 20)
        Me.txtPrimoFile.TabIndex = 16
        '
        'lblUltimoFile
        '
        Me.lblUltimoFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUltimoFile.AutoSize = True
        Me.lblUltimoFile.Location = New System.Drawing.Point(2, 55)
        Me.lblUltimoFile.Name = "lblUltimoFile"
        Me.lblUltimoFile.Size = New System.Drawing.Size(62, 13)
        Me.lblUltimoFile.TabIndex = 17
        Me.lblUltimoFile.Text = "lblUltimoFile"
        '
        'txtUltimoFile
        '
        Me.txtUltimoFile.AllowDrop = True
        Me.txtUltimoFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUltimoFile.Location = New System.Drawing.Point(5, 71)
        Me.txtUltimoFile.Name = "txtUltimoFile"
        Me.txtUltimoFile.Size = New System.Drawing.Size(328, 20)
        Me.txtUltimoFile.TabIndex = 18
        '
        'chkSGF
        '
        Me.chkSGF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSGF.Checked = True
        Me.chkSGF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSGF.Location = New System.Drawing.Point(358, 28)
        Me.chkSGF.Name = "chkSGF"
        Me.chkSGF.Size = New System.Drawing.Size(450, 18)
        Me.chkSGF.TabIndex = 20
        Me.chkSGF.Text = "chkSGF"
        Me.chkSGF.UseVisualStyleBackColor = True
        '
        'fraKifu
        '
        Me.fraKifu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraKifu.BackColor = System.Drawing.Color.Transparent
        Me.fraKifu.Controls.Add(Me.txtDPI)
        Me.fraKifu.Controls.Add(Me.lblDPI)
        Me.fraKifu.Controls.Add(Me.cboLarghezza)
        Me.fraKifu.Controls.Add(Me.txtLarghezza)
        Me.fraKifu.Controls.Add(Me.chkKifu)
        Me.fraKifu.Controls.Add(Me.lblLarghezza)
        Me.fraKifu.Location = New System.Drawing.Point(349, 44)
        Me.fraKifu.Name = "fraKifu"
        Me.fraKifu.Size = New System.Drawing.Size(468, 56)
        Me.fraKifu.TabIndex = 21
        Me.fraKifu.TabStop = False
        '
        'txtDPI
        '
        Me.txtDPI.Enabled = False
        Me.txtDPI.Location = New System.Drawing.Point(395, 27)
        Me.txtDPI.MaxLength = 6
        Me.txtDPI.Name = "txtDPI"
        Me.txtDPI.Size = New System.Drawing.Size(64, 20)
        Me.txtDPI.TabIndex = 27
        '
        'lblDPI
        '
        Me.lblDPI.AutoSize = True
        Me.lblDPI.Enabled = False
        Me.lblDPI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblDPI.Location = New System.Drawing.Point(392, 11)
        Me.lblDPI.Name = "lblDPI"
        Me.lblDPI.Size = New System.Drawing.Size(35, 13)
        Me.lblDPI.TabIndex = 26
        Me.lblDPI.Text = "lblDPI"
        '
        'cboLarghezza
        '
        Me.cboLarghezza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLarghezza.Enabled = False
        Me.cboLarghezza.FormattingEnabled = True
        Me.cboLarghezza.Location = New System.Drawing.Point(315, 26)
        Me.cboLarghezza.Name = "cboLarghezza"
        Me.cboLarghezza.Size = New System.Drawing.Size(64, 21)
        Me.cboLarghezza.TabIndex = 25
        '
        'txtLarghezza
        '
        Me.txtLarghezza.Enabled = False
        Me.txtLarghezza.Location = New System.Drawing.Point(235, 27)
        Me.txtLarghezza.MaxLength = 8
        Me.txtLarghezza.Name = "txtLarghezza"
        Me.txtLarghezza.Size = New System.Drawing.Size(79, 20)
        Me.txtLarghezza.TabIndex = 24
        '
        'chkKifu
        '
        Me.chkKifu.AutoSize = True
        Me.chkKifu.Checked = True
        Me.chkKifu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKifu.Location = New System.Drawing.Point(9, 29)
        Me.chkKifu.Name = "chkKifu"
        Me.chkKifu.Size = New System.Drawing.Size(62, 17)
        Me.chkKifu.TabIndex = 22
        Me.chkKifu.Text = "chkKifu"
        Me.chkKifu.UseVisualStyleBackColor = True
        '
        'lblLarghezza
        '
        Me.lblLarghezza.AutoSize = True
        Me.lblLarghezza.Enabled = False
        Me.lblLarghezza.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblLarghezza.Location = New System.Drawing.Point(232, 11)
        Me.lblLarghezza.Name = "lblLarghezza"
        Me.lblLarghezza.Size = New System.Drawing.Size(66, 13)
        Me.lblLarghezza.TabIndex = 23
        Me.lblLarghezza.Text = "lblLarghezza"
        '
        'cmdElabora
        '
        Me.cmdElabora.ImageKey = "cmdPlay.png"
        Me.cmdElabora.ImageList = Me.imlBottoni
        Me.cmdElabora.Location = New System.Drawing.Point(8, 14)
        Me.cmdElabora.Name = "cmdElabora"
        Me.cmdElabora.Size = New System.Drawing.Size(40, 40)
        Me.cmdElabora.TabIndex = 43
        Me.cmdElabora.Tag = ""
        Me.cmdElabora.UseVisualStyleBackColor = True
        '
        'imlBottoni
        '
        Me.imlBottoni.ImageStream = CType(resources.GetObject("imlBottoni.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlBottoni.TransparentColor = System.Drawing.Color.Transparent
        Me.imlBottoni.Images.SetKeyName(0, "cmdPause.png")
        Me.imlBottoni.Images.SetKeyName(1, "cmdPlay.png")
        '
        'cmdArresta
        '
        Me.cmdArresta.Enabled = False
        Me.cmdArresta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArresta.Image = CType(resources.GetObject("cmdArresta.Image"), System.Drawing.Image)
        Me.cmdArresta.Location = New System.Drawing.Point(8, 60)
        Me.cmdArresta.Name = "cmdArresta"
        Me.cmdArresta.Size = New System.Drawing.Size(40, 40)
        Me.cmdArresta.TabIndex = 44
        Me.cmdArresta.UseVisualStyleBackColor = True
        '
        'fraInformazioni
        '
        Me.fraInformazioni.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInformazioni.Controls.Add(Me.cboEsito)
        Me.fraInformazioni.Controls.Add(Me.lblTitolo)
        Me.fraInformazioni.Controls.Add(Me.txtByoyomi)
        Me.fraInformazioni.Controls.Add(Me.txtTitolo)
        Me.fraInformazioni.Controls.Add(Me.lblByoyomi)
        Me.fraInformazioni.Controls.Add(Me.lblEsito)
        Me.fraInformazioni.Controls.Add(Me.txtTempo)
        Me.fraInformazioni.Controls.Add(Me.txtTurno)
        Me.fraInformazioni.Controls.Add(Me.lblTempo)
        Me.fraInformazioni.Controls.Add(Me.lblTurno)
        Me.fraInformazioni.Controls.Add(Me.cboRegole)
        Me.fraInformazioni.Controls.Add(Me.txtLuogo)
        Me.fraInformazioni.Controls.Add(Me.lblRegole)
        Me.fraInformazioni.Controls.Add(Me.lblLuogo)
        Me.fraInformazioni.Controls.Add(Me.cboKomi)
        Me.fraInformazioni.Controls.Add(Me.txtData)
        Me.fraInformazioni.Controls.Add(Me.lblKomi)
        Me.fraInformazioni.Controls.Add(Me.lblData)
        Me.fraInformazioni.Controls.Add(Me.cboHandicap)
        Me.fraInformazioni.Controls.Add(Me.txtEvento)
        Me.fraInformazioni.Controls.Add(Me.lblEvento)
        Me.fraInformazioni.Controls.Add(Me.lblHandicap)
        Me.fraInformazioni.Controls.Add(Me.txtTeamBianco)
        Me.fraInformazioni.Controls.Add(Me.lblTeamBianco)
        Me.fraInformazioni.Controls.Add(Me.txtTeamNero)
        Me.fraInformazioni.Controls.Add(Me.lblTeamNero)
        Me.fraInformazioni.Controls.Add(Me.cboRankNero)
        Me.fraInformazioni.Controls.Add(Me.cboRankBianco)
        Me.fraInformazioni.Controls.Add(Me.txtNero)
        Me.fraInformazioni.Controls.Add(Me.lblNero)
        Me.fraInformazioni.Controls.Add(Me.txtBianco)
        Me.fraInformazioni.Controls.Add(Me.lblBianco)
        Me.fraInformazioni.Location = New System.Drawing.Point(-1, 480)
        Me.fraInformazioni.Name = "fraInformazioni"
        Me.fraInformazioni.Size = New System.Drawing.Size(876, 157)
        Me.fraInformazioni.TabIndex = 45
        Me.fraInformazioni.TabStop = False
        Me.fraInformazioni.Text = "fraInformazioni"
        '
        'cboEsito
        '
        Me.cboEsito.FormattingEnabled = True
        Me.cboEsito.Location = New System.Drawing.Point(718, 83)
        Me.cboEsito.MaxLength = 16
        Me.cboEsito.Name = "cboEsito"
        Me.cboEsito.Size = New System.Drawing.Size(149, 21)
        Me.cboEsito.TabIndex = 67
        '
        'lblTitolo
        '
        Me.lblTitolo.AutoSize = True
        Me.lblTitolo.Location = New System.Drawing.Point(678, 112)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(43, 13)
        Me.lblTitolo.TabIndex = 76
        Me.lblTitolo.Text = "lblTitolo"
        '
        'txtByoyomi
        '
        Me.txtByoyomi.Location = New System.Drawing.Point(465, 83)
        Me.txtByoyomi.Name = "txtByoyomi"
        Me.txtByoyomi.Size = New System.Drawing.Size(237, 20)
        Me.txtByoyomi.TabIndex = 65
        '
        'txtTitolo
        '
        Me.txtTitolo.Location = New System.Drawing.Point(681, 128)
        Me.txtTitolo.Name = "txtTitolo"
        Me.txtTitolo.Size = New System.Drawing.Size(186, 20)
        Me.txtTitolo.TabIndex = 77
        '
        'lblByoyomi
        '
        Me.lblByoyomi.AutoSize = True
        Me.lblByoyomi.Location = New System.Drawing.Point(462, 67)
        Me.lblByoyomi.Name = "lblByoyomi"
        Me.lblByoyomi.Size = New System.Drawing.Size(56, 13)
        Me.lblByoyomi.TabIndex = 64
        Me.lblByoyomi.Text = "lblByoyomi"
        '
        'lblEsito
        '
        Me.lblEsito.AutoSize = True
        Me.lblEsito.Location = New System.Drawing.Point(715, 67)
        Me.lblEsito.Name = "lblEsito"
        Me.lblEsito.Size = New System.Drawing.Size(40, 13)
        Me.lblEsito.TabIndex = 66
        Me.lblEsito.Text = "lblEsito"
        '
        'txtTempo
        '
        Me.txtTempo.Location = New System.Drawing.Point(329, 83)
        Me.txtTempo.MaxLength = 8
        Me.txtTempo.Name = "txtTempo"
        Me.txtTempo.Size = New System.Drawing.Size(128, 20)
        Me.txtTempo.TabIndex = 63
        '
        'txtTurno
        '
        Me.txtTurno.Location = New System.Drawing.Point(513, 128)
        Me.txtTurno.Name = "txtTurno"
        Me.txtTurno.Size = New System.Drawing.Size(152, 20)
        Me.txtTurno.TabIndex = 75
        '
        'lblTempo
        '
        Me.lblTempo.AutoSize = True
        Me.lblTempo.Location = New System.Drawing.Point(326, 67)
        Me.lblTempo.Name = "lblTempo"
        Me.lblTempo.Size = New System.Drawing.Size(50, 13)
        Me.lblTempo.TabIndex = 62
        Me.lblTempo.Text = "lblTempo"
        '
        'lblTurno
        '
        Me.lblTurno.AutoSize = True
        Me.lblTurno.Location = New System.Drawing.Point(510, 112)
        Me.lblTurno.Name = "lblTurno"
        Me.lblTurno.Size = New System.Drawing.Size(45, 13)
        Me.lblTurno.TabIndex = 74
        Me.lblTurno.Text = "lblTurno"
        '
        'cboRegole
        '
        Me.cboRegole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegole.FormattingEnabled = True
        Me.cboRegole.Location = New System.Drawing.Point(177, 82)
        Me.cboRegole.Name = "cboRegole"
        Me.cboRegole.Size = New System.Drawing.Size(136, 21)
        Me.cboRegole.TabIndex = 61
        '
        'txtLuogo
        '
        Me.txtLuogo.Location = New System.Drawing.Point(9, 128)
        Me.txtLuogo.Name = "txtLuogo"
        Me.txtLuogo.Size = New System.Drawing.Size(152, 20)
        Me.txtLuogo.TabIndex = 69
        '
        'lblRegole
        '
        Me.lblRegole.AutoSize = True
        Me.lblRegole.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblRegole.Location = New System.Drawing.Point(174, 67)
        Me.lblRegole.Name = "lblRegole"
        Me.lblRegole.Size = New System.Drawing.Size(60, 13)
        Me.lblRegole.TabIndex = 60
        Me.lblRegole.Text = "lblRegole"
        '
        'lblLuogo
        '
        Me.lblLuogo.AutoSize = True
        Me.lblLuogo.Location = New System.Drawing.Point(6, 112)
        Me.lblLuogo.Name = "lblLuogo"
        Me.lblLuogo.Size = New System.Drawing.Size(47, 13)
        Me.lblLuogo.TabIndex = 68
        Me.lblLuogo.Text = "lblLuogo"
        '
        'cboKomi
        '
        Me.cboKomi.FormattingEnabled = True
        Me.cboKomi.Items.AddRange(New Object() {"0", "0.5", "5.5", "6.5", "7", "7.5", "8"})
        Me.cboKomi.Location = New System.Drawing.Point(9, 83)
        Me.cboKomi.MaxLength = 6
        Me.cboKomi.Name = "cboKomi"
        Me.cboKomi.Size = New System.Drawing.Size(72, 21)
        Me.cboKomi.TabIndex = 57
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(169, 128)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(152, 20)
        Me.txtData.TabIndex = 71
        '
        'lblKomi
        '
        Me.lblKomi.AutoSize = True
        Me.lblKomi.Location = New System.Drawing.Point(6, 67)
        Me.lblKomi.Name = "lblKomi"
        Me.lblKomi.Size = New System.Drawing.Size(40, 13)
        Me.lblKomi.TabIndex = 56
        Me.lblKomi.Text = "lblKomi"
        '
        'lblData
        '
        Me.lblData.AutoSize = True
        Me.lblData.Location = New System.Drawing.Point(166, 112)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(40, 13)
        Me.lblData.TabIndex = 70
        Me.lblData.Text = "lblData"
        '
        'cboHandicap
        '
        Me.cboHandicap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHandicap.FormattingEnabled = True
        Me.cboHandicap.Items.AddRange(New Object() {"", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cboHandicap.Location = New System.Drawing.Point(89, 82)
        Me.cboHandicap.Name = "cboHandicap"
        Me.cboHandicap.Size = New System.Drawing.Size(72, 21)
        Me.cboHandicap.TabIndex = 59
        '
        'txtEvento
        '
        Me.txtEvento.Location = New System.Drawing.Point(337, 128)
        Me.txtEvento.Name = "txtEvento"
        Me.txtEvento.Size = New System.Drawing.Size(168, 20)
        Me.txtEvento.TabIndex = 73
        '
        'lblEvento
        '
        Me.lblEvento.AutoSize = True
        Me.lblEvento.Location = New System.Drawing.Point(334, 112)
        Me.lblEvento.Name = "lblEvento"
        Me.lblEvento.Size = New System.Drawing.Size(51, 13)
        Me.lblEvento.TabIndex = 72
        Me.lblEvento.Text = "lblEvento"
        '
        'lblHandicap
        '
        Me.lblHandicap.AutoSize = True
        Me.lblHandicap.Location = New System.Drawing.Point(86, 67)
        Me.lblHandicap.Name = "lblHandicap"
        Me.lblHandicap.Size = New System.Drawing.Size(63, 13)
        Me.lblHandicap.TabIndex = 58
        Me.lblHandicap.Text = "lblHandicap"
        '
        'txtTeamBianco
        '
        Me.txtTeamBianco.Location = New System.Drawing.Point(281, 37)
        Me.txtTeamBianco.Name = "txtTeamBianco"
        Me.txtTeamBianco.Size = New System.Drawing.Size(149, 20)
        Me.txtTeamBianco.TabIndex = 50
        '
        'lblTeamBianco
        '
        Me.lblTeamBianco.AutoSize = True
        Me.lblTeamBianco.Location = New System.Drawing.Point(278, 21)
        Me.lblTeamBianco.Name = "lblTeamBianco"
        Me.lblTeamBianco.Size = New System.Drawing.Size(77, 13)
        Me.lblTeamBianco.TabIndex = 49
        Me.lblTeamBianco.Text = "lblTeamBianco"
        '
        'txtTeamNero
        '
        Me.txtTeamNero.Location = New System.Drawing.Point(718, 37)
        Me.txtTeamNero.Name = "txtTeamNero"
        Me.txtTeamNero.Size = New System.Drawing.Size(149, 20)
        Me.txtTeamNero.TabIndex = 55
        '
        'lblTeamNero
        '
        Me.lblTeamNero.AutoSize = True
        Me.lblTeamNero.Location = New System.Drawing.Point(715, 21)
        Me.lblTeamNero.Name = "lblTeamNero"
        Me.lblTeamNero.Size = New System.Drawing.Size(67, 13)
        Me.lblTeamNero.TabIndex = 54
        Me.lblTeamNero.Text = "lblTeamNero"
        '
        'cboRankNero
        '
        Me.cboRankNero.FormattingEnabled = True
        Me.cboRankNero.Items.AddRange(New Object() {"9p", "8p", "7p", "6p", "5p", "4p", "3p", "2p", "1p", "9d", "8d", "7d", "6d", "5d", "4d", "3d", "2d", "1d", "1k", "2k", "3k", "4k", "5k", "6k", "7k", "8k", "9k", "10k", "11k", "12k", "13k", "14k", "15k", "16k", "17k", "18k", "19k", "20k", "21k", "22k", "23k", "24k", "25k", "26k", "27k", "28k", "29k", "30k"})
        Me.cboRankNero.Location = New System.Drawing.Point(646, 37)
        Me.cboRankNero.Name = "cboRankNero"
        Me.cboRankNero.Size = New System.Drawing.Size(64, 21)
        Me.cboRankNero.TabIndex = 53
        '
        'cboRankBianco
        '
        Me.cboRankBianco.FormattingEnabled = True
        Me.cboRankBianco.Items.AddRange(New Object() {"9p", "8p", "7p", "6p", "5p", "4p", "3p", "2p", "1p", "9d", "8d", "7d", "6d", "5d", "4d", "3d", "2d", "1d", "1k", "2k", "3k", "4k", "5k", "6k", "7k", "8k", "9k", "10k", "11k", "12k", "13k", "14k", "15k", "16k", "17k", "18k", "19k", "20k", "21k", "22k", "23k", "24k", "25k", "26k", "27k", "28k", "29k", "30k"})
        Me.cboRankBianco.Location = New System.Drawing.Point(209, 37)
        Me.cboRankBianco.Name = "cboRankBianco"
        Me.cboRankBianco.Size = New System.Drawing.Size(64, 21)
        Me.cboRankBianco.TabIndex = 48
        '
        'txtNero
        '
        Me.txtNero.Location = New System.Drawing.Point(446, 37)
        Me.txtNero.Name = "txtNero"
        Me.txtNero.Size = New System.Drawing.Size(199, 20)
        Me.txtNero.TabIndex = 52
        '
        'lblNero
        '
        Me.lblNero.AutoSize = True
        Me.lblNero.Location = New System.Drawing.Point(443, 21)
        Me.lblNero.Name = "lblNero"
        Me.lblNero.Size = New System.Drawing.Size(40, 13)
        Me.lblNero.TabIndex = 51
        Me.lblNero.Text = "lblNero"
        '
        'txtBianco
        '
        Me.txtBianco.Location = New System.Drawing.Point(9, 37)
        Me.txtBianco.Name = "txtBianco"
        Me.txtBianco.Size = New System.Drawing.Size(199, 20)
        Me.txtBianco.TabIndex = 47
        '
        'lblBianco
        '
        Me.lblBianco.AutoSize = True
        Me.lblBianco.Location = New System.Drawing.Point(6, 21)
        Me.lblBianco.Name = "lblBianco"
        Me.lblBianco.Size = New System.Drawing.Size(50, 13)
        Me.lblBianco.TabIndex = 46
        Me.lblBianco.Text = "lblBianco"
        '
        'cmdRicalibra
        '
        Me.cmdRicalibra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRicalibra.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRicalibra.ForeColor = System.Drawing.Color.Black
        Me.cmdRicalibra.Location = New System.Drawing.Point(726, 6)
        Me.cmdRicalibra.Name = "cmdRicalibra"
        Me.cmdRicalibra.Size = New System.Drawing.Size(42, 86)
        Me.cmdRicalibra.TabIndex = 217
        Me.cmdRicalibra.Text = "cmdRicalibra"
        Me.cmdRicalibra.UseVisualStyleBackColor = False
        '
        'cmdDueMosse
        '
        Me.cmdDueMosse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDueMosse.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdDueMosse.ForeColor = System.Drawing.Color.Black
        Me.cmdDueMosse.Location = New System.Drawing.Point(275, 6)
        Me.cmdDueMosse.Name = "cmdDueMosse"
        Me.cmdDueMosse.Size = New System.Drawing.Size(42, 86)
        Me.cmdDueMosse.TabIndex = 205
        Me.cmdDueMosse.Text = "cmdDueMosse"
        Me.cmdDueMosse.UseVisualStyleBackColor = False
        '
        'cmdScarta
        '
        Me.cmdScarta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScarta.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdScarta.ForeColor = System.Drawing.Color.Black
        Me.cmdScarta.Location = New System.Drawing.Point(685, 6)
        Me.cmdScarta.Name = "cmdScarta"
        Me.cmdScarta.Size = New System.Drawing.Size(42, 86)
        Me.cmdScarta.TabIndex = 215
        Me.cmdScarta.Text = "cmdScarta"
        Me.cmdScarta.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), System.Drawing.Image)
        Me.cmdExit.Location = New System.Drawing.Point(62, 51)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(40, 40)
        Me.cmdExit.TabIndex = 84
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInfo.Cursor = System.Windows.Forms.Cursors.Help
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdInfo.Location = New System.Drawing.Point(-1, 5)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(57, 86)
        Me.cmdInfo.TabIndex = 82
        Me.cmdInfo.UseVisualStyleBackColor = True
        '
        'fraPartita
        '
        Me.fraPartita.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPartita.Controls.Add(Me.trbMosse)
        Me.fraPartita.Controls.Add(Me.cmd0)
        Me.fraPartita.Controls.Add(Me.cmdDX)
        Me.fraPartita.Controls.Add(Me.cmdSX)
        Me.fraPartita.Controls.Add(Me.picStones)
        Me.fraPartita.Location = New System.Drawing.Point(584, -7)
        Me.fraPartita.Name = "fraPartita"
        Me.fraPartita.Size = New System.Drawing.Size(291, 341)
        Me.fraPartita.TabIndex = 6
        Me.fraPartita.TabStop = False
        '
        'trbMosse
        '
        Me.trbMosse.AutoSize = False
        Me.trbMosse.BackColor = System.Drawing.SystemColors.Window
        Me.trbMosse.Enabled = False
        Me.trbMosse.LargeChange = 10
        Me.trbMosse.Location = New System.Drawing.Point(9, 302)
        Me.trbMosse.Name = "trbMosse"
        Me.trbMosse.Size = New System.Drawing.Size(173, 30)
        Me.trbMosse.TabIndex = 8
        Me.trbMosse.TickFrequency = 10
        '
        'cmd0
        '
        Me.cmd0.Enabled = False
        Me.cmd0.Image = CType(resources.GetObject("cmd0.Image"), System.Drawing.Image)
        Me.cmd0.Location = New System.Drawing.Point(220, 301)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(32, 32)
        Me.cmd0.TabIndex = 10
        Me.cmd0.UseVisualStyleBackColor = True
        '
        'cmdDX
        '
        Me.cmdDX.Enabled = False
        Me.cmdDX.Image = CType(resources.GetObject("cmdDX.Image"), System.Drawing.Image)
        Me.cmdDX.Location = New System.Drawing.Point(251, 301)
        Me.cmdDX.Name = "cmdDX"
        Me.cmdDX.Size = New System.Drawing.Size(32, 32)
        Me.cmdDX.TabIndex = 11
        Me.cmdDX.UseVisualStyleBackColor = True
        '
        'cmdSX
        '
        Me.cmdSX.Enabled = False
        Me.cmdSX.Image = CType(resources.GetObject("cmdSX.Image"), System.Drawing.Image)
        Me.cmdSX.Location = New System.Drawing.Point(189, 301)
        Me.cmdSX.Name = "cmdSX"
        Me.cmdSX.Size = New System.Drawing.Size(32, 32)
        Me.cmdSX.TabIndex = 9
        Me.cmdSX.UseVisualStyleBackColor = True
        '
        'picStones
        '
        Me.picStones.ErrorImage = CType(resources.GetObject("picStones.ErrorImage"), System.Drawing.Image)
        Me.picStones.InitialImage = Nothing
        Me.picStones.Location = New System.Drawing.Point(2, 8)
        Me.picStones.Margin = New System.Windows.Forms.Padding(0)
        Me.picStones.Name = "picStones"
        Me.picStones.Size = New System.Drawing.Size(287, 287)
        Me.picStones.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picStones.TabIndex = 37
        Me.picStones.TabStop = False
        '
        'cmdTogli
        '
        Me.cmdTogli.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTogli.Enabled = False
        Me.cmdTogli.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdTogli.Image = CType(resources.GetObject("cmdTogli.Image"), System.Drawing.Image)
        Me.cmdTogli.Location = New System.Drawing.Point(953, 514)
        Me.cmdTogli.Name = "cmdTogli"
        Me.cmdTogli.Size = New System.Drawing.Size(57, 24)
        Me.cmdTogli.TabIndex = 80
        Me.cmdTogli.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdTogli.UseVisualStyleBackColor = True
        '
        'cmdAggiungi
        '
        Me.cmdAggiungi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAggiungi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdAggiungi.Image = CType(resources.GetObject("cmdAggiungi.Image"), System.Drawing.Image)
        Me.cmdAggiungi.Location = New System.Drawing.Point(890, 514)
        Me.cmdAggiungi.Name = "cmdAggiungi"
        Me.cmdAggiungi.Size = New System.Drawing.Size(57, 24)
        Me.cmdAggiungi.TabIndex = 79
        Me.cmdAggiungi.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAggiungi.UseVisualStyleBackColor = True
        '
        'lstMosse
        '
        Me.lstMosse.AllowDrop = True
        Me.lstMosse.AllowUserToResizeColumns = False
        Me.lstMosse.AllowUserToResizeRows = False
        Me.lstMosse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMosse.BackgroundColor = System.Drawing.SystemColors.Control
        Me.lstMosse.ColumnHeadersHeight = 21
        Me.lstMosse.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.lstMosse.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmN, Me.clmMossa})
        Me.lstMosse.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.lstMosse.EnableHeadersVisualStyles = False
        Me.lstMosse.GridColor = System.Drawing.SystemColors.ControlLight
        Me.lstMosse.Location = New System.Drawing.Point(891, -1)
        Me.lstMosse.MultiSelect = False
        Me.lstMosse.Name = "lstMosse"
        Me.lstMosse.RowHeadersVisible = False
        Me.lstMosse.RowHeadersWidth = 24
        Me.lstMosse.RowTemplate.Height = 18
        Me.lstMosse.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lstMosse.ShowCellToolTips = False
        Me.lstMosse.Size = New System.Drawing.Size(118, 517)
        Me.lstMosse.TabIndex = 78
        '
        'clmN
        '
        Me.clmN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmN.Frozen = True
        Me.clmN.HeaderText = "clmN"
        Me.clmN.MaxInputLength = 3
        Me.clmN.Name = "clmN"
        Me.clmN.ReadOnly = True
        Me.clmN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmN.Width = 42
        '
        'clmMossa
        '
        Me.clmMossa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmMossa.Frozen = True
        Me.clmMossa.HeaderText = "clmMossa"
        Me.clmMossa.MaxInputLength = 9
        Me.clmMossa.Name = "clmMossa"
        Me.clmMossa.ReadOnly = True
        Me.clmMossa.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmMossa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMossa.Width = 73
        '
        'stsStatus
        '
        Me.stsStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.prbWork})
        Me.stsStatus.Location = New System.Drawing.Point(0, 653)
        Me.stsStatus.Name = "stsStatus"
        Me.stsStatus.Size = New System.Drawing.Size(1008, 22)
        Me.stsStatus.TabIndex = 85
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = False
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(320, 17)
        Me.lblStatus.Text = "lblStatus"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'prbWork
        '
        Me.prbWork.AutoSize = False
        Me.prbWork.Name = "prbWork"
        Me.prbWork.Size = New System.Drawing.Size(670, 16)
        Me.prbWork.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.prbWork.Visible = False
        '
        'tabContenitore
        '
        Me.tabContenitore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabContenitore.Controls.Add(Me.tabOpzioni)
        Me.tabContenitore.Controls.Add(Me.tabPhotoKifu)
        Me.tabContenitore.Controls.Add(Me.tabErrori)
        Me.tabContenitore.Location = New System.Drawing.Point(-1, 348)
        Me.tabContenitore.Name = "tabContenitore"
        Me.tabContenitore.SelectedIndex = 0
        Me.tabContenitore.Size = New System.Drawing.Size(823, 123)
        Me.tabContenitore.TabIndex = 14
        '
        'tabOpzioni
        '
        Me.tabOpzioni.Controls.Add(Me.chkPK)
        Me.tabOpzioni.Controls.Add(Me.fraKifu)
        Me.tabOpzioni.Controls.Add(Me.txtUltimoFile)
        Me.tabOpzioni.Controls.Add(Me.chkSGF)
        Me.tabOpzioni.Controls.Add(Me.lblUltimoFile)
        Me.tabOpzioni.Controls.Add(Me.txtPrimoFile)
        Me.tabOpzioni.Controls.Add(Me.lblPrimoFile)
        Me.tabOpzioni.Location = New System.Drawing.Point(4, 22)
        Me.tabOpzioni.Name = "tabOpzioni"
        Me.tabOpzioni.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOpzioni.Size = New System.Drawing.Size(815, 97)
        Me.tabOpzioni.TabIndex = 0
        Me.tabOpzioni.Text = "tabOpzioni"
        Me.tabOpzioni.UseVisualStyleBackColor = True
        '
        'chkPK
        '
        Me.chkPK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPK.Checked = True
        Me.chkPK.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPK.Location = New System.Drawing.Point(358, 9)
        Me.chkPK.Name = "chkPK"
        Me.chkPK.Size = New System.Drawing.Size(142, 17)
        Me.chkPK.TabIndex = 19
        Me.chkPK.Text = "chkPK"
        Me.chkPK.UseVisualStyleBackColor = True
        '
        'tabPhotoKifu
        '
        Me.tabPhotoKifu.Controls.Add(Me.trbPausa)
        Me.tabPhotoKifu.Controls.Add(Me.lblPausa)
        Me.tabPhotoKifu.Controls.Add(Me.fraLingua)
        Me.tabPhotoKifu.Controls.Add(Me.fraVisualizzazione)
        Me.tabPhotoKifu.Controls.Add(Me.cmdSavePK)
        Me.tabPhotoKifu.Controls.Add(Me.chkMassimizza)
        Me.tabPhotoKifu.Location = New System.Drawing.Point(4, 22)
        Me.tabPhotoKifu.Name = "tabPhotoKifu"
        Me.tabPhotoKifu.Size = New System.Drawing.Size(815, 97)
        Me.tabPhotoKifu.TabIndex = 2
        Me.tabPhotoKifu.Text = "tabPhotoKifu"
        Me.tabPhotoKifu.UseVisualStyleBackColor = True
        '
        'trbPausa
        '
        Me.trbPausa.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbPausa.AutoSize = False
        Me.trbPausa.LargeChange = 1
        Me.trbPausa.Location = New System.Drawing.Point(544, 26)
        Me.trbPausa.Maximum = 5
        Me.trbPausa.Name = "trbPausa"
        Me.trbPausa.Size = New System.Drawing.Size(256, 21)
        Me.trbPausa.TabIndex = 109
        '
        'lblPausa
        '
        Me.lblPausa.AutoSize = True
        Me.lblPausa.Enabled = False
        Me.lblPausa.Location = New System.Drawing.Point(541, 10)
        Me.lblPausa.Name = "lblPausa"
        Me.lblPausa.Size = New System.Drawing.Size(47, 13)
        Me.lblPausa.TabIndex = 108
        Me.lblPausa.Text = "lblPausa"
        '
        'fraLingua
        '
        Me.fraLingua.Controls.Add(Me.optKO)
        Me.fraLingua.Controls.Add(Me.optIT)
        Me.fraLingua.Controls.Add(Me.optEN)
        Me.fraLingua.Location = New System.Drawing.Point(-3, 10)
        Me.fraLingua.Name = "fraLingua"
        Me.fraLingua.Size = New System.Drawing.Size(140, 100)
        Me.fraLingua.TabIndex = 100
        Me.fraLingua.TabStop = False
        Me.fraLingua.Text = "fraLingua"
        '
        'optKO
        '
        Me.optKO.AutoSize = True
        Me.optKO.Enabled = False
        Me.optKO.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optKO.ImageKey = "FlagKO.png"
        Me.optKO.ImageList = Me.imlFlags
        Me.optKO.Location = New System.Drawing.Point(8, 62)
        Me.optKO.Name = "optKO"
        Me.optKO.Size = New System.Drawing.Size(77, 17)
        Me.optKO.TabIndex = 103
        Me.optKO.TabStop = True
        Me.optKO.Text = "한국어"
        Me.optKO.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optKO.UseVisualStyleBackColor = True
        '
        'imlFlags
        '
        Me.imlFlags.ImageStream = CType(resources.GetObject("imlFlags.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlFlags.TransparentColor = System.Drawing.Color.Transparent
        Me.imlFlags.Images.SetKeyName(0, "FlagEN.png")
        Me.imlFlags.Images.SetKeyName(1, "FlagIT.png")
        Me.imlFlags.Images.SetKeyName(2, "FlagKO.png")
        '
        'optIT
        '
        Me.optIT.AutoSize = True
        Me.optIT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optIT.ImageKey = "FlagIT.png"
        Me.optIT.ImageList = Me.imlFlags
        Me.optIT.Location = New System.Drawing.Point(8, 43)
        Me.optIT.Name = "optIT"
        Me.optIT.Size = New System.Drawing.Size(75, 17)
        Me.optIT.TabIndex = 102
        Me.optIT.TabStop = True
        Me.optIT.Text = "Italiano"
        Me.optIT.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optIT.UseVisualStyleBackColor = True
        '
        'optEN
        '
        Me.optEN.AutoSize = True
        Me.optEN.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optEN.ImageKey = "FlagEN.png"
        Me.optEN.ImageList = Me.imlFlags
        Me.optEN.Location = New System.Drawing.Point(8, 24)
        Me.optEN.Name = "optEN"
        Me.optEN.Size = New System.Drawing.Size(75, 17)
        Me.optEN.TabIndex = 101
        Me.optEN.TabStop = True
        Me.optEN.Text = "English"
        Me.optEN.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optEN.UseVisualStyleBackColor = True
        '
        'fraVisualizzazione
        '
        Me.fraVisualizzazione.Controls.Add(Me.chkDecorazioni)
        Me.fraVisualizzazione.Controls.Add(Me.chkRettifica)
        Me.fraVisualizzazione.Controls.Add(Me.chkMostraFoto)
        Me.fraVisualizzazione.Location = New System.Drawing.Point(153, 10)
        Me.fraVisualizzazione.Name = "fraVisualizzazione"
        Me.fraVisualizzazione.Size = New System.Drawing.Size(375, 100)
        Me.fraVisualizzazione.TabIndex = 104
        Me.fraVisualizzazione.TabStop = False
        Me.fraVisualizzazione.Text = "fraVisualizzazione"
        '
        'chkDecorazioni
        '
        Me.chkDecorazioni.AutoSize = True
        Me.chkDecorazioni.Location = New System.Drawing.Point(26, 44)
        Me.chkDecorazioni.Name = "chkDecorazioni"
        Me.chkDecorazioni.Size = New System.Drawing.Size(100, 17)
        Me.chkDecorazioni.TabIndex = 106
        Me.chkDecorazioni.Text = "chkDecorazioni"
        Me.chkDecorazioni.UseVisualStyleBackColor = True
        '
        'chkRettifica
        '
        Me.chkRettifica.AutoSize = True
        Me.chkRettifica.Location = New System.Drawing.Point(8, 63)
        Me.chkRettifica.Name = "chkRettifica"
        Me.chkRettifica.Size = New System.Drawing.Size(83, 17)
        Me.chkRettifica.TabIndex = 107
        Me.chkRettifica.Tag = "False"
        Me.chkRettifica.Text = "chkRettifica"
        Me.chkRettifica.UseVisualStyleBackColor = True
        '
        'chkMostraFoto
        '
        Me.chkMostraFoto.AutoSize = True
        Me.chkMostraFoto.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMostraFoto.Checked = True
        Me.chkMostraFoto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMostraFoto.Location = New System.Drawing.Point(8, 25)
        Me.chkMostraFoto.Name = "chkMostraFoto"
        Me.chkMostraFoto.Size = New System.Drawing.Size(97, 17)
        Me.chkMostraFoto.TabIndex = 105
        Me.chkMostraFoto.Text = "chkMostraFoto"
        Me.chkMostraFoto.UseVisualStyleBackColor = True
        '
        'cmdSavePK
        '
        Me.cmdSavePK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSavePK.Enabled = False
        Me.cmdSavePK.Location = New System.Drawing.Point(673, 70)
        Me.cmdSavePK.Name = "cmdSavePK"
        Me.cmdSavePK.Size = New System.Drawing.Size(128, 22)
        Me.cmdSavePK.TabIndex = 111
        Me.cmdSavePK.Text = "cmdSavePK"
        Me.cmdSavePK.UseVisualStyleBackColor = True
        Me.cmdSavePK.Visible = False
        '
        'chkMassimizza
        '
        Me.chkMassimizza.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMassimizza.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMassimizza.Location = New System.Drawing.Point(543, 54)
        Me.chkMassimizza.Name = "chkMassimizza"
        Me.chkMassimizza.Size = New System.Drawing.Size(264, 48)
        Me.chkMassimizza.TabIndex = 110
        Me.chkMassimizza.Text = "chkMassimizza"
        Me.chkMassimizza.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMassimizza.UseVisualStyleBackColor = True
        '
        'tabErrori
        '
        Me.tabErrori.Controls.Add(Me.cmdTerzaSeq4)
        Me.tabErrori.Controls.Add(Me.cmdQuartaSeq4)
        Me.tabErrori.Controls.Add(Me.cmdSecondaSeq4)
        Me.tabErrori.Controls.Add(Me.cmdPrimaSeq4)
        Me.tabErrori.Controls.Add(Me.cmdMossa2PassoMossa1)
        Me.tabErrori.Controls.Add(Me.cmdMossa1PassoMossa2)
        Me.tabErrori.Controls.Add(Me.cmdPassoMossa)
        Me.tabErrori.Controls.Add(Me.cmdRianalizza)
        Me.tabErrori.Controls.Add(Me.cmdSecondaSequenza)
        Me.tabErrori.Controls.Add(Me.cmdPrimaSequenza)
        Me.tabErrori.Controls.Add(Me.cmdSecondaMossa)
        Me.tabErrori.Controls.Add(Me.cmdPrimaMossa)
        Me.tabErrori.Controls.Add(Me.lblSituazione)
        Me.tabErrori.Controls.Add(Me.cmdPasso)
        Me.tabErrori.Controls.Add(Me.cmdIgnora)
        Me.tabErrori.Controls.Add(Me.cmdDueMosse)
        Me.tabErrori.Controls.Add(Me.cmdRicalibra)
        Me.tabErrori.Controls.Add(Me.cmdScarta)
        Me.tabErrori.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tabErrori.Location = New System.Drawing.Point(4, 22)
        Me.tabErrori.Name = "tabErrori"
        Me.tabErrori.Padding = New System.Windows.Forms.Padding(3)
        Me.tabErrori.Size = New System.Drawing.Size(815, 97)
        Me.tabErrori.TabIndex = 1
        Me.tabErrori.Text = "tabErrori"
        Me.tabErrori.UseVisualStyleBackColor = True
        '
        'cmdTerzaSeq4
        '
        Me.cmdTerzaSeq4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTerzaSeq4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdTerzaSeq4.ForeColor = System.Drawing.Color.Black
        Me.cmdTerzaSeq4.Location = New System.Drawing.Point(480, 6)
        Me.cmdTerzaSeq4.Name = "cmdTerzaSeq4"
        Me.cmdTerzaSeq4.Size = New System.Drawing.Size(42, 86)
        Me.cmdTerzaSeq4.TabIndex = 210
        Me.cmdTerzaSeq4.Text = "cmdTerzaSeq4"
        Me.cmdTerzaSeq4.UseVisualStyleBackColor = False
        '
        'cmdQuartaSeq4
        '
        Me.cmdQuartaSeq4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdQuartaSeq4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdQuartaSeq4.ForeColor = System.Drawing.Color.Black
        Me.cmdQuartaSeq4.Location = New System.Drawing.Point(521, 6)
        Me.cmdQuartaSeq4.Name = "cmdQuartaSeq4"
        Me.cmdQuartaSeq4.Size = New System.Drawing.Size(42, 86)
        Me.cmdQuartaSeq4.TabIndex = 211
        Me.cmdQuartaSeq4.Text = "cmdQuartaSeq4"
        Me.cmdQuartaSeq4.UseVisualStyleBackColor = False
        '
        'cmdSecondaSeq4
        '
        Me.cmdSecondaSeq4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSecondaSeq4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdSecondaSeq4.ForeColor = System.Drawing.Color.Black
        Me.cmdSecondaSeq4.Location = New System.Drawing.Point(439, 6)
        Me.cmdSecondaSeq4.Name = "cmdSecondaSeq4"
        Me.cmdSecondaSeq4.Size = New System.Drawing.Size(42, 86)
        Me.cmdSecondaSeq4.TabIndex = 209
        Me.cmdSecondaSeq4.Text = "cmdSecondaSeq4"
        Me.cmdSecondaSeq4.UseVisualStyleBackColor = False
        '
        'cmdPrimaSeq4
        '
        Me.cmdPrimaSeq4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrimaSeq4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrimaSeq4.ForeColor = System.Drawing.Color.Black
        Me.cmdPrimaSeq4.Location = New System.Drawing.Point(398, 6)
        Me.cmdPrimaSeq4.Name = "cmdPrimaSeq4"
        Me.cmdPrimaSeq4.Size = New System.Drawing.Size(42, 86)
        Me.cmdPrimaSeq4.TabIndex = 208
        Me.cmdPrimaSeq4.Text = "cmdPrimaSeq4"
        Me.cmdPrimaSeq4.UseVisualStyleBackColor = False
        '
        'cmdMossa2PassoMossa1
        '
        Me.cmdMossa2PassoMossa1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMossa2PassoMossa1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMossa2PassoMossa1.ForeColor = System.Drawing.Color.Black
        Me.cmdMossa2PassoMossa1.Location = New System.Drawing.Point(644, 6)
        Me.cmdMossa2PassoMossa1.Name = "cmdMossa2PassoMossa1"
        Me.cmdMossa2PassoMossa1.Size = New System.Drawing.Size(42, 86)
        Me.cmdMossa2PassoMossa1.TabIndex = 214
        Me.cmdMossa2PassoMossa1.Text = "cmdMossa2PassoMossa1"
        Me.cmdMossa2PassoMossa1.UseVisualStyleBackColor = False
        '
        'cmdMossa1PassoMossa2
        '
        Me.cmdMossa1PassoMossa2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMossa1PassoMossa2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMossa1PassoMossa2.ForeColor = System.Drawing.Color.Black
        Me.cmdMossa1PassoMossa2.Location = New System.Drawing.Point(603, 6)
        Me.cmdMossa1PassoMossa2.Name = "cmdMossa1PassoMossa2"
        Me.cmdMossa1PassoMossa2.Size = New System.Drawing.Size(42, 86)
        Me.cmdMossa1PassoMossa2.TabIndex = 213
        Me.cmdMossa1PassoMossa2.Text = "cmdMossa1PassoMossa2"
        Me.cmdMossa1PassoMossa2.UseVisualStyleBackColor = False
        '
        'cmdPassoMossa
        '
        Me.cmdPassoMossa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPassoMossa.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPassoMossa.ForeColor = System.Drawing.Color.Black
        Me.cmdPassoMossa.Location = New System.Drawing.Point(562, 6)
        Me.cmdPassoMossa.Name = "cmdPassoMossa"
        Me.cmdPassoMossa.Size = New System.Drawing.Size(42, 86)
        Me.cmdPassoMossa.TabIndex = 212
        Me.cmdPassoMossa.Text = "cmdPassoMossa"
        Me.cmdPassoMossa.UseVisualStyleBackColor = False
        '
        'cmdRianalizza
        '
        Me.cmdRianalizza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRianalizza.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.cmdRianalizza.ForeColor = System.Drawing.Color.Black
        Me.cmdRianalizza.Location = New System.Drawing.Point(767, 6)
        Me.cmdRianalizza.Name = "cmdRianalizza"
        Me.cmdRianalizza.Size = New System.Drawing.Size(42, 86)
        Me.cmdRianalizza.TabIndex = 218
        Me.cmdRianalizza.Text = "cmdRianalizza"
        Me.cmdRianalizza.UseVisualStyleBackColor = False
        '
        'cmdSecondaSequenza
        '
        Me.cmdSecondaSequenza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSecondaSequenza.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdSecondaSequenza.ForeColor = System.Drawing.Color.Black
        Me.cmdSecondaSequenza.Location = New System.Drawing.Point(357, 6)
        Me.cmdSecondaSequenza.Name = "cmdSecondaSequenza"
        Me.cmdSecondaSequenza.Size = New System.Drawing.Size(42, 86)
        Me.cmdSecondaSequenza.TabIndex = 207
        Me.cmdSecondaSequenza.Text = "cmdSecondaSequenza"
        Me.cmdSecondaSequenza.UseVisualStyleBackColor = False
        '
        'cmdPrimaSequenza
        '
        Me.cmdPrimaSequenza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrimaSequenza.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrimaSequenza.ForeColor = System.Drawing.Color.Black
        Me.cmdPrimaSequenza.Location = New System.Drawing.Point(316, 6)
        Me.cmdPrimaSequenza.Name = "cmdPrimaSequenza"
        Me.cmdPrimaSequenza.Size = New System.Drawing.Size(42, 86)
        Me.cmdPrimaSequenza.TabIndex = 206
        Me.cmdPrimaSequenza.Text = "cmdPrimaSequenza"
        Me.cmdPrimaSequenza.UseVisualStyleBackColor = False
        '
        'cmdSecondaMossa
        '
        Me.cmdSecondaMossa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSecondaMossa.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdSecondaMossa.ForeColor = System.Drawing.Color.Black
        Me.cmdSecondaMossa.Location = New System.Drawing.Point(234, 6)
        Me.cmdSecondaMossa.Name = "cmdSecondaMossa"
        Me.cmdSecondaMossa.Size = New System.Drawing.Size(42, 86)
        Me.cmdSecondaMossa.TabIndex = 204
        Me.cmdSecondaMossa.Text = "cmdSecondaMossa"
        Me.cmdSecondaMossa.UseVisualStyleBackColor = False
        '
        'cmdPrimaMossa
        '
        Me.cmdPrimaMossa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrimaMossa.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrimaMossa.ForeColor = System.Drawing.Color.Black
        Me.cmdPrimaMossa.Location = New System.Drawing.Point(193, 6)
        Me.cmdPrimaMossa.Name = "cmdPrimaMossa"
        Me.cmdPrimaMossa.Size = New System.Drawing.Size(42, 86)
        Me.cmdPrimaMossa.TabIndex = 203
        Me.cmdPrimaMossa.Text = "cmdPrimaMossa"
        Me.cmdPrimaMossa.UseVisualStyleBackColor = False
        '
        'lblSituazione
        '
        Me.lblSituazione.BackColor = System.Drawing.Color.Transparent
        Me.lblSituazione.Image = CType(resources.GetObject("lblSituazione.Image"), System.Drawing.Image)
        Me.lblSituazione.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblSituazione.Location = New System.Drawing.Point(2, 10)
        Me.lblSituazione.Name = "lblSituazione"
        Me.lblSituazione.Size = New System.Drawing.Size(109, 89)
        Me.lblSituazione.TabIndex = 200
        Me.lblSituazione.Tag = "<"
        Me.lblSituazione.Text = "lblSituazione"
        '
        'cmdPasso
        '
        Me.cmdPasso.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPasso.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPasso.ForeColor = System.Drawing.Color.Black
        Me.cmdPasso.Location = New System.Drawing.Point(111, 6)
        Me.cmdPasso.Name = "cmdPasso"
        Me.cmdPasso.Size = New System.Drawing.Size(42, 86)
        Me.cmdPasso.TabIndex = 201
        Me.cmdPasso.Text = "cmdPasso"
        Me.cmdPasso.UseVisualStyleBackColor = False
        '
        'cmdIgnora
        '
        Me.cmdIgnora.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdIgnora.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdIgnora.ForeColor = System.Drawing.Color.Black
        Me.cmdIgnora.Location = New System.Drawing.Point(152, 6)
        Me.cmdIgnora.Name = "cmdIgnora"
        Me.cmdIgnora.Size = New System.Drawing.Size(42, 86)
        Me.cmdIgnora.TabIndex = 202
        Me.cmdIgnora.Text = "cmdIgnora"
        Me.cmdIgnora.UseVisualStyleBackColor = False
        '
        'fraComandi
        '
        Me.fraComandi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraComandi.Controls.Add(Me.cmdCreate)
        Me.fraComandi.Controls.Add(Me.cmdExit)
        Me.fraComandi.Controls.Add(Me.cmdInfo)
        Me.fraComandi.Location = New System.Drawing.Point(891, 547)
        Me.fraComandi.Name = "fraComandi"
        Me.fraComandi.Size = New System.Drawing.Size(101, 91)
        Me.fraComandi.TabIndex = 81
        Me.fraComandi.TabStop = False
        '
        'cmdCreate
        '
        Me.cmdCreate.Enabled = False
        Me.cmdCreate.Image = CType(resources.GetObject("cmdCreate.Image"), System.Drawing.Image)
        Me.cmdCreate.Location = New System.Drawing.Point(62, 5)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(40, 40)
        Me.cmdCreate.TabIndex = 83
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'picIcona
        '
        Me.picIcona.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picIcona.ErrorImage = Nothing
        Me.picIcona.Image = CType(resources.GetObject("picIcona.Image"), System.Drawing.Image)
        Me.picIcona.InitialImage = Nothing
        Me.picIcona.Location = New System.Drawing.Point(721, 334)
        Me.picIcona.MaximumSize = New System.Drawing.Size(64, 64)
        Me.picIcona.MinimumSize = New System.Drawing.Size(16, 16)
        Me.picIcona.Name = "picIcona"
        Me.picIcona.Size = New System.Drawing.Size(16, 16)
        Me.picIcona.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcona.TabIndex = 50
        Me.picIcona.TabStop = False
        Me.picIcona.Visible = False
        '
        'cmdPosizioneNero
        '
        Me.cmdPosizioneNero.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdPosizioneNero.ForeColor = System.Drawing.Color.Black
        Me.cmdPosizioneNero.Location = New System.Drawing.Point(173, -1)
        Me.cmdPosizioneNero.Name = "cmdPosizioneNero"
        Me.cmdPosizioneNero.Size = New System.Drawing.Size(168, 105)
        Me.cmdPosizioneNero.TabIndex = 4
        Me.cmdPosizioneNero.Text = "cmdPosizioneNero"
        Me.cmdPosizioneNero.UseVisualStyleBackColor = False
        Me.cmdPosizioneNero.Visible = False
        '
        'tmrLabel
        '
        Me.tmrLabel.Interval = 666
        '
        'fraFoto
        '
        Me.fraFoto.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFoto.Controls.Add(Me.cmdOK)
        Me.fraFoto.Controls.Add(Me.picFoto)
        Me.fraFoto.Location = New System.Drawing.Point(-1, -7)
        Me.fraFoto.Name = "fraFoto"
        Me.fraFoto.Size = New System.Drawing.Size(569, 341)
        Me.fraFoto.TabIndex = 0
        Me.fraFoto.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdOK.Enabled = False
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.Black
        Me.cmdOK.Location = New System.Drawing.Point(45, 51)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(479, 245)
        Me.cmdOK.TabIndex = 87
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = False
        Me.cmdOK.Visible = False
        '
        'fraFlusso
        '
        Me.fraFlusso.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFlusso.Controls.Add(Me.cmdElabora)
        Me.fraFlusso.Controls.Add(Me.cmdArresta)
        Me.fraFlusso.Location = New System.Drawing.Point(819, 362)
        Me.fraFlusso.Name = "fraFlusso"
        Me.fraFlusso.Size = New System.Drawing.Size(56, 108)
        Me.fraFlusso.TabIndex = 41
        Me.fraFlusso.TabStop = False
        '
        'lblToolTip
        '
        Me.lblToolTip.AutoSize = True
        Me.lblToolTip.BackColor = System.Drawing.SystemColors.Info
        Me.lblToolTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblToolTip.ForeColor = System.Drawing.SystemColors.InfoText
        Me.lblToolTip.Location = New System.Drawing.Point(348, 0)
        Me.lblToolTip.Name = "lblToolTip"
        Me.lblToolTip.Padding = New System.Windows.Forms.Padding(6, 3, 6, 3)
        Me.lblToolTip.Size = New System.Drawing.Size(67, 21)
        Me.lblToolTip.TabIndex = 5
        Me.lblToolTip.Text = "lblToolTip"
        Me.lblToolTip.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblToolTip.Visible = False
        '
        'tmrArresta
        '
        Me.tmrArresta.Interval = 666
        '
        'tmrHover
        '
        Me.tmrHover.Interval = 64
        '
        'tipInfo
        '
        Me.tipInfo.AutomaticDelay = 666
        '
        'cmdConferma
        '
        Me.cmdConferma.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdConferma.ForeColor = System.Drawing.Color.Black
        Me.cmdConferma.Location = New System.Drawing.Point(-1, -1)
        Me.cmdConferma.Name = "cmdConferma"
        Me.cmdConferma.Size = New System.Drawing.Size(168, 105)
        Me.cmdConferma.TabIndex = 86
        Me.cmdConferma.Text = "cmdConferma"
        Me.cmdConferma.UseVisualStyleBackColor = False
        Me.cmdConferma.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1008, 675)
        Me.Controls.Add(Me.cmdConferma)
        Me.Controls.Add(Me.lblToolTip)
        Me.Controls.Add(Me.fraFlusso)
        Me.Controls.Add(Me.lstMosse)
        Me.Controls.Add(Me.cmdPosizioneNero)
        Me.Controls.Add(Me.picIcona)
        Me.Controls.Add(Me.cmdTogli)
        Me.Controls.Add(Me.cmdAggiungi)
        Me.Controls.Add(Me.stsStatus)
        Me.Controls.Add(Me.fraInformazioni)
        Me.Controls.Add(Me.fraComandi)
        Me.Controls.Add(Me.fraFoto)
        Me.Controls.Add(Me.fraPartita)
        Me.Controls.Add(Me.tabContenitore)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(956, 695)
        Me.Name = "frmMain"
        Me.Text = "PhotoKifu by Jane Doe & John Roe"
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraKifu.ResumeLayout(False)
        Me.fraKifu.PerformLayout()
        Me.fraInformazioni.ResumeLayout(False)
        Me.fraInformazioni.PerformLayout()
        Me.fraPartita.ResumeLayout(False)
        CType(Me.trbMosse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picStones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstMosse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stsStatus.ResumeLayout(False)
        Me.stsStatus.PerformLayout()
        Me.tabContenitore.ResumeLayout(False)
        Me.tabOpzioni.ResumeLayout(False)
        Me.tabOpzioni.PerformLayout()
        Me.tabPhotoKifu.ResumeLayout(False)
        Me.tabPhotoKifu.PerformLayout()
        CType(Me.trbPausa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraLingua.ResumeLayout(False)
        Me.fraLingua.PerformLayout()
        Me.fraVisualizzazione.ResumeLayout(False)
        Me.fraVisualizzazione.PerformLayout()
        Me.tabErrori.ResumeLayout(False)
        Me.fraComandi.ResumeLayout(False)
        CType(Me.picIcona, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraFoto.ResumeLayout(False)
        Me.fraFlusso.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
