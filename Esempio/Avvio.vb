''' <summary>
''' Does the host program's part for fConfSinottici. Arguments: connection string, folder of the
''' synoptics' images, the user's groups separated by ";", and optionally a language file.
''' </summary>
Module Avvio
    Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Dim utente As New GestioneUtenti.cUtente
        utente.Gruppi.AddRange(args(2).Split(";"c))
        Dim form As New Modulo_Sinottici.fConfSinottici
        form.ConnectionString = args(0)
        form.Utente = utente
        form.SaveDirectory = args(1)
        If args.Length > 3 Then form.UpdateLanguage(New ClassiBase.cLanguage(args(3)))
        form.Show()
        form.CaricaDati()
        Application.Run(form)
    End Sub
End Module
