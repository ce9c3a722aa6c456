<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.lblVersione = New System.Windows.Forms.Label()
        Me.lnkLicenza = New System.Windows.Forms.LinkLabel()
        Me.picDonazione = New System.Windows.Forms.PictureBox()
        Me.cmdManuale = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        CType(Me.picDonazione, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitolo
        '
        Me.lblTitolo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitolo.Location = New System.Drawing.Point(12, 12)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(396, 24)
        '
        'lblVersione
        '
        Me.lblVersione.Location = New System.Drawing.Point(12, 42)
        Me.lblVersione.Name = "lblVersione"
        Me.lblVersione.Size = New System.Drawing.Size(396, 20)
        '
        'lnkLicenza
        '
        Me.lnkLicenza.Location = New System.Drawing.Point(12, 68)
        Me.lnkLicenza.Name = "lnkLicenza"
        Me.lnkLicenza.Size = New System.Drawing.Size(396, 20)
        Me.lnkLicenza.TabStop = True
        '
        'picDonazione
        '
        Me.picDonazione.Location = New System.Drawing.Point(12, 94)
        Me.picDonazione.Name = "picDonazione"
        Me.picDonazione.Size = New System.Drawing.Size(396, 60)
        Me.picDonazione.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'cmdManuale
        '
        Me.cmdManuale.Location = New System.Drawing.Point(12, 164)
        Me.cmdManuale.Name = "cmdManuale"
        Me.cmdManuale.Size = New System.Drawing.Size(150, 28)
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(308, 164)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 28)
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(420, 204)
        Me.Controls.Add(Me.lblTitolo)
        Me.Controls.Add(Me.lblVersione)
        Me.Controls.Add(Me.lnkLicenza)
        Me.Controls.Add(Me.picDonazione)
        Me.Controls.Add(Me.cmdManuale)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.picDonazione, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents lblVersione As System.Windows.Forms.Label
    Friend WithEvents lnkLicenza As System.Windows.Forms.LinkLabel
    Friend WithEvents picDonazione As System.Windows.Forms.PictureBox
    Friend WithEvents cmdManuale As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
