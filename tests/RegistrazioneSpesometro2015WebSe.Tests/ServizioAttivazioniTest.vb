''' <summary>
''' The client as a caller uses it, against the licence server's stand-in on a free local port.
''' </summary>
Public Class ServizioAttivazioniTest
    Implements IDisposable

    Private ReadOnly Server As Net.HttpListener
    Private ReadOnly Servizio As New ServizioAttivazioni

    Public Sub New()
        Dim libera As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        libera.Start()
        Dim porta As Integer = CType(libera.LocalEndpoint, Net.IPEndPoint).Port
        libera.Stop()
        Server = ServerAttivazioni.Server.Ascolta(porta)
        Servizio.Url = "http://127.0.0.1:" & porta & "/"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
    End Sub

    <Fact>
    Public Sub VerificaLicenzaCompleted_ConsegnaLaRispostaDelServizio()
        ' The completed event may be raised on another thread, so the handler hands its arguments
        ' over through a blocking collection. TryTake waits up to 30 seconds for them.
        Dim ricevuti As New Concurrent.BlockingCollection(Of VerificaLicenzaCompletedEventArgs)
        AddHandler Servizio.VerificaLicenzaCompleted, Sub(sender, e) ricevuti.Add(e)

        Servizio.VerificaLicenzaAsync("GUID-1", "stato")

        Dim risposta As VerificaLicenzaCompletedEventArgs = Nothing
        Assert.True(ricevuti.TryTake(risposta, 30000))
        Assert.Null(risposta.Error)
        Assert.Equal("stato", risposta.UserState)
        Assert.False(risposta.Result)
    End Sub

    <Fact>
    Public Sub RestituisciDatasetCompleted_RifiutoDelServizio_ArrivaComeErrore()
        Dim ricevuti As New Concurrent.BlockingCollection(Of RestituisciDatasetCompletedEventArgs)
        AddHandler Servizio.RestituisciDatasetCompleted, Sub(sender, e) ricevuti.Add(e)

        Servizio.RestituisciDatasetAsync("GUID-1")

        Dim risposta As RestituisciDatasetCompletedEventArgs = Nothing
        Assert.True(ricevuti.TryTake(risposta, 30000))
        Assert.IsType(Of Web.Services.Protocols.SoapException)(risposta.Error)
        Assert.Throws(Of Reflection.TargetInvocationException)(Function() risposta.Result)
    End Sub

End Class
