Imports Mono.Data.Sqlite

''' <summary>
''' Runs a test as the program runs: on a thread of its own, so that the forms' default instances
''' are new, and with the modal forms that open meanwhile answered in order by the given actions.
''' </summary>
Public Module Aiuto

    ''' <summary>Each message box answered, as "title: text".</summary>
    Public ReadOnly Messaggi As New List(Of String)

    Public Sub Esegui(ByVal prova As Action, ByVal ParamArray risposte() As Action(Of Form))
        Dim errore As Exception = Nothing
        Dim filo As New Threading.Thread(
            Sub()
                Dim coda As New Queue(Of Action(Of Form))(risposte)
                Dim gestite As New HashSet(Of Form)
                Dim timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms
                            If f.Modal AndAlso f.Visible AndAlso coda.Count > 0 AndAlso gestite.Add(f) Then
                                Dim risposta As Action(Of Form) = coda.Dequeue()
                                f.BeginInvoke(Sub()
                                                  Try
                                                      risposta(f)
                                                  Catch ex As Exception
                                                      errore = If(errore, ex)
                                                      f.Close()
                                                  End Try
                                              End Sub)
                                Exit For
                            End If
                        Next
                    End Sub
                Try
                    Messaggi.Clear()
                    timer.Start()
                    prova()
                    Assert.Empty(coda)
                Catch ex As Exception
                    errore = If(errore, ex)
                Finally
                    ' Disposed here, on their own thread: Mono's finalizers would fail on them.
                    timer.Dispose()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        f.Dispose()
                    Next
                    Spesometro2015.My.MyProject.Forms.frmModello = Nothing
                End Try
            End Sub)
        filo.IsBackground = True
        filo.SetApartmentState(Threading.ApartmentState.STA)
        filo.Start()
        Assert.True(filo.Join(TimeSpan.FromSeconds(60)), "Il test non è terminato: una finestra modale è rimasta aperta.")
        If errore IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(errore).Throw()
    End Sub

    ''' <summary>Answers a message box with the given result and keeps its text in Messaggi.</summary>
    Public Function Messaggio(Optional ByVal risultato As DialogResult = DialogResult.OK) As Action(Of Form)
        Return Sub(f)
                   Messaggi.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                   f.DialogResult = risultato
               End Sub
    End Function

    ''' <summary>Answers a file dialog: types the file name and presses Open or Save.</summary>
    Public Function FileDialog(ByVal nomeFile As String) As Action(Of Form)
        Return Sub(f)
                   Dim nome As Control = f.Controls.OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   nome.Text = nomeFile
                   f.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>A new temporary file with the given lines, in UTF-8 as the sample files.</summary>
    Public Function FileCsv(ByVal ParamArray righe() As String) As String
        Dim nome As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(nome, righe, Text.Encoding.UTF8)
        Return nome
    End Function

    ''' <summary>
    ''' Opens Base as Main does, on a new database made from the shipped schema, for company "1".
    ''' </summary>
    Public Sub NuovoDatabase()
        Base = New ADODB.Connection With {.ConnectionString = "Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")}
        Base.Open()
        Base.Execute(File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(ModGlobali).Assembly.Location), "Spesometro2015.sql")))
        CodAnaAzienda = "1"
    End Sub

    ''' <summary>Inserts a row into the test database: column names and values, in pairs.</summary>
    Public Sub Inserisci(ByVal tabella As String, ByVal ParamArray campiValori() As Object)
        Using connessione As New SqliteConnection(Base.ConnectionString), comando As SqliteCommand = connessione.CreateCommand()
            connessione.Open()
            Dim nomi As New List(Of String)
            Dim parametri As New List(Of String)
            For i As Integer = 0 To campiValori.Length - 1 Step 2
                nomi.Add(CStr(campiValori(i)))
                parametri.Add("@p" & i)
                comando.Parameters.AddWithValue("@p" & i, campiValori(i + 1))
            Next
            comando.CommandText = "INSERT INTO [" & tabella & "] (" & String.Join(", ", nomi) & ") VALUES (" & String.Join(", ", parametri) & ")"
            comando.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The values of a grid's rows shown, one string a row, joined by "|".</summary>
    Public Function Righe(ByVal griglia As Janus.Windows.GridEX.GridEX) As String()
        Return griglia.GetRows().Select(Function(r) String.Join("|", Enumerable.Range(0, griglia.RootTable.Columns.Count).Select(Function(i) CStr(r.Cells(i).Value & "")))).ToArray()
    End Function

End Module
