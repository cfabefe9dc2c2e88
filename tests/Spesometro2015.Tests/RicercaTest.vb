Imports Spesometro2015.My

''' <summary>
''' The search dialog frmRicerca, opened from the main window's menu on a test database.
''' </summary>
Public Class RicercaTest

    Public Sub New()
        ' xUnit creates a new instance for each test, so every test starts on a fresh database.
        NuovoDatabase()
    End Sub

    Private Shared Function Lista(ByVal f As Form) As Janus.Windows.GridEX.GridEX
        Return DirectCast(f, frmRicerca).rptcListaCerca
    End Function

    <Fact>
    Public Sub CodiciAttivita_FiltraMentreSiScrive_EOkRestituisceIlCodice()
        ' Inserted out of code order; the list comes back sorted by code.
        Inserisci("_CODICEATTIVITA", "CODICE", "031100", "DESCRIZIONE", "Pesca in acque marine")
        Inserisci("_CODICEATTIVITA", "CODICE", "011100", "DESCRIZIONE", "Coltivazione di cereali")
        Inserisci("_CODICEATTIVITA", "CODICE", "032100", "DESCRIZIONE", "Acquacoltura marina")
        Dim tutte, filtrate As String()
        Esegui(Sub() MyProject.Forms.frmModello.mnuRicercaCodiciAttivita.PerformClick(),
               Sub(f)
                   tutte = Righe(Lista(f))
                   ' Setting the filter refilters the grid straight away; "MARIN" matches "marine"
                   ' and "marina" whatever their case.
                   DirectCast(f, frmRicerca).txtFiltro.Text = "MARIN"
                   filtrate = Righe(Lista(f))
                   ' Row 1 of the filtered list is 032100, which OK then returns.
                   Lista(f).Row = 1
                   DirectCast(f, frmRicerca).cmdOk.PerformClick()
               End Sub)

        Assert.Equal({"011100|Coltivazione di cereali|011100 Coltivazione di cereali",
                      "031100|Pesca in acque marine|031100 Pesca in acque marine",
                      "032100|Acquacoltura marina|032100 Acquacoltura marina"}, tutte)
        Assert.Equal({"031100|Pesca in acque marine|031100 Pesca in acque marine",
                      "032100|Acquacoltura marina|032100 Acquacoltura marina"}, filtrate)
        Assert.Equal("032100", RisultatoRicerca)
    End Sub

    <Fact>
    Public Sub CodiciAttivita_DoppioClicRestituisceIlCodice_AnnullaNessuno()
        Inserisci("_CODICEATTIVITA", "CODICE", "031100", "DESCRIZIONE", "Pesca in acque marine")
        Dim annullato As String = Nothing
        Esegui(Sub()
                   MyProject.Forms.frmModello.mnuRicercaCodiciAttivita.PerformClick()
                   ' Read between the two searches because the second one overwrites the result.
                   annullato = RisultatoRicerca
                   MyProject.Forms.frmModello.mnuRicercaCodiciAttivita.PerformClick()
               End Sub,
               Sub(f) DirectCast(f, frmRicerca).cmdCancel.PerformClick(),
               Sub(f)
                   Lista(f).Row = 0
                   Dim elenco As Control = Lista(f).Controls(0)
                   ' Raises the protected OnDoubleClick of the grid's first child control through
                   ' reflection; the dialog treats that like OK on the current row.
                   GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(elenco, {EventArgs.Empty})
               End Sub)

        ' Cancel leaves an empty string, not Nothing.
        Assert.Equal("", annullato)
        Assert.Equal("031100", RisultatoRicerca)
    End Sub

    <Fact>
    Public Sub Modelli_BLeSE_DellAziendaCorrente()
        ' Only BL and SE rows of CodiceAna "1" are listed; row 3, with CodiceAna "2", is left out.
        Inserisci("AB_FRONTESPIZIO", "ID", 1, "CodiceAna", "1", "TIPO_DATI", "BL", "ANNO", 2015, "MESE", "T3")
        Inserisci("AB_FRONTESPIZIO", "ID", 2, "CodiceAna", "1", "TIPO_DATI", "SE", "ANNO", 2015, "MESE", "5")
        Inserisci("AB_FRONTESPIZIO", "ID", 3, "CodiceAna", "2", "TIPO_DATI", "BL", "ANNO", 2015, "MESE", "1")
        ' Row 4 has no ANNO or MESE, yet it is listed as 2015 Mensile 1.
        Inserisci("AB_FRONTESPIZIO", "ID", 4, "CodiceAna", "1", "TIPO_DATI", "BL")
        Dim bl, se As String()
        Dim sceltaBL As String = Nothing
        Esegui(Sub()
                   MyProject.Forms.frmModello.mnuRicercaModelliBL.PerformClick()
                   ' Read before the SE search replaces it.
                   sceltaBL = RisultatoRicerca
                   MyProject.Forms.frmModello.mnuRicercaModelliSE.PerformClick()
               End Sub,
               Sub(f)
                   bl = Righe(Lista(f))
                   DirectCast(f, frmRicerca).cmdOk.PerformClick()
               End Sub,
               Sub(f)
                   se = Righe(Lista(f))
                   DirectCast(f, frmRicerca).cmdOk.PerformClick()
               End Sub)

        ' MESE "T3" reads as Trimestrale 3, and a plain number such as "5" as Mensile with that
        ' month.
        Assert.Equal({"1|2015|Trimestrale|3|2015 Trimestrale 3", "4|2015|Mensile|1|2015 Mensile 1"}, bl)
        Assert.Equal({"2|2015|Mensile|5|2015 Mensile 5"}, se)
        ' OK with no row chosen returns the ID of the first listed row.
        Assert.Equal("1", sceltaBL)
        Assert.Equal("2", RisultatoRicerca)
    End Sub

    <Fact>
    Public Sub Anagrafiche_ClientiEFornitori()
        Inserisci("_ANA_CLI_FOR", "ID", 7, "COGNOME", "Rossi", "NOME", "Mario", "DATA_NASCITA", "01/01/1980", "COMUNE_NASCITA", "Roma", "PROVINCIA_NASCITA", "RM")
        ' A company: no personal fields, a denominazione and a foreign seat.
        Inserisci("_ANA_CLI_FOR", "ID", 8, "DENOMINAZIONE", "Bianchi Srl", "CITTA_SEDE_LEGALE", "Lugano", "STATO_ESTERO_SEDE_LEGALE", "071", "CODICE_IVA", "CHE123")
        Dim tutte, filtrate As String()
        Esegui(Sub() MyProject.Forms.frmModello.mnuRicercaAnagrafiche.PerformClick(),
               Sub(f)
                   tutte = Righe(Lista(f))
                   ' The filter "lugano" matches "Lugano" whatever its case.
                   DirectCast(f, frmRicerca).txtFiltro.Text = "lugano"
                   filtrate = Righe(Lista(f))
                   Lista(f).Row = 0
                   DirectCast(f, frmRicerca).cmdOk.PerformClick()
               End Sub)

        ' The last column joins every field with a single space, so empty fields leave runs of
        ' spaces; the company with ID 8 is listed first.
        Assert.Equal({"8|||||||Bianchi Srl|Lugano|071||CHE123|       Bianchi Srl Lugano 071  CHE123",
                      "7|Rossi|Mario|01/01/1980|Roma|RM||||||| Rossi Mario 01/01/1980 Roma RM      "}, tutte)
        Assert.Equal(1, filtrate.Length)
        Assert.Equal("8", RisultatoRicerca)
    End Sub

End Class
