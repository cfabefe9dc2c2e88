Imports System.Text.RegularExpressions
Imports Janus.Windows.GridEX

''' <summary>
''' Main window: one tab page a section (quadro), each with the grid of its rows and a label
''' with its totals, and the menu of the import, the formal check and the searches.
''' </summary>
Public Class frmModello

    Friend rptcFA, rptcSA, rptcBL, rptcFE, rptcNE, rptcDF, rptcFR, rptcNR, rptcFN, rptcTU, rptcSE As GridEX

    Public Sub New()
        InitializeComponent()
        ' Columns in the order in which the import hands the values to AggiungiRiga, with the
        ' captions of the sample file's header; the two numbers are the first and the last
        ' amount column (the fields that the sample file shapes as 999999999).
        rptcFA = NuovoQuadro("FA", 7, 16, "Partita IVA;Codice fiscale;Docum. Riepilog.;N. Op. Attive;N. Op. Passive;Noleggio Leasing;Att. Tot.imponibile, non imp., esenti;Att. Tot.imposta;Att. Oper. con IVA non esposta;Att. Tot. note di variazione;Att. Tot imposta note di variazione.;Pass. Tot.imponibile, non imp., esenti;Pass. Tot.imposta;Pass. Oper. con IVA non esposta;Pass. Tot. note di variazione;Pass. Tot imposta note di variazione.")
        rptcSA = NuovoQuadro("SA", 3, 3, "Codice Fiscale del Cliente;N. delle operazioni;Importo complessivo;Noleggio Leasing")
        rptcBL = NuovoQuadro("BL", 15, 25, "Cognome;Nome;Data di nascita;Comune/Stato estero di nascita;Prov.;Cod. Stato Est.;Denominazione/Ragione sociale;Città estera della sede legale;Cod. Stato est. sede;Indirizzo estero della sede legale;Codice identificativo IVA;Op. con paesi con fisc. priv.;Op. con soggetti non resid.;Acq. servizi da non resid.;Att. Tot.imponibile, non imp., esenti;Att. Tot.imposta;Att. Oper. no IVA cessione beni;Att. Oper. no IVA prest. servizi;Att. Tot imponibile note di variazione.;Att. Tot imposta note di variazione.;Pass. Tot.imponibile, non imp., esenti;Pass. Tot.imposta;Pass. Oper. con IVA non esposta;Pass. Tot. note di variazione;Pass. Tot imposta note di variazione.;Campo 26")
        rptcFE = NuovoQuadro("FE", 10, 11, "Partita IVA;Codice fiscale;Docum. Riepilog.;Iva non esposta in fattura;Noleggio Leasing;Auto Fattura;Data documento;Data registr.;N. Fatt./Doc.Riep.;Importo;Imposta")
        rptcNE = NuovoQuadro("NE", 6, 7, "Partita IVA;Codice fiscale;Data documento;Data registr.;N. Nota;Importo;Imposta")
        rptcDF = NuovoQuadro("DF", 3, 3, "Codice fiscale cliente;Data operazione;Importo compl.;Noleggio Leasing")
        rptcFR = NuovoQuadro("FR", 8, 9, "Partita IVA;Docum. Riepilog.;Data documento;Data registr.;Iva non esposta in fattura;Oper.in reverse charge;Auto Fattura;Importo;Imposta")
        rptcNR = NuovoQuadro("NR", 4, 5, "Partita IVA;Data documento;Data registr.;Importo;Imposta")
        rptcFN = NuovoQuadro("FN", 15, 16, "Cognome;Nome;Data di nascita;Comune/Stato estero di nascita;Prov.;Cod. Stato Est.;Denominazione/Ragione sociale;Città estera della sede legale;Cod. Stato est. sede;Indirizzo estero della sede legale;Data emissione doc/fatt.;Data reg.fatura;N.Fattura;Noleggio Leasing;Importo;Imposta")
        rptcTU = NuovoQuadro("TU", 12, 13, "Cognome;Nome;Data di nascita;Comune/Stato estero di nascita;Prov.;Città estera della residenza;Cod. Stato est.;Indirizzo estero della residenza;Data emissione doc/fatt.;Data reg.fatura;N.Fattura;Imponibile/Importo;Imposta")
        rptcSE = NuovoQuadro("SE", 15, 16, "Cognome;Nome;Data di nascita;Comune/Stato estero di nascita;Prov.;Cod. Stato Est.;Denominazione/Ragione sociale;Città estera della sede legale;Cod. Stato est. sede;Indirizzo estero della sede legale;Codice ident. IVA;Data emissione doc/fatt.;Data reg.fatura;N.Fattura;Importo;Imposta;Campo 17")
    End Sub

    ''' <summary>
    ''' Adds the tab page UiTabPage + quadro with its grid rptc + quadro and its totals label.
    ''' </summary>
    Private Function NuovoQuadro(ByVal quadro As String, ByVal primoImporto As Integer, ByVal ultimoImporto As Integer, ByVal intestazioni As String) As GridEX
        Dim pagina As New TabPage(quadro) With {.Name = "UiTabPage" & quadro}
        Dim griglia As New GridEX With {.Name = "rptc" & quadro, .Dock = DockStyle.Fill, .Tag = New Integer() {primoImporto, ultimoImporto}}
        For Each intestazione As String In intestazioni.Split(";"c)
            griglia.RootTable.Columns.Add(intestazione)
        Next
        pagina.Controls.Add(griglia)
        pagina.Controls.Add(New Label With {.Name = "lblTotali", .Dock = DockStyle.Bottom, .Height = 40})
        tabModello.TabPages.Add(pagina)
        CalcolaTotali(griglia)
        Return griglia
    End Function

    ''' <summary>
    ''' Adds one row to the grid with the values in column order. The totals are recalculated
    ''' only when ricalcola is True and no import is adding rows.
    ''' </summary>
    Public Sub AggiungiRiga(ByVal griglia As GridEX, ByVal ricalcola As Boolean, ByVal ParamArray valori() As Object)
        Dim riga As GridEXRow = griglia.AddItem()
        riga.BeginEdit()
        For i As Integer = 0 To valori.Length - 1
            riga.Cells(i).Value = valori(i)
        Next
        riga.EndEdit()
        If ricalcola AndAlso Not InsRigoDaImportazione Then CalcolaTotali(griglia)
    End Sub

    ''' <summary>
    ''' Shows in the grid's page the number of rows and the sum of each amount column.
    ''' </summary>
    Public Sub CalcolaTotali(ByVal griglia As GridEX)
        Dim importi() As Integer = griglia.Tag
        Dim testo As String = "Righe: " & griglia.RowCount
        For colonna As Integer = importi(0) - 1 To importi(1) - 1
            Dim totale As Long = 0
            For Each riga As GridEXRow In griglia.GetRows()
                totale += CLng(Val(riga.Cells(colonna).Value & ""))
            Next
            testo &= " - " & griglia.RootTable.Columns(colonna).Caption & ": " & totale
        Next
        griglia.Parent.Controls("lblTotali").Text = testo
    End Sub

    ''' <summary>
    ''' Checks every row of every section and lists each problem in one message box, or says
    ''' that no errors were found.
    ''' </summary>
    Public Sub ControlloFormale()
        Dim elenco As String = ""
        For Each pagina As TabPage In tabModello.TabPages
            Dim griglia As GridEX = pagina.Controls("rptc" & pagina.Text)
            Dim numero As Integer = 0
            For Each riga As GridEXRow In griglia.GetRows()
                numero += 1
                For Each problema As String In ProblemiRiga(pagina.Text, griglia, riga)
                    elenco &= "Quadro " & pagina.Text & ", riga " & numero & ": " & problema & vbCrLf
                Next
            Next
        Next
        If elenco = "" Then elenco = "Nessun errore riscontrato."
        MsgBox(elenco, MsgBoxStyle.Information, "Controllo Formale")
    End Sub

    ''' <summary>
    ''' The problems of one row: the identifiers that its section needs (partita IVA of 11 digits,
    ''' codice fiscale of 16 letters and digits, or the names) and its dates, which the import
    ''' empties when it cannot read them.
    ''' </summary>
    Private Function ProblemiRiga(ByVal quadro As String, ByVal griglia As GridEX, ByVal riga As GridEXRow) As List(Of String)
        Dim problemi As New List(Of String)
        Dim partitaIva As Integer = -1
        Dim codiceFiscale As Integer = -1
        Dim colonneData() As Integer = {}
        Select Case quadro
            Case "FA" : partitaIva = 0 : codiceFiscale = 1
            Case "FE" : partitaIva = 0 : codiceFiscale = 1 : colonneData = {6, 7}
            Case "NE" : partitaIva = 0 : codiceFiscale = 1 : colonneData = {2, 3}
            Case "SA" : codiceFiscale = 0
            Case "DF" : codiceFiscale = 0 : colonneData = {1}
            Case "FR" : partitaIva = 0 : colonneData = {2, 3}
            Case "NR" : partitaIva = 0 : colonneData = {1, 2}
            Case "FN" : colonneData = {10, 11}
            Case "SE" : colonneData = {11, 12}
            Case "TU" : colonneData = {8, 9}
        End Select
        Dim nominativo As Boolean = Campo(riga, 0) <> "" AndAlso Campo(riga, 1) <> ""
        If quadro = "TU" AndAlso Not nominativo Then problemi.Add("mancano cognome e nome")
        If (quadro = "BL" OrElse quadro = "FN" OrElse quadro = "SE") AndAlso Not nominativo AndAlso Campo(riga, 6) = "" Then
            problemi.Add("mancano cognome e nome o la denominazione")
        End If
        If partitaIva >= 0 AndAlso codiceFiscale >= 0 AndAlso Campo(riga, partitaIva) = "" AndAlso Campo(riga, codiceFiscale) = "" Then
            problemi.Add("mancano la partita IVA e il codice fiscale")
        ElseIf codiceFiscale < 0 AndAlso partitaIva >= 0 AndAlso Campo(riga, partitaIva) = "" Then
            problemi.Add("manca la partita IVA")
        ElseIf partitaIva < 0 AndAlso codiceFiscale >= 0 AndAlso Campo(riga, codiceFiscale) = "" Then
            problemi.Add("manca il codice fiscale")
        End If
        If partitaIva >= 0 AndAlso Campo(riga, partitaIva) <> "" AndAlso Not Regex.IsMatch(Campo(riga, partitaIva), "^[0-9]{11}$") Then
            problemi.Add("partita IVA non valida (" & Campo(riga, partitaIva) & ")")
        End If
        If codiceFiscale >= 0 AndAlso Campo(riga, codiceFiscale) <> "" AndAlso Not Regex.IsMatch(Campo(riga, codiceFiscale), "^[A-Z0-9]{16}$") Then
            problemi.Add("codice fiscale non valido (" & Campo(riga, codiceFiscale) & ")")
        End If
        For Each colonna As Integer In colonneData
            If Campo(riga, colonna) = "" Then problemi.Add("manca " & griglia.RootTable.Columns(colonna).Caption)
        Next
        Return problemi
    End Function

    Private Function Campo(ByVal riga As GridEXRow, ByVal colonna As Integer) As String
        Return Trim(riga.Cells(colonna).Value & "")
    End Function

    Private Sub mnuImporta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuImporta.Click
        frmImportaCSV.AbilitaOpt()
        frmImportaCSV.ShowDialog(Me)
    End Sub

    Private Sub mnuControlloFormale_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuControlloFormale.Click
        ControlloFormale()
    End Sub

    Private Sub mnuRicercaCodiciAttivita_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRicercaCodiciAttivita.Click
        Ricerca("_CODICEATTIVITA")
    End Sub

    Private Sub mnuRicercaAnagrafiche_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRicercaAnagrafiche.Click
        Ricerca("_ANA_CLI_FOR")
    End Sub

    Private Sub mnuRicercaModelliBL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRicercaModelliBL.Click
        Ricerca("Modelli", "BL")
    End Sub

    Private Sub mnuRicercaModelliSE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRicercaModelliSE.Click
        Ricerca("Modelli", "SE")
    End Sub

    ''' <summary>Shows the search dialog for the list and then the key that it handed back.</summary>
    Private Sub Ricerca(ByVal tabella As String, Optional ByVal parametro As String = "")
        Dim dialogo As New frmRicerca
        dialogo.CostruisciRicerca(tabella, parametro)
        dialogo.ShowDialog(Me)
        lblRisultatoRicerca.Text = "Risultato ricerca: " & RisultatoRicerca
    End Sub

End Class
