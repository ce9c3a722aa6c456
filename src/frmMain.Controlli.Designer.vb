Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents dlgBrowser As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblPrimoFile As System.Windows.Forms.Label
    Friend WithEvents txtPrimoFile As System.Windows.Forms.TextBox
    Friend WithEvents lblUltimoFile As System.Windows.Forms.Label
    Friend WithEvents txtUltimoFile As System.Windows.Forms.TextBox
    Friend WithEvents chkSGF As System.Windows.Forms.CheckBox
    Friend WithEvents cmdElabora As System.Windows.Forms.Button
    Friend WithEvents cmdArresta As System.Windows.Forms.Button
    Friend WithEvents fraKifu As System.Windows.Forms.GroupBox
    Friend WithEvents txtDPI As System.Windows.Forms.TextBox
    Friend WithEvents lblDPI As System.Windows.Forms.Label
    Friend WithEvents cboLarghezza As System.Windows.Forms.ComboBox
    Friend WithEvents txtLarghezza As System.Windows.Forms.TextBox
    Friend WithEvents chkKifu As System.Windows.Forms.CheckBox
    Friend WithEvents lblLarghezza As System.Windows.Forms.Label
    Friend WithEvents fraInformazioni As System.Windows.Forms.GroupBox
    Friend WithEvents txtTeamBianco As System.Windows.Forms.TextBox
    Friend WithEvents lblTeamBianco As System.Windows.Forms.Label
    Friend WithEvents txtTeamNero As System.Windows.Forms.TextBox
    Friend WithEvents lblTeamNero As System.Windows.Forms.Label
    Friend WithEvents cboRankNero As System.Windows.Forms.ComboBox
    Friend WithEvents cboRankBianco As System.Windows.Forms.ComboBox
    Friend WithEvents txtNero As System.Windows.Forms.TextBox
    Friend WithEvents lblNero As System.Windows.Forms.Label
    Friend WithEvents txtBianco As System.Windows.Forms.TextBox
    Friend WithEvents lblBianco As System.Windows.Forms.Label
    Friend WithEvents cboRegole As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegole As System.Windows.Forms.Label
    Friend WithEvents cboKomi As System.Windows.Forms.ComboBox
    Friend WithEvents lblKomi As System.Windows.Forms.Label
    Friend WithEvents cboHandicap As System.Windows.Forms.ComboBox
    Friend WithEvents lblHandicap As System.Windows.Forms.Label
    Friend WithEvents txtByoyomi As System.Windows.Forms.TextBox
    Friend WithEvents lblByoyomi As System.Windows.Forms.Label
    Friend WithEvents txtTempo As System.Windows.Forms.TextBox
    Friend WithEvents lblTempo As System.Windows.Forms.Label
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents txtTitolo As System.Windows.Forms.TextBox
    Friend WithEvents lblEsito As System.Windows.Forms.Label
End Class
