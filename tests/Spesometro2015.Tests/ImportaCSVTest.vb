Imports Spesometro2015.My

''' <summary>
''' The import dialog frmImportaCSV, through its default instance as the main window uses it.
''' </summary>
Public Class ImportaCSVTest

    Private Const IntestazioneFE As String = "1) Partita IVA;2) Codice fiscale;3) Docum. Riepilog.;4) Iva non esposta in fattura;5) Noleggio Leasing;6) Auto Fattura;7) Data documento;8) Data registr.;9) N. Fatt./Doc.Riep.;10) Importo;11) Imposta;"

    <Fact>
    Public Sub GeneraFileEsempio_ScriveIntestazioneEFormatoDelQuadro()
        ' A unique name in the temp folder keeps repeated or parallel runs from reading each
        ' other's sample file, and the file-dialog handler answers the save dialog with it.
        Dim nome As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Esegui(Sub()
                   MyProject.Forms.frmImportaCSV.Show()
                   ' Choosing FE decides which quadro's sample is written: the expected file is
                   ' the numbered header plus one pattern line, where 9 stands for digits, A for
                   ' letters, X for the flags and GG/MM/AAAA for dates.
                   MyProject.Forms.frmImportaCSV.optModelloFE.Checked = True
                   MyProject.Forms.frmImportaCSV.cmdGeneraFileEsempio.PerformClick()
               End Sub, FileDialog(nome), Messaggio())

        Assert.Equal({IntestazioneFE, "99999999999;AAAAAA99A99A999A;X;X;A;X;GG/MM/AAAA;GG/MM/AAAA;AAAAAAAAAAAAAAAA;999999999;999999999"}, File.ReadAllLines(nome))
        ' Exactly one message, so a successful generation reports once and shows no other dialog.
        Assert.Equal({"Crea file: Creazione file ultimata."}, Messaggi)
    End Sub

    <Fact>
    Public Sub GeneraFileEsempio_CartellaDiSolaLettura_MostraLErroreERiabilitaLaFinestra()
        ' Captured inside the action, right after the failed write, to prove the window was
        ' re-enabled and the wait cursor cleared even though the write threw.
        Dim abilitata As Boolean
        ' The save dialog answers with a path under /proc, where no new file can be created, so
        ' the write fails.
        Esegui(Sub()
                   MyProject.Forms.frmImportaCSV.Show()
                   MyProject.Forms.frmImportaCSV.cmdGeneraFileEsempio.PerformClick()
                   abilitata = MyProject.Forms.frmImportaCSV.Enabled AndAlso Not MyProject.Forms.frmImportaCSV.UseWaitCursor
               End Sub, FileDialog("/proc/dettaglioFA.csv"), Messaggio())

        Assert.True(abilitata)
        ' A single message: the error, under the dialog's caption, with no success message after
        ' it.
        Assert.StartsWith("Crea file: Errore ", Assert.Single(Messaggi))
    End Sub

    <Fact>
    Public Sub Importa_NormalizzaLeRigheNellaGrigliaConITotali_EOffreIlControlloFormale()
        ' The first line is the header and is skipped, so the grid gets two rows; the second has
        ' no partita IVA, a lowercase codice fiscale, an impossible date (31/02) and a non-numeric
        ' amount.
        Dim csv As String = FileCsv(IntestazioneFE,
                                    "01234567890;RSSMRA80A01H501U;x;;c;X;07/03/2015;8/3/2015;FT/1;1.234;271",
                                    ";rssmra80a01h501u;S;X;F;;31/02/2015;;FT/2;abc;12")
        Dim valori As String() = Nothing
        Dim totali As String = Nothing
        Esegui(Sub()
                   ' AbilitaOpt checks the first enabled option, so it runs before FE is chosen;
                   ' called afterwards it would override that choice.
                   MyProject.Forms.frmImportaCSV.AbilitaOpt()
                   MyProject.Forms.frmImportaCSV.optModelloFE.Checked = True
                   MyProject.Forms.frmImportaCSV.Show()
                   ' The handlers answer, in turn, the open dialog, the formal-check question
                   ' (Yes) and the check's result.
                   MyProject.Forms.frmImportaCSV.cmdImporta.PerformClick()
                   valori = Righe(MyProject.Forms.frmModello.rptcFE)
                   totali = MyProject.Forms.frmModello.rptcFE.Parent.Controls("lblTotali").Text
               End Sub, FileDialog(csv), Messaggio(DialogResult.Yes), Messaggio())

        ' The codice fiscale is kept only without a partita IVA; flags keep only X, the document
        ' type only A to E; dates are rewritten, or emptied when unreadable; amounts lose their
        ' dots and become 0 when not numeric.
        Assert.Equal({"01234567890||X||C|X|07/03/2015|08/03/2015|FT/1|1234|271",
                      "|RSSMRA80A01H501U||X|||||FT/2|0|12"}, valori)
        ' Worked totals: Importo 1234 + 0 = 1234, Imposta 271 + 12 = 283, over two rows.
        Assert.Equal("Righe: 2 - Importo: 1234 - Imposta: 283", totali)
        ' Both dates of row 2 were emptied on import, the 31/02 one as unreadable, so the check
        ' reports each as missing.
        Assert.Equal({"Controllo Formale: Importazione terminata. Vuoi eseguire il controllo formale dei quadri?",
                      "Controllo Formale: Quadro FE, riga 2: manca Data documento" & vbCrLf & "Quadro FE, riga 2: manca Data registr." & vbCrLf}, Messaggi)
    End Sub

    <Fact>
    Public Sub Importa_SenzaEscludiPrimaRiga_ImportaAncheLaPrimaRiga()
        ' With the first-row option off, the first line is data too; row one shows "1 500" losing
        ' its space and "b" uppercased, row two shows a non-numeric "x" turned into 0 and "Z"
        ' emptied.
        Dim csv As String = FileCsv("RSSMRA80A01H501U;3;1 500;b", "rssmra80a01h501u;x;7;Z")
        Dim valori As String() = Nothing
        Esegui(Sub()
                   MyProject.Forms.frmImportaCSV.optModelloSA.Checked = True
                   MyProject.Forms.frmImportaCSV.chkIntestazioneSuPrimaRigaCSV.Checked = False
                   MyProject.Forms.frmImportaCSV.Show()
                   MyProject.Forms.frmImportaCSV.cmdImporta.PerformClick()
                   ' Messaggio(No) declines the formal check, so only the grid is inspected.
                   valori = Righe(MyProject.Forms.frmModello.rptcSA)
               End Sub, FileDialog(csv), Messaggio(DialogResult.No))

        Assert.Equal({"RSSMRA80A01H501U|3|1500|B", "RSSMRA80A01H501U|0|7|"}, valori)
    End Sub

    <Fact>
    Public Sub Importa_ErroreSuUnCampo_LoMostraEProsegue()
        ' "x" as N. Op. Passive makes CInt fail: the handler shows the error and the row still
        ' lands, with that field 0.
        Dim csv As String = FileCsv("intestazione", "012 345.678-90;RSSMRA80A01H501U;s;12a;x;F;1.000;200;;;;;;;;5")
        Dim valori As String() = Nothing
        Esegui(Sub()
                   MyProject.Forms.frmImportaCSV.AbilitaOpt()
                   MyProject.Forms.frmImportaCSV.Show()
                   MyProject.Forms.frmImportaCSV.cmdImporta.PerformClick()
                   valori = Righe(MyProject.Forms.frmModello.rptcFA)
               End Sub, FileDialog(csv), Messaggio(), Messaggio(DialogResult.No))

        ' The partita IVA loses its spaces, dots and dashes; the codice fiscale is dropped because
        ' a partita IVA is present; "12a" and the empty numeric fields become 0.
        Assert.Equal({"01234567890|||0|0||1000|200|0|0|0|0|0|0|0|5"}, valori)
        ' 13 is the Visual Basic type-mismatch error number raised by CInt on "x".
        Assert.StartsWith("Import elenchi modelli da file .CSV: Errore 13: ", Messaggi(0))
    End Sub

    <Fact>
    Public Sub Importa_CopiaNonRiuscita_MostraLErroreUnaVoltaEFinisce()
        ' TEMP names a folder that does not exist, so neither schema.ini nor the copy can be made.
        Dim csv As String = FileCsv("RSSMRA80A01H501U;3;1500;B")
        Dim temp As String = Environment.GetEnvironmentVariable("TEMP")
        Dim abilitata As Boolean
        ' Points TEMP at a fresh subfolder name under the real temp folder.
        Environment.SetEnvironmentVariable("TEMP", Path.Combine(temp, Guid.NewGuid().ToString("N")))
        Try
            Esegui(Sub()
                       MyProject.Forms.frmImportaCSV.optModelloSA.Checked = True
                       MyProject.Forms.frmImportaCSV.Show()
                       MyProject.Forms.frmImportaCSV.cmdImporta.PerformClick()
                       abilitata = MyProject.Forms.frmImportaCSV.Enabled
                   End Sub, FileDialog(csv), Messaggio())
        Finally
            ' Restored in Finally so an exception in the action cannot leave later tests with the
            ' unusable TEMP.
            Environment.SetEnvironmentVariable("TEMP", temp)
        End Try

        Assert.True(abilitata)
        ' Assert.Single proves the failure is reported once and the import stops there, without
        ' the formal-check question.
        Assert.StartsWith("Import elenchi modelli da file .CSV: Errore ", Assert.Single(Messaggi))
    End Sub

    <Fact>
    Public Sub AbilitaOpt_SegueLePagineDelModello_EScegliLaPrimaAbilitata()
        Dim abilitate, scelta As String
        Esegui(Sub()
                   ' Disabling these pages should disable the matching options in the import
                   ' dialog that mnuImporta opens.
                   MyProject.Forms.frmModello.tabModello.TabPages("UiTabPageFA").Enabled = False
                   MyProject.Forms.frmModello.tabModello.TabPages("UiTabPageBL").Enabled = False
                   MyProject.Forms.frmModello.tabModello.TabPages("UiTabPageNR").Enabled = False
                   MyProject.Forms.frmModello.mnuImporta.PerformClick()
               End Sub,
               Sub(f)
                   ' Sorted by name only so the enabled list below has a stable order.
                   Dim opzioni = f.Controls("UiGroupBox1").Controls.OfType(Of RadioButton)().OrderBy(Function(o) o.Name)
                   ' Substring(10) drops the "optModello" prefix, leaving the quadro code.
                   abilitate = String.Join(" ", opzioni.Where(Function(o) o.Enabled).Select(Function(o) o.Name.Substring(10)))
                   ' Single also fails if no option or more than one is checked.
                   scelta = opzioni.Single(Function(o) o.Checked).Name
                   ' Closing the modal dialog lets the menu click return and Esegui finish.
                   DirectCast(f, frmImportaCSV).cmdEsci.PerformClick()
               End Sub)

        ' FA, BL and NR, whose pages were disabled, are the only options missing.
        Assert.Equal("DF FE FN FR NE SA SE TU", abilitate)
        ' FE is chosen although DF sorts first by name, so the choice follows the dialog's own
        ' order of options, not the name order used above.
        Assert.Equal("optModelloFE", scelta)
    End Sub

    <Fact>
    Public Sub Esci_ChiudeLaFinestra()
        ' A reference of its own is kept because, once the form is disposed, reading the default
        ' instance again would create a new form.
        Dim importa As frmImportaCSV = Nothing
        Esegui(Sub()
                   importa = MyProject.Forms.frmImportaCSV
                   importa.Show()
                   importa.cmdEsci.PerformClick()
               End Sub)

        ' IsDisposed shows that Esci closes the form rather than only hiding it.
        Assert.True(importa.IsDisposed)
    End Sub

End Class
