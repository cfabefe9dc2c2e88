' When the button is clicked, the code writes a sample CSV file for whichever schema option button
' is checked. It suggests a file name, asks for a path with the save dialog, removes any old file
' at that path, and then writes two lines in UTF-8: a semicolon-separated header line and one row
' of pattern values. The same ElseIf order picks both the suggested name and the branch that
' writes, so the two always refer to the same schema. Each branch fills the local array s and
' joins its first n slots into riga. Errors anywhere in the handler go to the Errore label.
Imports System.IO
Partial Public Class frmImportaCSV

    ''' <summary>
    ''' Procedura che genera un file di esempio in formato csv in base allo schema scelto
    ''' </summary>
    Private Sub cmdGeneraFileEsempio_Click(sender As Object, e As EventArgs) Handles cmdGeneraFileEsempio.Click
        ' A file that cannot be deleted or written jumps to Errore, which shows the error and
        ' enables the form again.
        On Error GoTo Errore
        ' Holds the full path returned by the save dialog; it starts empty so the later check
        ' skips all writing if the dialog gives back no name.
        Dim sFile As String = ""

        ' Declared with upper bound 25, which gives slots 0 to 25. Slot 0 is never used because
        ' every loop starts at 1. Only one branch runs per click and the array is local, so values
        ' from another schema never carry over between clicks.
        Dim s(25) As String
        ' Built by appending s(1) to s(n) in order. Each value except the last carries its own
        ' trailing semicolon, so the loop adds no separators of its own.
        Dim riga As String = ""
        Dim i As Integer = 0
        ' Each branch rebuilds this string from empty before appending its column titles, so it
        ' always starts clean.
        Dim MyHeaders As String = ""

        ' The first checked option wins. If none is checked, FileName keeps whatever value the
        ' dialog already had.
        If optModelloFA.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioFA.csv"
        ElseIf optModelloSA.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioSA.csv"
        ElseIf optModelloBL.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioBL.csv"
        ElseIf optModelloFE.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioFE.csv"
        ElseIf optModelloNE.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioNE.csv"

        ElseIf optModelloDF.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioDF.csv"
        ElseIf optModelloFR.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioFR.csv"
        ElseIf optModelloNR.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioNR.csv"

        ElseIf optModelloFN.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioFN.csv"
        ElseIf optModelloTU.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioTU.csv"
        ElseIf optModelloSE.Checked = True Then
            SaveFileDialogCSV.FileName = "dettaglioSE.csv"
        End If

        ' Title and starting folder are set on every click, so any folder the user chose in an
        ' earlier run is not kept.
        SaveFileDialogCSV.Title = "Crea file CSV"
        ' Environment.SpecialFolder.Personal resolves to the current user's documents folder.
        SaveFileDialogCSV.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' Cancel leaves the handler before the form is disabled or any file is touched, so nothing
        ' needs restoring.
        If SaveFileDialogCSV.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        ' After the dialog returns, FileName holds the full path the user picked, not only the
        ' suggested name set above.
        sFile = SaveFileDialogCSV.FileName
        If sFile <> "" Then
            ' Disabling the form and showing the wait cursor keeps a second click from starting
            ' another write while this one runs. Both settings are undone after the confirmation
            ' message, or after the error message in Errore.
            Me.Enabled = False
            Me.UseWaitCursor = True
            ' The old file is removed first. The writers below open with append set to False, so
            ' they would replace the content in any case.
            If System.IO.File.Exists(sFile) Then
                Kill(sFile)
            End If
            ' The option buttons are read again here in the same order as above. The dialog is
            ' modal, so the checked option cannot change while it is open.
            If optModelloFA.Checked = True Then

                ' System.Text.Encoding.UTF8 makes the StreamWriter put a UTF-8 byte order mark at
                ' the start of the file. The False argument truncates rather than appends.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    ' Every title except the last ends in a semicolon, so this schema has 16
                    ' columns separated by 15 semicolons.
                    MyHeaders += "1) Partita IVA;"
                    MyHeaders += "2) Codice fiscale;"
                    MyHeaders += "3) Docum. Riepilog.;"
                    MyHeaders += "4) N. Op. Attive;"
                    MyHeaders += "5) N. Op. Passive;"
                    MyHeaders += "6) Noleggio Leasing;"
                    MyHeaders += "7) Att. Tot.imponibile, non imp., esenti;"
                    MyHeaders += "8) Att. Tot.imposta;"
                    MyHeaders += "9) Att. Oper. con IVA non esposta;"
                    MyHeaders += "10) Att. Tot. note di variazione;"
                    MyHeaders += "11) Att. Tot imposta note di variazione.;"
                    MyHeaders += "12) Pass. Tot.imponibile, non imp., esenti;"
                    MyHeaders += "13) Pass. Tot.imposta;"
                    MyHeaders += "14) Pass. Oper. con IVA non esposta;"
                    MyHeaders += "15) Pass. Tot. note di variazione;"
                    MyHeaders += "16) Pass. Tot imposta note di variazione."
                    ' The values follow the header order one to one, so s(n) falls under column n.
                    ' This first value is 11 characters long before its separator.
                    s(1) = "99999999999;"
                    s(2) = "AAAAAA99A99A999A;"
                    s(3) = "X;"
                    s(4) = "9999;"
                    s(5) = "9999;"
                    s(6) = "A;"
                    s(7) = "999999999;"
                    s(8) = "999999999;"
                    s(9) = "999999999;"
                    s(10) = "999999999;"
                    s(11) = "999999999;"
                    s(12) = "999999999;"
                    s(13) = "999999999;"
                    s(14) = "999999999;"
                    s(15) = "999999999;"
                    s(16) = "999999999"
                    ' The header is written before the sample row, so the titles always form the
                    ' first line of the file.
                    MyFile.WriteLine(MyHeaders)

                    riga = ""
                    ' Worked trace: after i = 2, riga is "99999999999;AAAAAA99A99A999A;". After i
                    ' = 16 it ends with "999999999" and has no trailing semicolon.
                    For i = 1 To 16
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    ' Close flushes the buffered text to disk. End Using then disposes a writer
                    ' that is already closed, which has no further effect.
                    MyFile.Close()
                End Using

            ElseIf optModelloSA.Checked = True Then
                ' Four columns. The last sample value has no semicolon, so the row has three
                ' separators.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Codice Fiscale del Cliente;"
                    MyHeaders += "2) N. delle operazioni;"
                    MyHeaders += "3) Importo complessivo;"
                    MyHeaders += "4) Noleggio Leasing;"
                    s(1) = "AAAAAA99A99A999A;"
                    s(2) = "9999;"
                    s(3) = "999999999;"
                    s(4) = "A"
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    ' The upper bound 4 matches the number of values filled in this branch; slots
                    ' 5 to 25 stay Nothing and are not read.
                    For i = 1 To 4
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloBL.Checked = True Then
                ' The header numbers are grouped by section prefix (1.x up to 8.x). Counting them
                ' gives 10 + 4 + 2 + 2 + 2 + 2 + 1 + 2 = 25 columns.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1.1) Cognome;"
                    MyHeaders += "1.2) Nome;"
                    MyHeaders += "1.3) Data di nascita;"
                    MyHeaders += "1.4) Comune/Stato estero di nascita;"
                    MyHeaders += "1.5) Prov.;"
                    MyHeaders += "1.6) Cod. Stato Est.;"

                    MyHeaders += "1.7) Denominazione/Ragione sociale;"
                    MyHeaders += "1.8) Città estera della sede legale;"
                    MyHeaders += "1.9) Cod. Stato est. sede;"
                    MyHeaders += "1.10) Indirizzo estero della sede legale;"

                    MyHeaders += "2.1) Codice identificativo IVA;"
                    MyHeaders += "2.2) Op. con paesi con fisc. priv.;"
                    MyHeaders += "2.3) Op. con soggetti non resid.;"
                    MyHeaders += "2.4) Acq. servizi da non resid.;"

                    MyHeaders += "3.1) Att. Tot.imponibile, non imp., esenti;"
                    MyHeaders += "3.2) Att. Tot.imposta;"

                    MyHeaders += "4.1) Att. Oper. no IVA cessione beni;"
                    MyHeaders += "4.2) Att. Oper. no IVA prest. servizi;"
                    MyHeaders += "5.1) Att. Tot imponibile note di variazione.;"
                    MyHeaders += "5.2) Att. Tot imposta note di variazione.;"
                    MyHeaders += "6.1) Pass. Tot.imponibile, non imp., esenti;"
                    MyHeaders += "6.2) Pass. Tot.imposta;"
                    MyHeaders += "7.1) Pass. Oper. con IVA non esposta;"


                    MyHeaders += "8.1) Pass. Tot. note di variazione;"
                    MyHeaders += "8.2) Pass. Tot imposta note di variazione.;"

                    ' Counted by position, s(1) to s(10) fall under 1.1 to 1.10, s(11) under 2.1,
                    ' s(12) to s(14) under 2.2 to 2.4, and s(15) under 3.1.
                    s(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(2) = "AAAAAAAAAAAAAAAAAAAA;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(5) = "AA;"
                    s(6) = "AAA;" 'cod stato est

                    s(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(9) = "AAA;"
                    s(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(11) = "AAAAAAAAAAAAAAAA;"

                    s(12) = "X;" 'codice identificativo IVA
                    s(13) = "X;" '2.2) Op. con paesi con fisc. priv.
                    s(14) = "X;" '2.3) Op. con soggetti non resid.
                    ' From s(15) to s(25), every slot holds the same nine-character numeric
                    ' pattern, one per amount column from 3.1 to 8.2.
                    s(15) = "999999999;"
                    s(16) = "999999999;"
                    s(17) = "999999999;"
                    s(18) = "999999999;"
                    s(19) = "999999999;"
                    s(20) = "999999999;"
                    s(21) = "999999999;"
                    s(22) = "999999999;"

                    s(23) = "999999999;"
                    s(24) = "999999999;"

                    s(25) = "999999999"

                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    ' This loop runs up to 25, the upper bound of s. This schema is the only one
                    ' that uses every slot in the array.
                    For i = 1 To 25
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using


            ElseIf optModelloFE.Checked = True Then
                ' Eleven columns. The three X fields and the one A field sit at positions 3 to 6,
                ' ahead of the two date patterns.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Partita IVA;"
                    MyHeaders += "2) Codice fiscale;"
                    MyHeaders += "3) Docum. Riepilog.;"
                    MyHeaders += "4) Iva non esposta in fattura;"
                    MyHeaders += "5) Noleggio Leasing;"
                    MyHeaders += "6) Auto Fattura;"
                    MyHeaders += "7) Data documento;"
                    MyHeaders += "8) Data registr.;"
                    MyHeaders += "9) N. Fatt./Doc.Riep.;"
                    MyHeaders += "10) Importo;"
                    MyHeaders += "11) Imposta;"
                    s(1) = "99999999999;"
                    s(2) = "AAAAAA99A99A999A;"
                    s(3) = "X;"
                    s(4) = "X;"
                    s(5) = "A;"
                    s(6) = "X;"
                    s(7) = "GG/MM/AAAA;"
                    s(8) = "GG/MM/AAAA;"
                    s(9) = "AAAAAAAAAAAAAAAA;"
                    s(10) = "999999999;"
                    s(11) = "999999999"

                    ' The same write order as the other branches: header first, then the single
                    ' row joined from s(1) to s(11).
                    MyFile.WriteLine(MyHeaders)

                    riga = ""
                    For i = 1 To 11
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloNE.Checked = True Then
                ' Seven columns. This layout repeats the first two and last columns of the
                ' previous schema, minus the flag fields.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Partita IVA;"
                    MyHeaders += "2) Codice fiscale;"
                    MyHeaders += "3) Data documento;"
                    MyHeaders += "4) Data registr.;"
                    MyHeaders += "5) N. Nota;"
                    MyHeaders += "6) Importo;"
                    MyHeaders += "7) Imposta;"
                    s(1) = "99999999999;"
                    s(2) = "AAAAAA99A99A999A;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "GG/MM/AAAA;"
                    s(5) = "AAAAAAAAAAAAAAAA;"
                    s(6) = "999999999;"
                    s(7) = "999999999"
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 7
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloDF.Checked = True Then
                ' Four columns, with one date pattern in position 2 and the A field last.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Codice fiscale cliente;"
                    MyHeaders += "2) Data operazione;"
                    MyHeaders += "3) Importo compl.;"
                    MyHeaders += "4) Noleggio Leasing;"
                    s(1) = "AAAAAA99A99A999A;"
                    s(2) = "GG/MM/AAAA;"
                    s(3) = "999999999;"
                    s(4) = "A"

                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 4
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloFR.Checked = True Then
                ' Nine columns. There is no second identifier column after the first value, so the
                ' date patterns move up to positions 3 and 4.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Partita IVA;"
                    MyHeaders += "2) Docum. Riepilog.;"
                    MyHeaders += "3) Data documento;"
                    MyHeaders += "4) Data registr.;"
                    MyHeaders += "5) Iva non esposta in fattura;"
                    MyHeaders += "6) Oper.in reverse charge;"
                    MyHeaders += "7) Auto Fattura;"
                    MyHeaders += "8) Importo;"
                    MyHeaders += "9) Imposta;"
                    s(1) = "99999999999;"
                    s(2) = "X;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "GG/MM/AAAA;"
                    s(5) = "X;"
                    s(6) = "X;"
                    s(7) = "X;"
                    s(8) = "999999999;"
                    s(9) = "999999999"

                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 9
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloNR.Checked = True Then
                ' Five columns: one identifier, two date patterns and two amounts.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Partita IVA;"
                    MyHeaders += "2) Data documento;"
                    MyHeaders += "3) Data registr.;"
                    MyHeaders += "4) Importo;"
                    MyHeaders += "5) Imposta;"
                    s(1) = "99999999999;"
                    s(2) = "GG/MM/AAAA;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "999999999;"
                    s(5) = "999999999"
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 5
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloFN.Checked = True Then
                ' Sixteen columns. The first ten use the same patterns, in the same order, as s(1)
                ' to s(10) of the schema with section-numbered headers.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Cognome;"
                    MyHeaders += "2) Nome;"
                    MyHeaders += "3) Data di nascita;"
                    MyHeaders += "4) Comune/Stato estero di nascita;"
                    MyHeaders += "5) Prov.;"
                    MyHeaders += "6) Cod. Stato Est.;"
                    MyHeaders += "7) Denominazione/Ragione sociale;"

                    MyHeaders += "8) Città estera della sede legale;"
                    MyHeaders += "9) Cod. Stato est. sede;"
                    MyHeaders += "10) Indirizzo estero della sede legale;"

                    MyHeaders += "11) Data emissione doc/fatt.;"
                    MyHeaders += "12) Data reg.fatura;"
                    MyHeaders += "13) N.Fattura;"
                    MyHeaders += "14) Noleggio Leasing;"
                    MyHeaders += "15) Importo;"
                    MyHeaders += "16) Imposta;"
                    s(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(2) = "AAAAAAAAAAAAAAAAAAAA;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(5) = "AA;"
                    s(6) = "AAA;" 'cod stato est

                    s(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(9) = "AAA;"
                    s(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"


                    ' Positions 11 to 13 hold two date patterns and a 16-character text pattern,
                    ' lining up with headers 11 to 13.
                    s(11) = "GG/MM/AAAA;" 'data doc
                    s(12) = "GG/MM/AAAA;" 'data registr
                    s(13) = "AAAAAAAAAAAAAAAA;" 'nr.doc

                    s(14) = "A;" 'NOL PER LEASING
                    s(15) = "999999999;" 'imponib
                    s(16) = "999999999"

                    ' The row is joined from s(1) to s(16). The last value, s(16), is the only one
                    ' without a semicolon.
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 16
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            ElseIf optModelloTU.Checked = True Then


                ' Thirteen columns. Unlike the neighbouring schemas there is no company block, so
                ' the residence fields come straight after the birth data.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Cognome;"
                    MyHeaders += "2) Nome;"
                    MyHeaders += "3) Data di nascita;"
                    MyHeaders += "4) Comune/Stato estero di nascita;"
                    MyHeaders += "5) Prov.;"
                    MyHeaders += "6) Città estera della residenza;"
                    MyHeaders += "7) Cod. Stato est.;"

                    MyHeaders += "8) Indirizzo estero della residenza;"

                    MyHeaders += "9) Data emissione doc/fatt.;"
                    MyHeaders += "10) Data reg.fatura;"
                    MyHeaders += "11) N.Fattura;"
                    MyHeaders += "12) Imponibile/Importo;"
                    MyHeaders += "13) Imposta;"
                    s(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(2) = "AAAAAAAAAAAAAAAAAAAA;"
                    s(3) = "GG/MM/AAAA;"
                    s(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(5) = "AA;"
                    ' This 40-character value sits under header 6. The three-character value that
                    ' follows sits under header 7.
                    s(6) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;" 'Città est.res.

                    s(7) = "AAA;" 'cod stato est
                    s(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"


                    s(9) = "GG/MM/AAAA;" 'data doc
                    s(10) = "GG/MM/AAAA;" 'data registr
                    s(11) = "AAAAAAAAAAAAAAAA;" 'nr.doc
                    s(12) = "999999999;" 'imponib
                    s(13) = "999999999"

                    ' Same pattern as the other branches: the header line, then riga joined from
                    ' s(1) to s(13).
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 13
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()

                End Using

            ElseIf optModelloSE.Checked = True Then
                ' Sixteen columns: the same person and company block as above, one extra
                ' identifier column at 11, then dates, number and amounts.
                Using MyFile As New StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    MyHeaders = ""
                    MyHeaders += "1) Cognome;"
                    MyHeaders += "2) Nome;"
                    MyHeaders += "3) Data di nascita;"
                    MyHeaders += "4) Comune/Stato estero di nascita;"
                    MyHeaders += "5) Prov.;"
                    MyHeaders += "6) Cod. Stato Est.;"
                    MyHeaders += "7) Denominazione/Ragione sociale;"
                    MyHeaders += "8) Città estera della sede legale;"
                    MyHeaders += "9) Cod. Stato est. sede;"
                    MyHeaders += "10) Indirizzo estero della sede legale;"

                    MyHeaders += "11) Codice ident. IVA;"

                    MyHeaders += "12) Data emissione doc/fatt.;"
                    MyHeaders += "13) Data reg.fatura;"
                    MyHeaders += "14) N.Fattura;"
                    MyHeaders += "15) Importo;"
                    MyHeaders += "16) Imposta;"

                    s(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(2) = "AAAAAAAAAAAAAAAAAAAA;"
                    s(3) = "GG/MM/AAAA;"
                    ' This pattern is 20 characters long, whereas the same column in the two other
                    ' schemas with this header uses 40.
                    s(4) = "AAAAAAAAAAAAAAAAAAAA;"
                    s(5) = "AA;"
                    s(6) = "AAA;" 'cod stato est

                    s(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                    s(9) = "AAA;"
                    s(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"

                    ' This one has 17 characters, one more than the 16-character text patterns
                    ' used elsewhere in this file.
                    s(11) = "AAAAAAAAAAAAAAAAA;" 'cod id iva stabile or.

                    s(12) = "GG/MM/AAAA;" 'data doc
                    s(13) = "GG/MM/AAAA;" 'data registr
                    s(14) = "AAAAAAAAAAAAAAAAA;" 'nr.doc
                    s(15) = "999999999;" 'imponib
                    s(16) = "999999999"

                    ' The header is written first, then the row joined from all 16 filled slots.
                    MyFile.WriteLine(MyHeaders)
                    riga = ""
                    For i = 1 To 16
                        riga = riga & s(i)
                    Next
                    MyFile.WriteLine(riga)
                    MyFile.Close()
                End Using
            End If
            ' This runs only if the branch finished without error. Because MsgBox is modal, the
            ' form stays disabled and keeps the wait cursor until the message is closed.
            MsgBox("Creazione file ultimata.", vbInformation, "Crea file")
            Me.Enabled = True
            Me.UseWaitCursor = False
        End If
        ' Without this exit, the normal path would fall through into the Errore label and run the
        ' error handler after a successful write.
        Exit Sub
Errore:
        ' The handler has no Resume, so the procedure ends after these lines. The two resets
        ' mirror the success path, so the form is usable again whichever way the procedure ends.
        GestioneERRORE("Crea file")
        Me.Enabled = True
        Me.UseWaitCursor = False
    End Sub


End Class
