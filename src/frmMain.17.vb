Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variabili"
#End Region 'Variabili

End Class
