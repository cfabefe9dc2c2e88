<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModello
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuPrincipale = New System.Windows.Forms.MenuStrip
        Me.mnuImporta = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuControlloFormale = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRicerca = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRicercaCodiciAttivita = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRicercaAnagrafiche = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRicercaModelliBL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRicercaModelliSE = New System.Windows.Forms.ToolStripMenuItem
        Me.tabModello = New System.Windows.Forms.TabControl
        Me.stbStato = New System.Windows.Forms.StatusStrip
        Me.lblRisultatoRicerca = New System.Windows.Forms.ToolStripStatusLabel
        Me.mnuPrincipale.SuspendLayout()
        Me.stbStato.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuPrincipale
        '
        Me.mnuPrincipale.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuImporta, Me.mnuControlloFormale, Me.mnuRicerca})
        Me.mnuPrincipale.Name = "mnuPrincipale"
        '
        'mnuImporta
        '
        Me.mnuImporta.Name = "mnuImporta"
        Me.mnuImporta.Text = "&Importa da file CSV"
        '
        'mnuControlloFormale
        '
        Me.mnuControlloFormale.Name = "mnuControlloFormale"
        Me.mnuControlloFormale.Text = "&Controllo formale"
        '
        'mnuRicerca
        '
        Me.mnuRicerca.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRicercaCodiciAttivita, Me.mnuRicercaAnagrafiche, Me.mnuRicercaModelliBL, Me.mnuRicercaModelliSE})
        Me.mnuRicerca.Name = "mnuRicerca"
        Me.mnuRicerca.Text = "&Ricerca"
        '
        'mnuRicercaCodiciAttivita
        '
        Me.mnuRicercaCodiciAttivita.Name = "mnuRicercaCodiciAttivita"
        Me.mnuRicercaCodiciAttivita.Text = "Codici attività"
        '
        'mnuRicercaAnagrafiche
        '
        Me.mnuRicercaAnagrafiche.Name = "mnuRicercaAnagrafiche"
        Me.mnuRicercaAnagrafiche.Text = "Anagrafiche"
        '
        'mnuRicercaModelliBL
        '
        Me.mnuRicercaModelliBL.Name = "mnuRicercaModelliBL"
        Me.mnuRicercaModelliBL.Text = "Modelli BL"
        '
        'mnuRicercaModelliSE
        '
        Me.mnuRicercaModelliSE.Name = "mnuRicercaModelliSE"
        Me.mnuRicercaModelliSE.Text = "Modelli SE"
        '
        'tabModello
        '
        Me.tabModello.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabModello.Name = "tabModello"
        '
        'stbStato
        '
        Me.stbStato.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblRisultatoRicerca})
        Me.stbStato.Name = "stbStato"
        '
        'lblRisultatoRicerca
        '
        Me.lblRisultatoRicerca.Name = "lblRisultatoRicerca"
        '
        'frmModello
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.tabModello)
        Me.Controls.Add(Me.stbStato)
        Me.Controls.Add(Me.mnuPrincipale)
        Me.MainMenuStrip = Me.mnuPrincipale
        Me.Name = "frmModello"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Spesometro 2015"
        Me.mnuPrincipale.ResumeLayout(False)
        Me.mnuPrincipale.PerformLayout()
        Me.stbStato.ResumeLayout(False)
        Me.stbStato.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuPrincipale As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuImporta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuControlloFormale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRicerca As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRicercaCodiciAttivita As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRicercaAnagrafiche As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRicercaModelliBL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRicercaModelliSE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabModello As System.Windows.Forms.TabControl
    Friend WithEvents stbStato As System.Windows.Forms.StatusStrip
    Friend WithEvents lblRisultatoRicerca As System.Windows.Forms.ToolStripStatusLabel
End Class
