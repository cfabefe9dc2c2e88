' Stand-in for the licence-activation server (not the real service): it answers the six SOAP
' operations of ServizioAttivazioni on 127.0.0.1 at the port it is given, and always refuses.
' The Boolean operations answer False, CodiceAttivazione an empty code, and RestituisciDataset
' a SOAP fault.
Public Module Server

    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Servizio As XNamespace = "http://tempuri.org/"

    ''' <summary>
    ''' Usage: ServizioAttivazioni.exe port. Serves until the process is ended.
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        Ascolta(CInt(args(0)))
        Console.WriteLine("Servizio attivazioni (stand-in) su http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on 127.0.0.1:porta on a background thread and returns the listener.
    ''' </summary>
    Public Function Ascolta(ByVal porta As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & porta & "/")
        listener.Start()
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              While True
                                                  Rispondi(listener.GetContext())
                                              End While
                                          Catch ex As HttpListenerException
                                              ' The listener was closed.
                                          End Try
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Sub Rispondi(ByVal contesto As HttpListenerContext)
        Dim richiesta As XDocument = XDocument.Load(contesto.Request.InputStream)
        Dim operazione As String = richiesta.Root.Element(Soap + "Body").Elements().First().Name.LocalName
        Dim corpo As XElement
        Select Case operazione
            Case "AttivaLicenza", "VerificaLicenza", "DisattivazioneLicenza", "PubblicaGUIDCliente"
                corpo = New XElement(Servizio + (operazione & "Response"), New XElement(Servizio + (operazione & "Result"), "false"))
            Case "CodiceAttivazione"
                corpo = New XElement(Servizio + (operazione & "Response"), New XElement(Servizio + (operazione & "Result"), ""))
            Case Else
                contesto.Response.StatusCode = 500
                corpo = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Server"),
                                     New XElement("faultstring", "Licenza non riconosciuta: " & operazione & " rifiutata."),
                                     New XElement("detail"))
        End Select
        Dim risposta As New XDocument(New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
                                                   New XElement(Soap + "Body", corpo)))
        Dim dati() As Byte = Text.Encoding.UTF8.GetBytes(risposta.ToString(SaveOptions.DisableFormatting))
        contesto.Response.ContentType = "text/xml; charset=utf-8"
        contesto.Response.ContentLength64 = dati.Length
        contesto.Response.OutputStream.Write(dati, 0, dati.Length)
        contesto.Response.Close()
    End Sub

End Module
