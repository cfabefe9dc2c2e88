' Imports a user-chosen CSV file into one of eleven grids on frmModello. The checked model option
' decides which grid receives the rows and how many columns the file must have. The file is copied
' into the TEMP folder as dettaglio.csv, next to a schema.ini written for this run, and is then
' read row by row through an ADO connection to the ODBC text driver. For each row the shared Dato
' array is cleared and filled column by column by the branch for the checked model, then handed to
' frmModello.AggiungiRiga, with InsRigoDaImportazione raised while rows are added. After the last
' row the connection is closed, the grid is refetched and its totals recalculated, and the user is
' offered the formal check.
Imports System.IO
Imports Janus.Windows.GridEX

Partial Public Class frmImportaCSV

    ''' <summary>
    ''' Runs the whole import on the UI thread inside this one handler. It returns early only on a
    ''' cancelled dialog, a rejected column count, or an error while the file is prepared, copied or
    ''' opened. Every other path, including an empty file, ends at the shared restore of the form
    ''' followed by the prompt.
    ''' </summary>
    Private Sub cmdImporta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImporta.Click
        ' Any runtime error jumps to Errore. That handler resumes at the statement after the one
        ' that failed, so no single failure ends the import, and a failed assignment leaves its
        ' Dato element unchanged. Only while the file is copied and opened do errors jump to
        ' ErroreApertura instead, which ends the import.
        On Error GoTo Errore

        ' Starts on the FA grid so the variable is never Nothing. The option chain below replaces
        ' it, and with no option checked the import keeps targeting this grid.
        Dim gtabGriglia As GridEX = frmModello.rptcFA
        Dim NomeFileCSV As String
        Dim Connessione As ADODB.Connection
        Dim Recordset As ADODB.Recordset
        Dim NumeroColonneFileCSV As Integer
        Dim percorsoTemp As String
        ' Counts only rows that went through a per-model branch. A skipped header row is not
        ' counted, although it still advances the progress bar.
        Dim ContaRecord As Long

        ' The path ends in a backslash so that file names can be appended directly. The TEMP
        ' folder holds both schema.ini and the copied file.
        percorsoTemp = Environment.GetEnvironmentVariable("TEMP") & "\"

        ' Both ADO objects exist before any file is touched, so ErroreApertura can read
        ' Connessione.State even when the failure comes before the connection was ever opened.
        Connessione = New ADODB.Connection
        Recordset = New ADODB.Recordset

        ' The expected column count stays 0 unless a model option is checked. In that case the
        ' count check below rejects any file that has at least one column.
        NumeroColonneFileCSV = 0
        'Modifico il campo dove scegliere il percorso del file
        OpenFileDialogCSV.Title = "Seleziona file CSV"
        ' The dialog opens in the user's Documents folder on each run, whatever folder was used
        ' last time.
        OpenFileDialogCSV.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' Cancelling returns before the form is disabled or the cursor changed, so nothing has to
        ' be restored on this path.
        If OpenFileDialogCSV.ShowDialog() = DialogResult.Cancel Then Exit Sub

        NomeFileCSV = OpenFileDialogCSV.FileName
        ' The empty branch does nothing and drops straight to the closing code, which re-enables
        ' the form and still asks about the formal check.
        If NomeFileCSV = "" Then

        Else
            ' From here the form is disabled and shows a wait cursor. Each later exit restores it:
            ' the column-count rejection, ErroreApertura and the shared closing code each
            ' re-enable the form themselves.
            Me.Enabled = False
            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor

            ContaRecord = 0

            ' Panel 0 starts as a status line with the running count (0 here). The loop rewrites
            ' it after each row, and the closing code clears it.
            UiStatusBar1.Panels(0).Text = "Importazioni dati modello... Attendere. " & ContaRecord
            'Importo i file in TEMP
            On Error GoTo ErroreApertura

            'Cancello il file SCHEMA.INI se c'è già
            If File.Exists(percorsoTemp & "schema.ini") Then
                ' The old schema.ini is removed before CreateSchemaFile writes one for this run,
                ' so a column description left by an earlier import for a different model is not
                ' left in the folder. A failure here goes to ErroreApertura.
                Kill(percorsoTemp & "schema.ini")
            End If
            ' Only the first checked option in this chain takes effect. The pair it sets, expected
            ' column count and target grid, matches the branch in the row loop, which reads
            ' Fields(0) up to Fields(count - 1). For example, BL expects 25 columns and its branch
            ' reads Fields(0) to Fields(24).
            If optModelloFA.Checked Then
                NumeroColonneFileCSV = 16
                gtabGriglia = frmModello.rptcFA
            ElseIf optModelloSA.Checked Then
                NumeroColonneFileCSV = 4
                gtabGriglia = frmModello.rptcSA
            ElseIf optModelloBL.Checked Then
                NumeroColonneFileCSV = 25
                gtabGriglia = frmModello.rptcBL
            ElseIf optModelloFE.Checked Then
                NumeroColonneFileCSV = 11
                gtabGriglia = frmModello.rptcFE
            ElseIf optModelloNE.Checked Then
                NumeroColonneFileCSV = 7
                gtabGriglia = frmModello.rptcNE
            ElseIf optModelloDF.Checked Then
                ' DF shares the count 4 with SA, and FA, FN and SE all expect 16. The column check
                ' therefore cannot tell these models apart; the checked option alone decides how
                ' each column is read.
                NumeroColonneFileCSV = 4
                gtabGriglia = frmModello.rptcDF
            ElseIf optModelloFR.Checked Then
                NumeroColonneFileCSV = 9
                gtabGriglia = frmModello.rptcFR
            ElseIf optModelloNR.Checked Then
                NumeroColonneFileCSV = 5
                gtabGriglia = frmModello.rptcNR
            ElseIf optModelloFN.Checked Then
                NumeroColonneFileCSV = 16
                gtabGriglia = frmModello.rptcFN
            ElseIf optModelloTU.Checked Then
                NumeroColonneFileCSV = 13
                gtabGriglia = frmModello.rptcTU
            ElseIf optModelloSE.Checked Then
                NumeroColonneFileCSV = 16
                gtabGriglia = frmModello.rptcSE
            End If

            ' Writes schema.ini into the TEMP folder for the file name dettaglio.csv and the
            ' chosen column count. This has to come before the connection opens, because the text
            ' driver looks for schema.ini in the same folder as the file it reads.
            Call CreateSchemaFile(percorsoTemp, "dettaglio.csv", NumeroColonneFileCSV)

            ' File.Copy with two arguments throws when the target already exists, so a copy left
            ' by an earlier import is deleted first.
            If File.Exists(percorsoTemp & "dettaglio.csv") Then
                Kill(percorsoTemp & "dettaglio.csv")
            End If

            ' The driver reads only this copy, under the fixed name that both schema.ini and the
            ' query use. The user's file can have any name or folder. A copy failure, such as the
            ' source being locked, ends the import through ErroreApertura.
            File.Copy(NomeFileCSV, percorsoTemp & "dettaglio.csv")
            With Connessione
                ' DBQ and DefaultDir both point at the TEMP folder. The text driver treats that
                ' folder as the database and each file in it as a table, which is why the query
                ' below names dettaglio.csv directly.
                .ConnectionString = "Provider=MSDASQL.1;Persist Security Info=False;Data Source=Text Files;Mode=ReadWrite;" & _
                                    "Extend Properties= DSN=Text Files;DBQ=" & percorsoTemp & ";DefaultDir=" & percorsoTemp & ";"
                ' Opening can fail if the Text Files data source is not available on the machine.
                ' That error is still routed to ErroreApertura, which closes nothing because the
                ' connection never opened.
                .Open()
            End With

            ' A keyset cursor supports RecordCount and moving backwards, which the
            ' MoveLast/MoveFirst pair below needs. Read-only locking fits a loop that never writes
            ' to the file.
            Recordset.Open("SELECT * FROM dettaglio.csv", Connessione, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ' From this point errors no longer end the import. A bad value in one row is reported
            ' and the loop carries on with the rest of that row and the rows after it.
            On Error GoTo Errore
            ' Shared loop index for the per-model clean-up loops. It is reused by several branches
            ' and only ever holds Dato positions between 1 and 25.
            Dim K As Integer

            If Recordset.EOF = False Then
                ' Moving to the last row and back makes the provider reach every row, so
                ' RecordCount below covers the whole file, header row included, before it sizes
                ' the progress bar.
                Recordset.MoveLast()
                Recordset.MoveFirst()
                ' Only the number of columns is compared, not their names or contents. For
                ' example, a 15-column file imported as FA (16 expected) shows a message naming 15
                ' and 16 and stops here, with nothing added to the grid.
                If Recordset.Fields.Count <> NumeroColonneFileCSV Then
                    MsgBox("Nel file sono presenti " & Recordset.Fields.Count & " colonne invece che le " & NumeroColonneFileCSV & " richieste. File non conforme.", MsgBoxStyle.Information, "Controllo")
                    ' This early exit closes the recordset and connection and restores the form
                    ' itself, because it returns before the shared closing code. The progress
                    ' panel is not visible yet at this point, so it needs no reset.
                    Recordset.Close()
                    Connessione.Close()

                    Me.UseWaitCursor = False
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
                ' The progress panel is shown only for a file with at least one row. An empty file
                ' skips it, skips the loop, and goes straight to closing and totals.
                UiStatusBar1.Panels(1).Visible = True
                ' The maximum equals every row in the file. For example, a header plus 100 data
                ' rows gives a maximum of 101: the header step moves the bar to 1, and the 100
                ' loop passes bring it to 101.
                UiStatusBar1.Panels(1).ProgressBarMaxValue = Recordset.RecordCount
                UiStatusBar1.Panels(1).ProgressBarMinValue = 0
                UiStatusBar1.Panels(1).ProgressBarValue = 0
            End If


            'Se il CheckBox dell'intestazione nella prima riga è selezionato, lo salto
            If Recordset.EOF = False Then
                ' When the box is unchecked the first row is imported as data like any other. When
                ' it is checked that row is stepped over without being read, and it is not counted
                ' in ContaRecord.
                If chkIntestazioneSuPrimaRigaCSV.Checked Then
                    UiStatusBar1.Panels(1).ProgressBarValue = UiStatusBar1.Panels(1).ProgressBarValue + 1
                    ' Lets the status bar repaint the first progress step before the loop starts.
                    Application.DoEvents()
                    Recordset.MoveNext()
                Else
                End If
            End If

            ' Each pass handles the row under the cursor and ends with MoveNext. The loop
            ' therefore stops once the cursor has moved past the last row, and an empty file never
            ' enters it.
            While Recordset.EOF = False

                'Svuoto la griglia temporanea
                Call SvuotaDato()

                ' Raised before every row is added and lowered once after the loop. Because row
                ' errors resume rather than exit, it stays raised for every AggiungiRiga call of
                ' this import and is still lowered at the end.
                InsRigoDaImportazione = True
                Dato(0) = "1"
                ' FA maps columns 0 to 15 onto Dato(1) to Dato(16) in order. The first six hold
                ' codes and flags; the last ten are converted to Long.
                If optModelloFA.Checked Then
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 11) 'recupero partita iva del comprador
                    Else
                        Dato(1) = ""
                    End If
                    ' The second code is read only when Dato(1) is blank after Trim. For example,
                    ' column 0 holding eleven digits leaves Dato(2) empty whatever column 1
                    ' contains. An empty column 0 with column 1 "abc" puts the uppercase VBL
                    ' result of that text into Dato(2).
                    If Trim(CStr(Dato(1))) = "" Then
                        If IsDBNull(Recordset.Fields(1).Value) = False Then
                            Dato(2) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 16)) 'recupero il codice fiscale del comprador
                        Else
                            Dato(2) = ""
                        End If
                    Else
                        Dato(2) = ""
                    End If
                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 1))  'campo se soggetto Black List, normalmente vuoto
                    Else
                        Dato(3) = ""
                    End If
                    ' UCase has already turned "x" into "X", so either case is accepted. Any other
                    ' value, including a blank or a null cell, leaves the flag empty.
                    If Dato(3) <> "X" Then Dato(3) = ""
                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 4)
                    Else
                        Dato(4) = "0"
                    End If
                    ' Dato(4) ends as an Integer. "12" becomes 12 and "abc" or "" becomes 0. If
                    ' CInt fails on a number too large for Integer, the handler resumes at the
                    ' next line and Dato(4) keeps the text.
                    If IsNumeric(Dato(4)) = False Then Dato(4) = 0 Else Dato(4) = CInt(Dato(4))
                    'campo dove verrà riportata la numerazione progressiva di inizio delle fatture che verranno caricate. Il valore di questo campo viene riconosciuto errato se è uguale ad uno di quelli già utilizzati.
                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        ' There is no Else here: with a null column, Dato(5) keeps what SvuotaDato
                        ' left in it. CInt runs directly on the text, so non-numeric input raises
                        ' an error that GestioneERRORE reports. The line after then sets the
                        ' unchanged Dato(5) to 0 only if that value is not numeric.
                        Dato(5) = CInt(VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 4))
                    End If
                    If IsNumeric(Dato(5)) = False Then Dato(5) = 0 Else Dato(5) = CInt(Dato(5))
                    'Documento emesso a partire dal 09-04-2012
                    'Campo composto da maiuscolo A=Fattura, B=Fattura Semplificata, C=Nota Credito, D=Nota Debito, E= Altro documento
                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 1))
                    Else
                        Dato(6) = ""
                    End If
                    ' The nested tests keep Dato(6) only when it is one of A, B, C, D or E;
                    ' anything else becomes empty. Because UCase ran first, "c" is kept as "C",
                    ' while "F" or a null cell gives "".
                    If Dato(6) <> "A" Then
                        If Dato(6) <> "B" Then
                            If Dato(6) <> "C" Then
                                If Dato(6) <> "D" Then
                                    If Dato(6) <> "E" Then
                                        Dato(6) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        ' Columns 6 to 15 have no Else branch, so a null cell leaves that Dato
                        ' element as SvuotaDato set it. The loop at the end of this branch turns
                        ' any non-numeric value left there into 0.
                        Dato(7) = VBL(TogliSpazi(CStr(Recordset.Fields(6).Value), False), 9)
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(TogliSpazi(CStr(Recordset.Fields(7).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(TogliSpazi(CStr(Recordset.Fields(9).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(TogliSpazi(CStr(Recordset.Fields(10).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(11).Value) = False Then
                        Dato(12) = VBL(TogliSpazi(CStr(Recordset.Fields(11).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(12).Value) = False Then
                        Dato(13) = VBL(TogliSpazi(CStr(Recordset.Fields(12).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(13).Value) = False Then
                        Dato(14) = VBL(TogliSpazi(CStr(Recordset.Fields(13).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(14).Value) = False Then
                        Dato(15) = VBL(TogliSpazi(CStr(Recordset.Fields(14).Value), False), 9)
                    End If
                    If IsDBNull(Recordset.Fields(15).Value) = False Then
                        Dato(16) = VBL(TogliSpazi(CStr(Recordset.Fields(15).Value), False), 9)
                    End If
                    ' Only the two-character vbCrLf pair becomes a space; a lone CR or LF is left
                    ' as it is. The replacement covers the text fields Dato(1) to Dato(3) and the
                    ' document type, and skips the numbers in Dato(4) and Dato(5).
                    For K = 1 To 3
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    If Dato(6) <> "" Then Dato(6) = Replace(Dato(6), vbCrLf, " ")
                    For K = 7 To 16

                        ' For example, "1500" becomes the Long 1500, and "" or "12a" becomes 0. A
                        ' numeric string too large for Long makes CLng fail, and that element then
                        ' keeps its text after the handler resumes.
                        If IsNumeric(Dato(K)) = False Then Dato(K) = 0 Else Dato(K) = CLng(Dato(K))

                    Next

                    ' The sixteen values go out in the same order as the CSV columns, after the
                    ' target grid and a False argument.
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))


                ElseIf optModelloSA.Checked Then
                    'Campo composto da maiuscolo A=Fattura, B=Fattura Semplificata, C=Nota Credito, D=Nota Debito, E= Altro documento
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        ' SA reads a code in uppercase from column 0, turns columns 1 and 2 into
                        ' Integers, and keeps column 3 only as one of A to E.
                        Dato(1) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 16))
                    Else
                        Dato(1) = ""
                    End If
                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 4)
                    Else
                        ' A null cell is set to the number 0 rather than a string. IsNumeric(0) is
                        ' True, so the next line turns it into CInt(0).
                        Dato(2) = 0
                    End If
                    If IsNumeric(Dato(2)) = False Then Dato(2) = 0 Else Dato(2) = CInt(Dato(2))
                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 9)
                    Else
                        Dato(3) = 0
                    End If
                    ' Dato(3) is converted with CInt, so it ends as an Integer. Null, empty or
                    ' non-numeric input gives 0.
                    If IsNumeric(Dato(3)) = False Then Dato(3) = 0 Else Dato(3) = CInt(Dato(3))
                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 1))
                    Else
                        Dato(4) = ""
                    End If
                    If Dato(4) <> "A" Then
                        If Dato(4) <> "B" Then
                            If Dato(4) <> "C" Then
                                If Dato(4) <> "D" Then
                                    If Dato(4) <> "E" Then
                                        Dato(4) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Only the code and the document type are text here. The two numbers skip the
                    ' vbCrLf replacement.
                    If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")
                    If Dato(4) <> "" Then Dato(4) = Replace(Dato(4), vbCrLf, " ")
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4))
                ElseIf optModelloBL.Checked Then
                    ' BL fills Dato(1) to Dato(25) from 25 columns. Columns 0, 1, 3, 6, 7, 9 and
                    ' 10 go to VBL as read; every other column passes through TogliSpazi first.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(CStr(Recordset.Fields(0).Value), 24)
                    Else
                        Dato(1) = ""
                    End If


                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(CStr(Recordset.Fields(1).Value), 20)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If
                    ' IsDate accepts any text the current culture reads as a date, and
                    ' FormatDateTime then rewrites it as that culture's short date. For example,
                    ' under an Italian culture "31/3/2015" becomes "31/03/2015", while "abc" or a
                    ' null cell becomes "".
                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(CStr(Recordset.Fields(3).Value), 40)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 2)
                    Else
                        Dato(5) = ""
                    End If

                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 3)
                    Else
                        Dato(6) = ""
                    End If

                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(CStr(Recordset.Fields(6).Value), 60)
                    Else
                        Dato(7) = ""
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(CStr(Recordset.Fields(7).Value), 40)
                    Else
                        Dato(8) = ""
                    End If

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 3)
                    Else
                        Dato(9) = ""
                    End If

                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(CStr(Recordset.Fields(9).Value), 40)
                    Else
                        Dato(10) = ""
                    End If

                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(CStr(Recordset.Fields(10).Value), 16)
                    Else
                        Dato(11) = ""
                    End If

                    If IsDBNull(Recordset.Fields(11).Value) = False Then
                        Dato(12) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(11).Value), False), 1))
                    Else
                        Dato(12) = ""
                    End If
                    'campo di testo di lunghezza 1.    
                    'Lista impostata con Valori ammessi: null X Può contenere solo il valore X.
                    If Dato(12) <> "X" Then Dato(12) = ""

                    If IsDBNull(Recordset.Fields(12).Value) = False Then
                        Dato(13) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(12).Value), False), 1))
                    Else
                        Dato(13) = ""
                    End If
                    If Dato(13) <> "X" Then Dato(13) = ""
                    If IsDBNull(Recordset.Fields(13).Value) = False Then
                        Dato(14) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(13).Value), False), 1))
                    Else
                        Dato(14) = ""
                    End If
                    If Dato(14) <> "X" Then Dato(14) = ""

                    If IsDBNull(Recordset.Fields(14).Value) = False Then
                        Dato(15) = VBL(TogliSpazi(CStr(Recordset.Fields(14).Value), False), 9)
                    Else
                        ' The eleven amount columns default to 0 when null. The loop after the
                        ' text clean-up then turns every non-numeric value into 0 as well.
                        Dato(15) = 0
                    End If

                    If IsDBNull(Recordset.Fields(15).Value) = False Then
                        Dato(16) = VBL(TogliSpazi(CStr(Recordset.Fields(15).Value), False), 9)
                    Else
                        Dato(16) = 0
                    End If

                    If IsDBNull(Recordset.Fields(16).Value) = False Then
                        Dato(17) = VBL(TogliSpazi(CStr(Recordset.Fields(16).Value), False), 9)
                    Else
                        Dato(17) = 0
                    End If

                    If IsDBNull(Recordset.Fields(17).Value) = False Then
                        Dato(18) = VBL(TogliSpazi(CStr(Recordset.Fields(17).Value), False), 9)
                    Else
                        Dato(18) = 0
                    End If

                    If IsDBNull(Recordset.Fields(18).Value) = False Then
                        Dato(19) = VBL(TogliSpazi(CStr(Recordset.Fields(18).Value), False), 9)
                    Else
                        Dato(19) = 0
                    End If

                    If IsDBNull(Recordset.Fields(19).Value) = False Then
                        Dato(20) = VBL(TogliSpazi(CStr(Recordset.Fields(19).Value), False), 9)
                    Else
                        Dato(20) = 0
                    End If

                    If IsDBNull(Recordset.Fields(20).Value) = False Then
                        Dato(21) = VBL(TogliSpazi(CStr(Recordset.Fields(20).Value), False), 9)
                    Else
                        Dato(21) = 0
                    End If

                    If IsDBNull(Recordset.Fields(21).Value) = False Then
                        Dato(22) = VBL(TogliSpazi(CStr(Recordset.Fields(21).Value), False), 9)
                    Else
                        Dato(22) = 0
                    End If

                    If IsDBNull(Recordset.Fields(22).Value) = False Then
                        Dato(23) = VBL(TogliSpazi(CStr(Recordset.Fields(22).Value), False), 9)
                    Else
                        Dato(23) = 0
                    End If

                    If IsDBNull(Recordset.Fields(23).Value) = False Then
                        Dato(24) = VBL(TogliSpazi(CStr(Recordset.Fields(23).Value), False), 9)
                    Else
                        Dato(24) = 0
                    End If

                    If IsDBNull(Recordset.Fields(24).Value) = False Then
                        Dato(25) = VBL(TogliSpazi(CStr(Recordset.Fields(24).Value), False), 9)
                    Else
                        Dato(25) = 0
                    End If

                    ' The two replacement loops skip Dato(3), the formatted date, and the amounts
                    ' from Dato(15) onward.
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    For K = 4 To 14
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    ' Example: column 14 holding "2500" leaves Dato(15) = 2500, and a value such
                    ' as "25,00x" that IsNumeric rejects becomes 0.
                    For K = 15 To 25

                        If IsNumeric(Dato(K)) = False Then Dato(K) = 0 Else Dato(K) = CLng(Dato(K))

                    Next
                    ' Dato(26) is set to 0 on every BL row and passed as a 26th value, after the
                    ' 25 read from the file.
                    Dato(26) = 0
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25), Dato(26))


                ElseIf optModelloFE.Checked Then
                    ' FE reads the two codes with the same either-or rule as FA. Columns 2, 3 and
                    ' 5 are X flags, column 4 is the A to E type, columns 6 and 7 are dates,
                    ' column 8 is text, and columns 9 and 10 are Long amounts.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 11) 'recupero partita iva del comprador
                    Else
                        Dato(1) = ""
                    End If
                    If Trim(CStr(Dato(1))) = "" Then
                        If IsDBNull(Recordset.Fields(1).Value) = False Then
                            Dato(2) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 16)) 'recupero il codice fiscale del comprador
                        Else
                            Dato(2) = ""
                        End If
                    Else
                        Dato(2) = ""
                    End If
                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 1))  'campo se soggetto Black List, normalmente vuoto
                    Else
                        Dato(3) = ""
                    End If
                    If Dato(3) <> "X" Then Dato(3) = ""
                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 1))
                    Else
                        Dato(4) = ""
                    End If
                    ' Same rule as the flag above: only "X" is kept, so "y" or a null cell leaves
                    ' Dato(4) empty.
                    If Dato(4) <> "X" Then Dato(4) = ""
                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 1))
                    Else
                        Dato(5) = ""
                    End If
                    If Dato(5) <> "A" Then
                        If Dato(5) <> "B" Then
                            If Dato(5) <> "C" Then
                                If Dato(5) <> "D" Then
                                    If Dato(5) <> "E" Then
                                        Dato(5) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 1))
                    Else
                        Dato(6) = ""
                    End If

                    ' Dato(6) is a third X flag. It is read from column 5, after the document
                    ' type, not next to the other two flags.
                    If Dato(6) <> "X" Then Dato(6) = ""

                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(TogliSpazi(CStr(Recordset.Fields(6).Value), False), 10)
                    Else
                        Dato(7) = ""
                    End If

                    ' Both FE dates follow the rule used for BL: a text that is not a date under
                    ' the current culture becomes "", anything else becomes its short-date form.
                    If IsDate(Dato(7)) = False Then
                        Dato(7) = ""
                    Else
                        Dato(7) = FormatDateTime(CDate(Dato(7)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(TogliSpazi(CStr(Recordset.Fields(7).Value), False), 10)
                    Else
                        Dato(8) = ""
                    End If

                    If IsDate(Dato(8)) = False Then
                        Dato(8) = ""
                    Else
                        Dato(8) = FormatDateTime(CDate(Dato(8)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(CStr(Recordset.Fields(8).Value), 16)
                    Else
                        Dato(9) = ""
                    End If

                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(TogliSpazi(CStr(Recordset.Fields(9).Value), False), 9)
                    Else
                        Dato(10) = 0
                    End If
                    ' Example: column 9 holding "00120" becomes the Long 120, and a null cell
                    ' becomes 0.
                    If IsNumeric(Dato(10)) = False Then Dato(10) = 0 Else Dato(10) = CLng(Dato(10))

                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(TogliSpazi(CStr(Recordset.Fields(10).Value), False), 9)
                    Else
                        Dato(11) = 0
                    End If
                    If IsNumeric(Dato(11)) = False Then Dato(11) = 0 Else Dato(11) = CLng(Dato(11))
                    ' The vbCrLf replacement runs over the six code and flag fields and stops
                    ' before the two dates.
                    For K = 1 To 6
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))

                ElseIf optModelloNE.Checked Then
                    ' NE reads the two codes with the FA rule, columns 2 and 3 as dates, and
                    ' column 4 as text. Columns 5 and 6 are the only ones in this branch passed to
                    ' TogliSpazi with True instead of False before they become Long.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 11) 'recupero partita iva del comprador
                    Else
                        Dato(1) = ""
                    End If
                    If Trim(CStr(Dato(1))) = "" Then
                        If IsDBNull(Recordset.Fields(1).Value) = False Then
                            Dato(2) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 16)) 'recupero il codice fiscale del comprador
                        Else
                            Dato(2) = ""
                        End If
                    Else
                        Dato(2) = ""
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If

                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 10)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDate(Dato(4)) = False Then
                        Dato(4) = ""
                    Else
                        Dato(4) = FormatDateTime(CDate(Dato(4)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(CStr(Recordset.Fields(4).Value), 16)
                    Else
                        Dato(5) = ""
                    End If


                    '#Campo numerico di 7 cifre senza separatore per l'ammontare complessivo delle note in euro (cifre intere)
                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), True), 9)
                    Else
                        Dato(6) = 0
                    End If
                    ' Example: "150" becomes 150, and an empty or non-numeric result becomes 0.
                    ' Overflow past Long leaves the text in place once the handler resumes.
                    If IsNumeric(Dato(6)) = False Then Dato(6) = 0 Else Dato(6) = CLng(Dato(6))
                    'Campo numerico di 2 cifre senza separatore per le cifre centesimali dei costi complessivi delle note.
                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(TogliSpazi(CStr(Recordset.Fields(6).Value), True), 9)
                    Else
                        Dato(7) = 0
                    End If
                    If IsNumeric(Dato(7)) = False Then Dato(7) = 0 Else Dato(7) = CLng(Dato(7))
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    ' Dato(5) is the only text field after the two codes, so it gets its own
                    ' replacement. The dates and amounts are left alone.
                    If Dato(5) <> "" Then Dato(5) = Replace(Dato(5), vbCrLf, " ")
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7))
                ElseIf optModelloDF.Checked Then
                    ' DF has four columns: an uppercase code, a date, a Long amount, and the A to
                    ' E type. Unlike FA, the code has no second column to fall back on.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 16)) 'recupero il codice fiscale 
                    Else
                        Dato(1) = ""
                    End If

                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 10)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDate(Dato(2)) = False Then
                        Dato(2) = ""
                    Else
                        Dato(2) = FormatDateTime(CDate(Dato(2)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 9)
                    Else
                        Dato(3) = 0
                    End If
                    ' A null cell gives 0; non-numeric text such as "n/a" also ends as 0.
                    If IsNumeric(Dato(3)) = False Then Dato(3) = 0 Else Dato(3) = CLng(Dato(3))

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 1))
                    Else
                        Dato(4) = ""
                    End If
                    If Dato(4) <> "A" Then
                        If Dato(4) <> "B" Then
                            If Dato(4) <> "C" Then
                                If Dato(4) <> "D" Then
                                    If Dato(4) <> "E" Then
                                        Dato(4) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")
                    If Dato(4) <> "" Then Dato(4) = Replace(Dato(4), vbCrLf, " ")
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4))

                ElseIf optModelloFR.Checked Then
                    ' FR takes column 0 as read, with no fallback column. Column 1 and columns 4
                    ' to 6 are X flags, columns 2 and 3 are dates, and columns 7 and 8 are Long
                    ' amounts.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 11) 'recupero partita iva del comprador
                    Else
                        Dato(1) = ""
                    End If
                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 1))  'campo se soggetto Black List, normalmente vuoto
                    Else
                        Dato(2) = ""
                    End If
                    If Dato(2) <> "X" Then Dato(2) = ""
                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If

                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), False), 10)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDate(Dato(4)) = False Then
                        Dato(4) = ""
                    Else
                        Dato(4) = FormatDateTime(CDate(Dato(4)), DateFormat.ShortDate)
                    End If


                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 1))
                    Else
                        Dato(5) = ""
                    End If
                    If Dato(5) <> "X" Then Dato(5) = ""

                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 1))
                    Else
                        Dato(6) = ""
                    End If
                    If Dato(6) <> "X" Then Dato(6) = ""

                    ' There is no Else here: a null column 6 leaves Dato(7) as SvuotaDato set it.
                    ' The next test then empties that value unless it is "X".
                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(6).Value), False), 1))
                    End If
                    If Dato(7) <> "X" Then Dato(7) = ""
                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(TogliSpazi(CStr(Recordset.Fields(7).Value), False), 9)
                    Else
                        Dato(8) = 0
                    End If
                    If IsNumeric(Dato(8)) = False Then Dato(8) = 0 Else Dato(8) = CLng(Dato(8))

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 9)
                    Else
                        Dato(9) = 0
                    End If
                    If IsNumeric(Dato(9)) = False Then Dato(9) = 0 Else Dato(9) = CLng(Dato(9))
                    ' Replacement covers Dato(1) and Dato(2) and the three flags Dato(5) to
                    ' Dato(7). The dates Dato(3) and Dato(4) and the amounts are skipped.
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    For K = 5 To 7
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))

                ElseIf optModelloNR.Checked Then
                    ' NR reads column 0 as text, columns 1 and 2 as dates, and columns 3 and 4
                    ' through TogliSpazi with True, converting both to Long.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(TogliSpazi(CStr(Recordset.Fields(0).Value), False), 11) 'recupero partita iva del comprador
                    Else
                        Dato(1) = ""
                    End If

                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(TogliSpazi(CStr(Recordset.Fields(1).Value), False), 10)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDate(Dato(2)) = False Then
                        Dato(2) = ""
                    Else
                        Dato(2) = FormatDateTime(CDate(Dato(2)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If

                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    '#Campo numerico di 7 cifre senza separatore per l'ammontare complessivo delle note in euro (cifre intere)
                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(TogliSpazi(CStr(Recordset.Fields(3).Value), True), 9)
                    Else
                        Dato(4) = 0
                    End If
                    If IsNumeric(Dato(4)) = False Then Dato(4) = 0 Else Dato(4) = CLng(Dato(4))
                    'Campo numerico di 2 cifre senza separatore per le cifre centesimali dei costi complessivi delle note.
                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), True), 9)
                    Else
                        Dato(5) = 0
                    End If
                    ' A null cell or text that IsNumeric rejects gives 0 here, as it does for
                    ' Dato(4).
                    If IsNumeric(Dato(5)) = False Then Dato(5) = 0 Else Dato(5) = CLng(Dato(5))
                    ' Only Dato(1) is text in NR, so it is the only field that gets the vbCrLf
                    ' replacement.
                    If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")

                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5))
                ElseIf optModelloFN.Checked Then
                    ' FN reads columns 0 to 9 exactly as BL does. Columns 10 and 11 are dates,
                    ' column 12 is text, column 13 is the A to E type, and columns 14 and 15 are
                    ' Long amounts.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(CStr(Recordset.Fields(0).Value), 24)
                    Else
                        Dato(1) = ""
                    End If


                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(CStr(Recordset.Fields(1).Value), 20)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If
                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(CStr(Recordset.Fields(3).Value), 40)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 2)
                    Else
                        Dato(5) = ""
                    End If

                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 3)
                    Else
                        Dato(6) = ""
                    End If

                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(CStr(Recordset.Fields(6).Value), 60)
                    Else
                        Dato(7) = ""
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(CStr(Recordset.Fields(7).Value), 40)
                    Else
                        Dato(8) = ""
                    End If

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 3)
                    Else
                        Dato(9) = ""
                    End If

                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(CStr(Recordset.Fields(9).Value), 40)
                    Else
                        Dato(10) = ""
                    End If

                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(TogliSpazi(CStr(Recordset.Fields(10).Value), False), 10)
                    Else
                        Dato(11) = ""
                    End If
                    If IsDate(Dato(11)) = False Then
                        Dato(11) = ""
                    Else
                        Dato(11) = FormatDateTime(CDate(Dato(11)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(11).Value) = False Then
                        Dato(12) = VBL(TogliSpazi(CStr(Recordset.Fields(11).Value), False), 10)
                    Else
                        Dato(12) = ""
                    End If
                    If IsDate(Dato(12)) = False Then
                        Dato(12) = ""
                    Else
                        Dato(12) = FormatDateTime(CDate(Dato(12)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(12).Value) = False Then
                        Dato(13) = VBL(CStr(Recordset.Fields(12).Value), 16)
                    Else
                        Dato(13) = ""
                    End If


                    If IsDBNull(Recordset.Fields(13).Value) = False Then
                        Dato(14) = UCase(VBL(TogliSpazi(CStr(Recordset.Fields(13).Value), False), 1))
                    Else
                        Dato(14) = ""
                    End If
                    ' The same A to E filter as in FA, applied to column 13. For example, "b" is
                    ' kept as "B", and "Z" becomes "".
                    If Dato(14) <> "A" Then
                        If Dato(14) <> "B" Then
                            If Dato(14) <> "C" Then
                                If Dato(14) <> "D" Then
                                    If Dato(14) <> "E" Then
                                        Dato(14) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If IsDBNull(Recordset.Fields(14).Value) = False Then
                        Dato(15) = VBL(TogliSpazi(CStr(Recordset.Fields(14).Value), False), 9)
                    Else
                        Dato(15) = 0
                    End If

                    If IsNumeric(Dato(15)) = False Then Dato(15) = 0 Else Dato(15) = CLng(Dato(15))

                    If IsDBNull(Recordset.Fields(15).Value) = False Then
                        Dato(16) = VBL(TogliSpazi(CStr(Recordset.Fields(15).Value), False), 9)
                    Else
                        Dato(16) = 0
                    End If

                    If IsNumeric(Dato(16)) = False Then Dato(16) = 0 Else Dato(16) = CLng(Dato(16))
                    ' The three loops skip the dates Dato(3), Dato(11) and Dato(12) and the two
                    ' amounts. Every other field gets the vbCrLf replacement.
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    For K = 4 To 10
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    For K = 13 To 14
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next

                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))
                ElseIf optModelloTU.Checked Then
                    ' TU reads columns 0 to 4 as FN does. Columns 5 and 7 go to VBL as read,
                    ' column 6 passes through TogliSpazi, columns 8 and 9 are dates, column 10 is
                    ' text, and columns 11 and 12 are Long amounts.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(CStr(Recordset.Fields(0).Value), 24)
                    Else
                        Dato(1) = ""
                    End If


                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(CStr(Recordset.Fields(1).Value), 20)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If
                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(CStr(Recordset.Fields(3).Value), 40)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 2)
                    Else
                        Dato(5) = ""
                    End If

                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = VBL(CStr(Recordset.Fields(5).Value), 40)
                    Else
                        Dato(6) = ""
                    End If

                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(TogliSpazi(CStr(Recordset.Fields(6).Value), False), 3)
                    Else
                        Dato(7) = ""
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(CStr(Recordset.Fields(7).Value), 40)
                    Else
                        Dato(8) = ""
                    End If

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 10)
                    Else
                        Dato(9) = ""
                    End If
                    If IsDate(Dato(9)) = False Then
                        Dato(9) = ""
                    Else
                        Dato(9) = FormatDateTime(CDate(Dato(9)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(TogliSpazi(CStr(Recordset.Fields(9).Value), False), 10)
                    Else
                        Dato(10) = ""
                    End If
                    If IsDate(Dato(10)) = False Then
                        Dato(10) = ""
                    Else
                        Dato(10) = FormatDateTime(CDate(Dato(10)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(CStr(Recordset.Fields(10).Value), 16)
                    Else
                        Dato(11) = ""
                    End If


                    If IsDBNull(Recordset.Fields(11).Value) = False Then
                        Dato(12) = VBL(TogliSpazi(CStr(Recordset.Fields(11).Value), False), 9)
                    Else
                        Dato(12) = 0
                    End If

                    ' Example: "980" becomes 980, and a null cell has already been set to 0, which
                    ' stays 0.
                    If IsNumeric(Dato(12)) = False Then Dato(12) = 0 Else Dato(12) = CLng(Dato(12))

                    If IsDBNull(Recordset.Fields(12).Value) = False Then
                        Dato(13) = VBL(TogliSpazi(CStr(Recordset.Fields(12).Value), False), 9)
                    Else
                        Dato(13) = 0
                    End If
                    If IsNumeric(Dato(13)) = False Then Dato(13) = 0 Else Dato(13) = CLng(Dato(13))
                    ' Replacement covers Dato(1), Dato(2) and Dato(4) to Dato(8). The date in
                    ' Dato(3) and the fields from Dato(9) on are not touched.
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    For K = 4 To 8
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next

                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13))
                ElseIf optModelloSE.Checked Then
                    ' SE reads columns 0 to 10 exactly as BL does. Columns 11 and 12 are dates,
                    ' column 13 is text read as is, and columns 14 and 15 are Long amounts.
                    If IsDBNull(Recordset.Fields(0).Value) = False Then
                        Dato(1) = VBL(CStr(Recordset.Fields(0).Value), 24)
                    Else
                        Dato(1) = ""
                    End If


                    If IsDBNull(Recordset.Fields(1).Value) = False Then
                        Dato(2) = VBL(CStr(Recordset.Fields(1).Value), 20)
                    Else
                        Dato(2) = ""
                    End If

                    If IsDBNull(Recordset.Fields(2).Value) = False Then
                        Dato(3) = VBL(TogliSpazi(CStr(Recordset.Fields(2).Value), False), 10)
                    Else
                        Dato(3) = ""
                    End If
                    If IsDate(Dato(3)) = False Then
                        Dato(3) = ""
                    Else
                        Dato(3) = FormatDateTime(CDate(Dato(3)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(3).Value) = False Then
                        Dato(4) = VBL(CStr(Recordset.Fields(3).Value), 40)
                    Else
                        Dato(4) = ""
                    End If

                    If IsDBNull(Recordset.Fields(4).Value) = False Then
                        Dato(5) = VBL(TogliSpazi(CStr(Recordset.Fields(4).Value), False), 2)
                    Else
                        Dato(5) = ""
                    End If

                    If IsDBNull(Recordset.Fields(5).Value) = False Then
                        Dato(6) = VBL(TogliSpazi(CStr(Recordset.Fields(5).Value), False), 3)
                    Else
                        Dato(6) = ""
                    End If

                    If IsDBNull(Recordset.Fields(6).Value) = False Then
                        Dato(7) = VBL(CStr(Recordset.Fields(6).Value), 60)
                    Else
                        Dato(7) = ""
                    End If

                    If IsDBNull(Recordset.Fields(7).Value) = False Then
                        Dato(8) = VBL(CStr(Recordset.Fields(7).Value), 40)
                    Else
                        Dato(8) = ""
                    End If

                    If IsDBNull(Recordset.Fields(8).Value) = False Then
                        Dato(9) = VBL(TogliSpazi(CStr(Recordset.Fields(8).Value), False), 3)
                    Else
                        Dato(9) = ""
                    End If

                    If IsDBNull(Recordset.Fields(9).Value) = False Then
                        Dato(10) = VBL(CStr(Recordset.Fields(9).Value), 40)
                    Else
                        Dato(10) = ""
                    End If

                    If IsDBNull(Recordset.Fields(10).Value) = False Then
                        Dato(11) = VBL(CStr(Recordset.Fields(10).Value), 16)
                    Else
                        Dato(11) = ""
                    End If

                    If IsDBNull(Recordset.Fields(11).Value) = False Then
                        Dato(12) = VBL(TogliSpazi(CStr(Recordset.Fields(11).Value), False), 10)
                    Else
                        Dato(12) = ""
                    End If
                    If IsDate(Dato(12)) = False Then
                        Dato(12) = ""
                    Else
                        Dato(12) = FormatDateTime(CDate(Dato(12)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(12).Value) = False Then
                        Dato(13) = VBL(TogliSpazi(CStr(Recordset.Fields(12).Value), False), 10)
                    Else
                        Dato(13) = ""
                    End If
                    If IsDate(Dato(13)) = False Then
                        Dato(13) = ""
                    Else
                        Dato(13) = FormatDateTime(CDate(Dato(13)), DateFormat.ShortDate)
                    End If

                    If IsDBNull(Recordset.Fields(13).Value) = False Then
                        Dato(14) = VBL(CStr(Recordset.Fields(13).Value), 16)
                    Else
                        Dato(14) = ""
                    End If

                    If IsDBNull(Recordset.Fields(14).Value) = False Then
                        Dato(15) = VBL(TogliSpazi(CStr(Recordset.Fields(14).Value), False), 9)
                    Else
                        Dato(15) = 0
                    End If

                    If IsNumeric(Dato(15)) = False Then Dato(15) = 0 Else Dato(15) = CLng(Dato(15))

                    If IsDBNull(Recordset.Fields(15).Value) = False Then
                        Dato(16) = VBL(TogliSpazi(CStr(Recordset.Fields(15).Value), False), 9)
                    Else
                        Dato(16) = 0
                    End If

                    If IsNumeric(Dato(16)) = False Then Dato(16) = 0 Else Dato(16) = CLng(Dato(16))
                    ' Dato(17) is set to 0 on every SE row and passed after the sixteen values
                    ' read from the file, in the same way BL passes Dato(26).
                    Dato(17) = 0
                    For K = 1 To 2
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next
                    ' The second loop covers the text fields Dato(4) to Dato(11). It skips the
                    ' dates Dato(12) and Dato(13) and the text in Dato(14).
                    For K = 4 To 11
                        If Dato(K) <> "" Then Dato(K) = Replace(Dato(K), vbCrLf, " ")
                    Next

                    frmModello.AggiungiRiga(gtabGriglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17))

                End If
                ' Runs for every data row, including one in which a field failed and the handler
                ' resumed. The count therefore equals the data rows read, not the rows free of
                ' errors.
                ContaRecord = ContaRecord + 1
                UiStatusBar1.Panels(1).ProgressBarValue = UiStatusBar1.Panels(1).ProgressBarValue + 1
                UiStatusBar1.Panels(0).Text = "Importazioni dati modello... Attendere. " & ContaRecord & " righe importate."
                ' Lets the status bar show the new count and progress before the next row. The
                ' form stays disabled, so its own controls take no input during the loop.
                Application.DoEvents()
                'passo al prossimo record del file 
                Recordset.MoveNext()
            End While

            'chiudiamo la connessione al file
            Recordset.Close()
            ' Both are closed before the grid is refetched. Nothing after this point reads the
            ' file again, and the copy in TEMP is left in place for the next run to delete.
            Connessione.Close()
            ' Lowered before Refetch and CalcolaTotali, so those run with the flag clear. An empty
            ' file reaches here too and clears a flag it never raised.
            InsRigoDaImportazione = False
            ' The bar returns to 0 while totals are computed. The panel itself stays visible until
            ' the closing code hides it.
            UiStatusBar1.Panels(1).ProgressBarValue = 0
            UiStatusBar1.Panels(0).Text = "Calcolo totali modello... Attendere."
            Application.DoEvents()
            ' CalcolaTotali runs after Refetch, on the grid as it stands once it has reloaded its
            ' rows from its data source, including the rows just added.
            gtabGriglia.Refetch()
            Application.DoEvents()
            frmModello.CalcolaTotali(gtabGriglia)
        End If
        ' Runs after a finished import and also after an empty file name. It restores the form,
        ' cursor and both status panels, which were last changed inside the import branch.
        Me.Enabled = True
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        UiStatusBar1.Panels(1).Visible = False
        UiStatusBar1.Panels(0).Text = ""

        ' Lets the form repaint enabled, with a cleared status bar, before the modal prompt
        ' appears.
        Application.DoEvents()
        ' The prompt appears after every run that reaches this point, including an empty file or
        ' an empty file name. It does not appear after a rejected column count or a file that
        ' could not be copied or opened, which exit earlier.
        If MsgBox("Importazione terminata. Vuoi eseguire il controllo formale dei quadri?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Controllo Formale") = MsgBoxResult.Yes Then
            ' Runs only when the user answers Yes. It is called after the totals, so the check
            ' sees the grid with its recalculated totals.
            frmModello.ControlloFormale()
        End If
        ' Keeps the normal path from running into the two handlers below.
        Exit Sub
Errore:
        ' Each runtime error after the file is open is reported with the form title and then
        ' skipped. For example, a CInt that fails on one field leaves that Dato element unchanged,
        ' and the row is still added.
        GestioneERRORE(Me.Text)
        Resume Next
ErroreApertura:
        ' Without the copy, its schema or an open recordset there is nothing to read, so the
        ' import ends here, with the connection closed and the form restored.
        GestioneERRORE(Me.Text)
        ' The connection may be closed or never opened, depending on which step failed. The state
        ' test avoids calling Close on a closed ADO connection, which would raise a new error
        ' inside the handler.
        If Connessione.State = ADODB.ObjectStateEnum.adStateOpen Then Connessione.Close()
        ' The form is restored here because this handler leaves the method without reaching the
        ' shared closing code. The progress panel was never shown on this path, since it only
        ' appears after the recordset opens.
        Me.UseWaitCursor = False
        Me.Enabled = True
        Me.Cursor = Cursors.Default
        UiStatusBar1.Panels(0).Text = ""
    End Sub

End Class
