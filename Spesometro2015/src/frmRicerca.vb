' Loads one of three lookup lists (activity codes, saved models of the current company, or
' registry records) from the database into the Janus GridEX and lets the user pick one row.
' CostruisciRicerca must run before the dialog is shown: it rebuilds the grid's columns and rows,
' always adding a hidden "fulltext" column that the filter box searches. When the form loads it
' clears RisultatoRicerca and RisultatoRicerca1. A double-click or OK then writes the chosen row's
' first cell to RisultatoRicerca, while Cancel leaves it as "". The caller reads that shared value
' after the dialog closes.
Option Strict Off
Option Explicit On

Imports Janus.Windows.GridEX

''' <summary>
''' Search dialog. The caller builds it with CostruisciRicerca, shows it, then reads
''' RisultatoRicerca.
''' </summary>
Public Class frmRicerca

#Region " Variabili e Costanti "

    ''' <summary>
    ''' Name of the list currently shown, as passed to CostruisciRicerca.
    ''' </summary>
    Dim TabellaRicerca As String

#End Region

    Private Sub txtFiltro_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFiltro.TextChanged
        ' The filter always targets the hidden "fulltext" column, so every list built in
        ' CostruisciRicerca must add a column with that name. The filter is rebuilt on each
        ' keystroke and matches rows whose text contains the typed characters.
        rptcListaCerca.RootTable.FilterCondition = New GridEXFilterCondition(rptcListaCerca.RootTable.Columns("fulltext"), ConditionOperator.Contains, txtFiltro.Text)
    End Sub
    ''' <summary>
    ''' Picks the grid layout by cTabellaRicerca; a name matching no Case leaves the grid as it was.
    ''' cParametro is read only by the "Modelli" branch, where it filters TIPO_DATI and chooses the
    ''' caption. Every branch adds columns in a fixed order, because rows are then filled by cell
    ''' index, so column position and cell index must stay in step.
    ''' </summary>
    Public Sub CostruisciRicerca(ByVal cTabellaRicerca As String, Optional ByVal cParametro As String = "")

        Dim objRecordset As New ADODB.Recordset
        Dim objRow As Janus.Windows.GridEX.GridEXRow
        ' Used only as the loop counter that builds fulltext in the "_ANA_CLI_FOR" branch.
        Dim nConta As Integer

        nConta = 0

        TabellaRicerca = cTabellaRicerca

        ' ============================================================================
        '           A seconda della tabella richiesta carico i campi dimanici
        ' ============================================================================

        Select Case TabellaRicerca
            ' Layout is Codice at index 0, Descrizione at index 1 and the hidden fulltext at index
            ' 2.
            Case "_CODICEATTIVITA"

                Me.Text = "Codici Attività"
                rptcListaCerca.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
                ' Clearing columns and then items lets the same form be rebuilt for another list
                ' without stacking columns or rows from a previous call.
                rptcListaCerca.RootTable.Columns.Clear()

                rptcListaCerca.RootTable.HeaderLines = 1

                rptcListaCerca.RootTable.Columns.Add("Codice")
                rptcListaCerca.RootTable.Columns(0).Width = 30
                rptcListaCerca.RootTable.Columns.Add("Descrizione")
                rptcListaCerca.RootTable.Columns(1).Width = 100

                rptcListaCerca.RootTable.Columns.Add("fulltext")
                rptcListaCerca.RootTable.Columns("fulltext").Visible = False

                rptcListaCerca.ClearItems()

                ' Sorted by CODICE, so the grid lists codes in that order.
                objRecordset.Open("SELECT * FROM [_CODICEATTIVITA] ORDER BY CODICE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                Do While Not objRecordset.EOF
                    objRow = rptcListaCerca.AddItem()
                    objRow.BeginEdit()
                    ' A null code is shown as "0", so the row still has a first cell for the
                    ' caller to read back.
                    If Not IsDBNull(objRecordset.Fields("CODICE").Value) Then
                        objRow.Cells(0).Value = CStr(objRecordset.Fields("CODICE").Value)
                    Else
                        objRow.Cells(0).Value = "0"
                    End If

                    If Not IsDBNull(objRecordset.Fields("DESCRIZIONE").Value) Then
                        objRow.Cells(1).Value = objRecordset.Fields("DESCRIZIONE").Value
                    Else
                        objRow.Cells(1).Value = ""
                    End If

                    ' For code "123" and description "Test", fulltext becomes "123 Test", so
                    ' typing "3 Te" in the filter still matches the row.
                    objRow.Cells(2).Value = objRow.Cells(0).Value & " " & objRow.Cells(1).Value

                    objRecordset.MoveNext()
                    objRow.EndEdit()
                Loop

                objRecordset.Close()

            ' Layout is the hidden ID at index 0, then Anno, Periodicità and Periodo, with the
            ' hidden fulltext at index 4. The row returned to the caller therefore carries the
            ' record ID.
            Case "Modelli"

                ' Any cParametro other than "BL" or "SE" leaves the caption unchanged.
                If cParametro = "BL" Then Me.Text = "Modelli BL esistenti per l'azienda"
                If cParametro = "SE" Then Me.Text = "Modelli SE esistenti per l'azienda"

                rptcListaCerca.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
                rptcListaCerca.RootTable.Columns.Clear()

                rptcListaCerca.RootTable.HeaderLines = 1

                rptcListaCerca.RootTable.Columns.Add("ID")
                rptcListaCerca.RootTable.Columns("ID").Visible = False
                rptcListaCerca.RootTable.Columns.Add("Anno")
                rptcListaCerca.RootTable.Columns.Add("Periodicità")
                rptcListaCerca.RootTable.Columns.Add("Periodo")
                rptcListaCerca.RootTable.Columns.Add("fulltext")
                rptcListaCerca.RootTable.Columns("fulltext").Visible = False

                rptcListaCerca.ClearItems()

                ' The wait cursor covers the query and the fill loop and is reset to Default once
                ' the rows are loaded.
                Cursor.Current = Cursors.WaitCursor

                ' Single quotes are doubled so that a quote in the company code or in the
                ' parameter stays inside the SQL literal. The query has no ORDER BY, so rows
                ' appear in the order the recordset returns them.
                objRecordset.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='" & Replace(cParametro, "'", "''") & "'", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)


                Do While Not objRecordset.EOF
                    objRow = rptcListaCerca.AddItem()
                    objRow.BeginEdit()
                    If Not IsDBNull(objRecordset.Fields("ID").Value) Then
                        objRow.Cells(0).Value = CStr(objRecordset.Fields("ID").Value)
                    Else
                        objRow.Cells(0).Value = "0"
                    End If

                    If Not IsDBNull(objRecordset.Fields("ANNO").Value) Then
                        objRow.Cells(1).Value = objRecordset.Fields("ANNO").Value
                    Else
                        ' A null year is shown as "2015".
                        objRow.Cells(1).Value = "2015"
                    End If

                    ' MESE is split into periodicity and period. A value starting with "T", such
                    ' as "T3", becomes Trimestrale with period "3" (only the second character is
                    ' kept). Any other value, such as "07", becomes Mensile and is shown whole. A
                    ' null MESE is shown as Mensile period "1".
                    If Not IsDBNull(objRecordset.Fields("MESE").Value) Then
                        If Not "T" = Mid(objRecordset.Fields("MESE").Value, 1, 1) Then
                            objRow.Cells(2).Value = "Mensile"
                            objRow.Cells(3).Value = objRecordset.Fields("MESE").Value
                        Else
                            objRow.Cells(2).Value = "Trimestrale"
                            objRow.Cells(3).Value = Mid(objRecordset.Fields("MESE").Value, 2, 1)
                        End If
                    Else
                        objRow.Cells(2).Value = "Mensile"
                        objRow.Cells(3).Value = "1"
                    End If

                    ' For example, year 2015, Trimestrale and period 3 give the fulltext "2015
                    ' Trimestrale 3".
                    objRow.Cells(4).Value = objRow.Cells(1).Value & " " & objRow.Cells(2).Value & " " & objRow.Cells(3).Value

                    objRow.EndEdit()
                    objRecordset.MoveNext()
                Loop

                objRecordset.Close()
                objRecordset = Nothing

                ' Makes the first row current only when the query returned rows; an empty result
                ' leaves no current row.
                If rptcListaCerca.RowCount > 0 Then
                    rptcListaCerca.Row = 0
                End If

                Cursor.Current = Cursors.Default
                Me.Enabled = True

            ' Layout is the hidden ID at index 0, eleven visible fields at indexes 1 to 11 and the
            ' hidden fulltext at index 12. Rows are sorted by COGNOME, then DENOMINAZIONE.
            Case "_ANA_CLI_FOR"
                Me.Text = "Anagrafiche"

                rptcListaCerca.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
                rptcListaCerca.RootTable.Columns.Clear()

                rptcListaCerca.RootTable.HeaderLines = 1

                rptcListaCerca.RootTable.Columns.Add("ID")
                ' Columns are addressed by index here, so this relies on ID having been added
                ' first.
                rptcListaCerca.RootTable.Columns(0).Visible = False
                rptcListaCerca.RootTable.Columns.Add("Cognome")
                rptcListaCerca.RootTable.Columns(1).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Nome")
                rptcListaCerca.RootTable.Columns(2).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Data nasc.")
                rptcListaCerca.RootTable.Columns(3).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Comune nasc.")
                rptcListaCerca.RootTable.Columns(4).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Pr. nasc.")
                rptcListaCerca.RootTable.Columns(5).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Stato domic.")
                rptcListaCerca.RootTable.Columns(6).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Denominazione")
                rptcListaCerca.RootTable.Columns(7).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Città sede")
                rptcListaCerca.RootTable.Columns(8).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Stato sede")
                rptcListaCerca.RootTable.Columns(9).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Indirizzo sede")
                rptcListaCerca.RootTable.Columns(10).Width = 100
                rptcListaCerca.RootTable.Columns.Add("Codice IVA")
                rptcListaCerca.RootTable.Columns(11).Width = 100

                rptcListaCerca.RootTable.Columns.Add("fulltext")
                rptcListaCerca.RootTable.Columns("fulltext").Visible = False

                rptcListaCerca.ClearItems()

                objRecordset.Open("SELECT * FROM [_ANA_CLI_FOR] ORDER BY COGNOME, DENOMINAZIONE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                Do While Not objRecordset.EOF
                    objRow = rptcListaCerca.AddItem()
                    objRow.BeginEdit()
                    If Not IsDBNull(objRecordset.Fields("ID").Value) Then
                        objRow.Cells(0).Value = CStr(objRecordset.Fields("ID").Value)
                    Else
                        objRow.Cells(0).Value = "0"
                    End If

                    If Not IsDBNull(objRecordset.Fields("COGNOME").Value) Then
                        objRow.Cells(1).Value = objRecordset.Fields("COGNOME").Value
                    Else
                        objRow.Cells(1).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("NOME").Value) Then
                        objRow.Cells(2).Value = objRecordset.Fields("NOME").Value
                    Else
                        objRow.Cells(2).Value = ""
                    End If

                    ' The birth date is copied as the database returns it; only a null becomes "".
                    If Not IsDBNull(objRecordset.Fields("DATA_NASCITA").Value) Then
                        objRow.Cells(3).Value = objRecordset.Fields("DATA_NASCITA").Value
                    Else
                        objRow.Cells(3).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("COMUNE_NASCITA").Value) Then
                        objRow.Cells(4).Value = objRecordset.Fields("COMUNE_NASCITA").Value
                    Else
                        objRow.Cells(4).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("PROVINCIA_NASCITA").Value) Then
                        objRow.Cells(5).Value = objRecordset.Fields("PROVINCIA_NASCITA").Value
                    Else
                        objRow.Cells(5).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("STATO_ESTERO_DOMICILIO").Value) Then
                        objRow.Cells(6).Value = objRecordset.Fields("STATO_ESTERO_DOMICILIO").Value
                    Else
                        objRow.Cells(6).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("DENOMINAZIONE").Value) Then
                        objRow.Cells(7).Value = objRecordset.Fields("DENOMINAZIONE").Value
                    Else
                        objRow.Cells(7).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("CITTA_SEDE_LEGALE").Value) Then
                        objRow.Cells(8).Value = objRecordset.Fields("CITTA_SEDE_LEGALE").Value
                    Else
                        objRow.Cells(8).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("STATO_ESTERO_SEDE_LEGALE").Value) Then
                        objRow.Cells(9).Value = objRecordset.Fields("STATO_ESTERO_SEDE_LEGALE").Value
                    Else
                        objRow.Cells(9).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("INDIRIZZO_SEDE_LEGALE").Value) Then
                        objRow.Cells(10).Value = objRecordset.Fields("INDIRIZZO_SEDE_LEGALE").Value
                    Else
                        objRow.Cells(10).Value = ""
                    End If

                    If Not IsDBNull(objRecordset.Fields("CODICE_IVA").Value) Then
                        objRow.Cells(11).Value = objRecordset.Fields("CODICE_IVA").Value
                    Else
                        objRow.Cells(11).Value = ""
                    End If
                    ' Fulltext starts empty and every visible field is appended with a leading
                    ' space. The result therefore begins with a space, and an empty field adds an
                    ' extra space. For example, surname "X", name "Y" and the rest empty give " X
                    ' Y" followed by nine spaces.
                    objRow.Cells(12).Value = ""
                    ' Starts at 1 so the hidden ID is not part of the searchable text.
                    For nConta = 1 To 11
                        objRow.Cells(12).Value = objRow.Cells(12).Value & " " & objRow.Cells(nConta).Value
                    Next
                    objRecordset.MoveNext()
                    objRow.EndEdit()
                Loop

                objRecordset.Close()

        End Select

    End Sub
    ''' <summary>
    ''' Returns the first cell of the clicked row. That cell holds the code for activity codes and
    ''' the ID for models and registry records. The form is then closed and disposed, so the caller
    ''' must read RisultatoRicerca rather than the form.
    ''' </summary>
    Private Sub rptcListaCerca_RowDoubleClick(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.RowActionEventArgs) Handles rptcListaCerca.RowDoubleClick
        With rptcListaCerca
            ' With no rows there is nothing to return, and the dialog stays open.
            If .RowCount = 0 Then Exit Sub
            RisultatoRicerca = e.Row.Cells(0).Value
            Me.Close()
            Me.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Runs when the dialog is shown, after CostruisciRicerca. Closing the window without choosing
    ''' therefore leaves both results as "". RisultatoRicerca1 is only cleared here.
    ''' </summary>
    Private Sub frmRicerca_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RisultatoRicerca = ""
        RisultatoRicerca1 = ""
    End Sub

    ''' <summary>
    ''' Gives the same result as a double-click, but takes the row from the first selected item
    ''' instead of the clicked one.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        With rptcListaCerca
            If .RowCount = 0 Then Exit Sub

            Dim riga As GridEXRow

            ' If nothing is selected, indexing SelectedItems fails and is skipped, so riga stays
            ' Nothing and the dialog stays open. Error trapping stays off for the rest of this
            ' handler.
            On Error Resume Next

            riga = .SelectedItems(0).GetRow()

            If riga Is Nothing Then Exit Sub

            RisultatoRicerca = riga.Cells(0).Value
            Me.Close()
            Me.Dispose()
        End With

    End Sub

    ''' <summary>
    ''' An empty RisultatoRicerca tells the caller that no row was chosen.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        RisultatoRicerca = ""
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Behaves like cmdCancel_Click: it clears the result and closes the form. It carries no
    ''' Handles clause in this class.
    ''' </summary>
    Private Sub cmdNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RisultatoRicerca = ""
        Me.Close()
        Me.Dispose()
    End Sub
End Class
