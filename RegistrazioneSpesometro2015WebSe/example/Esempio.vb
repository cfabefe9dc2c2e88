''' <summary>
''' Calls the six operations of the activation service at the address given as argument and
''' prints what each Completed event hands over: the result, or the error.
''' </summary>
Module Esempio

    Private ReadOnly Ricevute As New Threading.CountdownEvent(6)

    Sub Main(ByVal args() As String)
        Dim servizio As New ServizioAttivazioni With {.Url = args(0)}
        Dim guid As String = System.Guid.NewGuid().ToString()
        AddHandler servizio.AttivaLicenzaCompleted, AddressOf Mostra
        AddHandler servizio.VerificaLicenzaCompleted, AddressOf Mostra
        AddHandler servizio.DisattivazioneLicenzaCompleted, AddressOf Mostra
        AddHandler servizio.PubblicaGUIDClienteCompleted, AddressOf Mostra
        AddHandler servizio.CodiceAttivazioneCompleted, AddressOf Mostra
        AddHandler servizio.RestituisciDatasetCompleted, AddressOf Mostra
        servizio.AttivaLicenzaAsync(guid, "CODICE-DI-PROVA", "AttivaLicenza")
        servizio.VerificaLicenzaAsync(guid, "VerificaLicenza")
        servizio.DisattivazioneLicenzaAsync(guid, "DisattivazioneLicenza")
        servizio.PubblicaGUIDClienteAsync(guid, "PubblicaGUIDCliente")
        servizio.CodiceAttivazioneAsync(guid, "CodiceAttivazione")
        servizio.RestituisciDatasetAsync(guid, "RestituisciDataset")
        Ricevute.Wait()
    End Sub

    ' Late bound, so one handler serves the six EventArgs types; reading Result rethrows the
    ' service's error, which is printed instead.
    Private Sub Mostra(ByVal sender As Object, ByVal e As Object)
        If e.Error Is Nothing Then
            Console.WriteLine(e.UserState & ": """ & CStr(e.Result) & """")
        Else
            Console.WriteLine(e.UserState & ": errore: " & e.Error.Message)
        End If
        Ricevute.Signal()
    End Sub

End Module
