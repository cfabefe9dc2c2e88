' Stand-in for ADO (not Microsoft's COM library): Connection and Recordset with the members the
' program calls. A connection string with DBQ= is the ODBC text-file driver, which reads the
' files of that folder as tables following its schema.ini; any other connection string is an
' SQLite database (Mono.Data.Sqlite) that gets the SQL as given.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Enum CursorTypeEnum
    adOpenKeyset = 1
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Public Property ConnectionString As String
    Friend Sqlite As SqliteConnection
    Friend Cartella As String

    Public Sub Open()
        Dim dbq As Match = Regex.Match(ConnectionString, "DBQ=([^;]*)", RegexOptions.IgnoreCase)
        If dbq.Success Then
            Cartella = dbq.Groups(1).Value
        Else
            Sqlite = New SqliteConnection(ConnectionString)
            Sqlite.Open()
        End If
    End Sub

    ''' <summary>Runs SQL that returns no rows, such as the database schema.</summary>
    Public Sub Execute(ByVal sql As String)
        ' Unlike ADO's Connection.Execute, which returns a Recordset, this only runs the SQL and
        ' returns nothing.
        Using comando As New SqliteCommand(sql, Sqlite)
            comando.ExecuteNonQuery()
        End Using
    End Sub

    Public ReadOnly Property State As ObjectStateEnum
        Get
            Return If(Sqlite Is Nothing AndAlso Cartella Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public Sub Close()
        If Sqlite IsNot Nothing Then Sqlite.Close()
        Sqlite = Nothing
        Cartella = Nothing
    End Sub
End Class

Public Class Recordset
    Private Righe As New List(Of Object())
    Private Posizione As Integer
    Public ReadOnly Property Fields As New Fields

    ''' <summary>Reads every row of the query at once, so the recordset behaves as a keyset.</summary>
    Public Sub Open(ByVal source As String, ByVal activeConnection As Connection, ByVal cursorType As CursorTypeEnum, ByVal lockType As LockTypeEnum)
        ' cursorType and lockType are ignored, and every query is read whole into memory here,
        ' whereas in ADO they choose the cursor and the locking.
        Righe.Clear()
        Fields.Nomi.Clear()
        If activeConnection.Cartella IsNot Nothing Then
            ' Only the table name that ends the FROM clause is taken, so any column list or
            ' condition in the SQL is not applied, unlike the text driver, which runs the query.
            LeggiTesto(activeConnection.Cartella, Regex.Match(source, "FROM\s+\[?([^\]]+?)\]?\s*$", RegexOptions.IgnoreCase).Groups(1).Value)
        Else
            Using comando As New SqliteCommand(source, activeConnection.Sqlite), lettore As SqliteDataReader = comando.ExecuteReader()
                For i As Integer = 0 To lettore.FieldCount - 1
                    Fields.Nomi.Add(lettore.GetName(i))
                Next
                While lettore.Read()
                    Dim valori(lettore.FieldCount - 1) As Object
                    lettore.GetValues(valori)
                    Righe.Add(valori)
                End While
            End Using
        End If
        MoveFirst()
    End Sub

    ''' <summary>
    ''' Reads cartella\file as the text driver does, following the file's section of schema.ini:
    ''' Format, ColNameHeader, CharacterSet and the ColN definitions, which fix the fields.
    ''' </summary>
    Private Sub LeggiTesto(ByVal cartella As String, ByVal nomeFile As String)
        Dim schema As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim sezione As String = ""
        Dim percorsoSchema As String = Path.Combine(cartella, "schema.ini")
        If File.Exists(percorsoSchema) Then
            For Each riga As String In File.ReadAllLines(percorsoSchema, Encoding.Default)
                riga = riga.Trim()
                If riga.StartsWith("[") Then
                    sezione = riga.Trim("["c, "]"c)
                ElseIf riga.Contains("=") AndAlso String.Equals(sezione, nomeFile, StringComparison.OrdinalIgnoreCase) Then
                    schema(riga.Substring(0, riga.IndexOf("="c)).Trim()) = riga.Substring(riga.IndexOf("="c) + 1).Trim()
                End If
            Next
        End If
        Dim separatore As Char = ","c
        Dim formato As String = If(schema.ContainsKey("Format"), schema("Format"), "CSVDelimited")
        If formato.StartsWith("Delimited(", StringComparison.OrdinalIgnoreCase) Then separatore = formato.Chars(10)
        Dim codifica As Encoding = Encoding.GetEncoding(1252)
        If schema.ContainsKey("CharacterSet") AndAlso schema("CharacterSet") = "65001" Then codifica = New UTF8Encoding(False)
        Dim righeFile As List(Of List(Of String)) = Dividi(File.ReadAllText(Path.Combine(cartella, nomeFile), codifica).TrimStart(ChrW(&HFEFF)), separatore)
        If schema.ContainsKey("ColNameHeader") AndAlso schema("ColNameHeader").Equals("True", StringComparison.OrdinalIgnoreCase) AndAlso righeFile.Count > 0 Then
            Fields.Nomi.AddRange(righeFile(0))
            righeFile.RemoveAt(0)
        End If
        Dim n As Integer = 1
        While schema.ContainsKey("Col" & n)
            If Fields.Nomi.Count < n Then Fields.Nomi.Add("")
            ' Only the name in each ColN entry is kept and its declared type is ignored, so values
            ' stay strings, whereas the text driver converts them to that type.
            Fields.Nomi(n - 1) = schema("Col" & n).Split(" "c)(0)
            n += 1
        End While
        If n = 1 Then
            For Each campi As List(Of String) In righeFile
                While Fields.Nomi.Count < campi.Count
                    Fields.Nomi.Add("F" & (Fields.Nomi.Count + 1))
                End While
            Next
        End If
        For Each campi As List(Of String) In righeFile
            Dim valori(Fields.Nomi.Count - 1) As Object
            For i As Integer = 0 To valori.Length - 1
                valori(i) = If(i < campi.Count AndAlso campi(i) <> "", CObj(campi(i)), DBNull.Value)
            Next
            Righe.Add(valori)
        Next
    End Sub

    ''' <summary>Splits delimited text into records; a double-quoted value may hold the delimiter and line breaks.</summary>
    Private Shared Function Dividi(ByVal testo As String, ByVal separatore As Char) As List(Of List(Of String))
        Dim risultato As New List(Of List(Of String))
        Dim campi As New List(Of String)
        Dim campo As New StringBuilder
        Dim traVirgolette As Boolean = False
        Dim i As Integer = 0
        While i < testo.Length
            Dim c As Char = testo(i)
            If traVirgolette Then
                If c = """"c AndAlso i + 1 < testo.Length AndAlso testo(i + 1) = """"c Then
                    campo.Append(c)
                    i += 1
                ElseIf c = """"c Then
                    traVirgolette = False
                Else
                    campo.Append(c)
                End If
            ElseIf c = """"c Then
                traVirgolette = True
            ElseIf c = separatore Then
                campi.Add(campo.ToString())
                campo.Clear()
            ElseIf c = vbCr OrElse c = vbLf Then
                If c = vbCr AndAlso i + 1 < testo.Length AndAlso testo(i + 1) = vbLf Then i += 1
                campi.Add(campo.ToString())
                campo.Clear()
                If campi.Count > 1 OrElse campi(0) <> "" Then risultato.Add(campi)
                campi = New List(Of String)
            Else
                campo.Append(c)
            End If
            i += 1
        End While
        campi.Add(campo.ToString())
        If campi.Count > 1 OrElse campi(0) <> "" Then risultato.Add(campi)
        Return risultato
    End Function

    Public ReadOnly Property EOF As Boolean
        Get
            Return Posizione >= Righe.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Righe.Count
        End Get
    End Property

    Public Sub MoveFirst()
        Posizione = 0
        Fields.Riga = If(EOF, Nothing, Righe(Posizione))
    End Sub

    Public Sub MoveLast()
        Posizione = Righe.Count - 1
        Fields.Riga = Righe(Posizione)
    End Sub

    Public Sub MoveNext()
        Posizione += 1
        Fields.Riga = If(EOF, Nothing, Righe(Posizione))
    End Sub

    Public Sub Close()
        Righe.Clear()
        Fields.Riga = Nothing
    End Sub
End Class

Public Class Fields
    Friend ReadOnly Nomi As New List(Of String)
    Friend Riga As Object()

    Public ReadOnly Property Count As Integer
        Get
            Return Nomi.Count
        End Get
    End Property

    ''' <summary>The field by position, or by name compared ignoring case.</summary>
    Default Public ReadOnly Property Item(ByVal indice As Object) As Field
        Get
            If TypeOf indice Is String Then indice = Nomi.FindIndex(Function(n) String.Equals(n, CStr(indice), StringComparison.OrdinalIgnoreCase))
            Return New Field(Riga(CInt(indice)))
        End Get
    End Property
End Class

Public Class Field
    ''' <summary>
    ''' Value is read-only here, unlike ADO's Field, whose Value can be assigned.
    ''' </summary>
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal value As Object)
        Me.Value = value
    End Sub
End Class
