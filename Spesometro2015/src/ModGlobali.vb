Imports System.Configuration
Imports System.IO

''' <summary>
''' The program's globals and its start.
''' </summary>
Public Module ModGlobali

    ''' <summary>Connection to the program's database, opened by Main.</summary>
    Public Base As ADODB.Connection
    ''' <summary>Code of the current company.</summary>
    Public CodAnaAzienda As String
    ''' <summary>Key chosen in frmRicerca; "" when no choice was made.</summary>
    Public RisultatoRicerca As String
    Public RisultatoRicerca1 As String
    ''' <summary>Field buffer of the import, filled for one record at a time.</summary>
    Public Dato(26) As Object
    ''' <summary>True while the import adds rows, so that AggiungiRiga leaves the totals alone.</summary>
    Public InsRigoDaImportazione As Boolean

    ''' <summary>
    ''' Opens the database named in the settings, creating its tables when missing, sets the
    ''' company and runs the main window.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Base = New ADODB.Connection
        Base.ConnectionString = ConfigurationManager.AppSettings("Database")
        Base.Open()
        Base.Execute(File.ReadAllText(Path.Combine(My.Application.Info.DirectoryPath, "Spesometro2015.sql")))
        CodAnaAzienda = ConfigurationManager.AppSettings("CodAnaAzienda")
        Application.Run(frmModello)
    End Sub

    ''' <summary>Shows the current error (Err) in a message box with the given title.</summary>
    Public Sub GestioneERRORE(ByVal titolo As String)
        MsgBox("Errore " & Err.Number & ": " & Err.Description, MsgBoxStyle.Critical, titolo)
    End Sub

    ''' <summary>
    ''' Writes percorso\schema.ini for nomeFile as the text driver reads it: no header row,
    ''' fields delimited by ";", UTF-8 as the sample files, and numeroColonne text columns, so
    ''' that codes keep their leading zeros.
    ''' </summary>
    Public Sub CreateSchemaFile(ByVal percorso As String, ByVal nomeFile As String, ByVal numeroColonne As Integer)
        Using schema As New StreamWriter(percorso & "schema.ini", False)
            schema.WriteLine("[" & nomeFile & "]")
            schema.WriteLine("ColNameHeader=False")
            schema.WriteLine("Format=Delimited(;)")
            schema.WriteLine("CharacterSet=65001")
            For i As Integer = 1 To numeroColonne
                schema.WriteLine("Col" & i & "=F" & i & " Text")
            Next
        End Using
    End Sub

End Module
