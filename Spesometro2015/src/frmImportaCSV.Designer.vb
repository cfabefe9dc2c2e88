<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportaCSV
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents optModelloFE As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloBL As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloFA As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloSA As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloNE As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents cmdGeneraFileEsempio As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdEsci As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdImporta As Janus.Windows.EditControls.UIButton
    Friend WithEvents OpenFileDialogCSV As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialogCSV As System.Windows.Forms.SaveFileDialog
    Friend WithEvents UiGroupBox2 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkIntestazioneSuPrimaRigaCSV As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents UiStatusBar1 As Janus.Windows.UI.StatusBar.UIStatusBar
    Friend WithEvents UiGroupBox6 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents optModelloSE As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloTU As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloFN As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloNR As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloFR As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optModelloDF As Janus.Windows.EditControls.UIRadioButton
End Class
