Imports Spesometro2015.My

''' <summary>
''' The formal check of frmModello.
''' </summary>
Public Class ModelloTest

    <Fact>
    Public Sub ControlloFormale_DalMenu_SenzaErrori()
        Esegui(Sub()
                   Dim modello As frmModello = MyProject.Forms.frmModello
                   ' The FE row has a partita IVA, both dates and numeric amounts, so the check
                   ' has nothing to report.
                   modello.AggiungiRiga(modello.rptcFE, True, "01234567890", "", "", "", "", "", "07/03/2015", "08/03/2015", "FT/1", 100, 22)
                   modello.mnuControlloFormale.PerformClick()
               End Sub, Messaggio())

        Assert.Equal({"Controllo Formale: Nessun errore riscontrato."}, Messaggi)
    End Sub

    <Fact>
    Public Sub ControlloFormale_ElencaIProblemiDiOgniRiga()
        Esegui(Sub()
                   Dim modello As frmModello = MyProject.Forms.frmModello
                   ' FA rows: a 9-digit partita IVA, a row with neither code, and a row with only
                   ' a codice fiscale, which passes.
                   modello.AggiungiRiga(modello.rptcFA, False, "0123456789", "")
                   modello.AggiungiRiga(modello.rptcFA, False, "", "")
                   modello.AggiungiRiga(modello.rptcFA, False, "", "RSSMRA80A01H501U")
                   ' The dash makes the codice fiscale malformed.
                   modello.AggiungiRiga(modello.rptcSA, False, "RSSMRA80A01H50-U")
                   modello.AggiungiRiga(modello.rptcDF, False, "RSSMRA80A01H501U", "")
                   modello.AggiungiRiga(modello.rptcFR, False, "", "", "07/03/2015", "08/03/2015")
                   ' A BL row with only the surname is incomplete; the next one, with a
                   ' denominazione alone, passes.
                   modello.AggiungiRiga(modello.rptcBL, False, "Rossi", "", "", "", "", "", "")
                   modello.AggiungiRiga(modello.rptcBL, False, "", "", "", "", "", "", "Bianchi Srl")
                   ' The TU row has a name but no surname and no emission date, giving two
                   ' messages for one row.
                   modello.AggiungiRiga(modello.rptcTU, False, "", "Mario", "", "", "", "", "", "", "", "08/03/2015")
                   ' Called directly rather than from the menu, yet it still reports through a
                   ' message box.
                   modello.ControlloFormale()
               End Sub, Messaggio())

        ' The report groups by quadro in the order FA, SA, BL, DF, FR, TU, not the order the rows
        ' were added (BL came after FR), and lists only rows with problems.
        Assert.Equal({"Controllo Formale: " &
                      "Quadro FA, riga 1: partita IVA non valida (0123456789)" & vbCrLf &
                      "Quadro FA, riga 2: mancano la partita IVA e il codice fiscale" & vbCrLf &
                      "Quadro SA, riga 1: codice fiscale non valido (RSSMRA80A01H50-U)" & vbCrLf &
                      "Quadro BL, riga 1: mancano cognome e nome o la denominazione" & vbCrLf &
                      "Quadro DF, riga 1: manca Data operazione" & vbCrLf &
                      "Quadro FR, riga 1: manca la partita IVA" & vbCrLf &
                      "Quadro TU, riga 1: mancano cognome e nome" & vbCrLf &
                      "Quadro TU, riga 1: manca Data emissione doc/fatt." & vbCrLf}, Messaggi)
    End Sub

End Class
