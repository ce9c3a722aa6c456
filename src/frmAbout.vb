Imports System.IO

''' <summary>
''' The About box, shown through its default instance by cmdInfo and F2, in the current language.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = D("About PhotoKifu")
        lblTitolo.Text = "PhotoKifu v" & Versione & D(" by ") & "Luca Ferri" & D(" and ") & "Paolo Gatti"
        ' The version appears only if the text returned by D still contains the literal ?.?.?,
        ' which is then replaced by Versione.
        lblVersione.Text = D("Version ?.?.? for Windows operating systems").Replace("?.?.?", Versione)
        lnkLicenza.Text = D("http://creativecommons.org/licenses/by-nc-nd/4.0/")
        ' The bytes are read into a MemoryStream rather than opened with Image.FromFile, so the
        ' PNG file is not kept locked. If it is missing, picDonazione keeps its current image.
        If File.Exists(HomePath & D("Donate.png")) Then picDonazione.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(HomePath & D("Donate.png"))))
        cmdManuale.Text = D("&User manual")
        cmdOK.Text = D("&OK")
    End Sub

    Private Sub lnkLicenza_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLicenza.LinkClicked
        Try
            ' The link's own text is the address opened, and any failure gives only a beep.
            Process.Start(lnkLicenza.Text)
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub cmdManuale_Click(sender As Object, e As EventArgs) Handles cmdManuale.Click
        Try
            ' Any failure to open the PDF shows the restore message instead.
            Process.Start(HomePath & D("ReadMe.EN") & ".pdf")
        Catch ex As Exception
            MsgBox(D("PhotoKifu can NOT open the user manual") & vbCrLf & D("Restore it from a distribution of PhotoKifu v") & Versione, MsgBoxStyle.Exclamation, D("About PhotoKifu"))
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Close()
    End Sub
End Class
