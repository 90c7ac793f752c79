' Stand-in for SQL Server, for this machine's tests and example only: it speaks the part of TDS
' that System.Data.SqlClient uses for the module's calls, on 127.0.0.1, and runs the SQL on
' SQLite. Usage: SqlServer <port> <database file> [T-SQL script run first, batches split by GO]
Imports System.Net
Imports System.Net.Sockets

Module Programma
    Sub Main(ByVal args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim database As String = New SqliteConnectionStringBuilder With {.DataSource = args(1)}.ToString
        Using conne As New SqliteConnection(database)
            conne.Open()
            Dim sessione As New Sessione(conne)
            sessione.Esegui("CREATE TABLE IF NOT EXISTS Procedure_TSQL (Nome TEXT PRIMARY KEY COLLATE NOCASE, Corpo TEXT)", {})
            If args.Length > 2 Then
                For Each batch As String In Regex.Split(File.ReadAllText(args(2)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim <> "" Then sessione.Esegui(batch, {})
                Next
            End If
        End Using
        Dim ascolto As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        ascolto.Start()
        Console.WriteLine("In ascolto su 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = ascolto.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Servi(client, database))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>
    ''' One client connection, with its own SQLite connection, until the client closes it.
    ''' </summary>
    Private Sub Servi(ByVal client As TcpClient, ByVal database As String)
        Using conne As New SqliteConnection(database)
            conne.Open()
            Dim sessione As New Sessione(conne)
            Dim flusso As NetworkStream = client.GetStream()
            Try
                Do
                    Dim tipo As Byte
                    Dim dati As Byte() = LeggiMessaggio(flusso, tipo)
                    If dati Is Nothing Then Exit Do
                    Dim risposta As Byte() = sessione.Rispondi(tipo, dati)
                    If risposta IsNot Nothing Then Invia(flusso, risposta)
                Loop
            Catch ex As IOException
            End Try
            client.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the packets of one message up to the one marked end of message.
    ''' </summary>
    Private Function LeggiMessaggio(ByVal flusso As Stream, ByRef tipo As Byte) As Byte()
        Dim messaggio As New MemoryStream
        Do
            Dim intestazione(7) As Byte
            If flusso.ReadAtLeast(intestazione, 8, False) < 8 Then Return Nothing
            tipo = intestazione(0)
            Dim corpo(intestazione(2) * 256 + intestazione(3) - 9) As Byte
            flusso.ReadExactly(corpo)
            messaggio.Write(corpo)
            If (intestazione(1) And 1) = 1 Then Return messaggio.ToArray
        Loop
    End Function

    ''' <summary>
    ''' Sends a tabular response in packets of at most 4096 bytes, the size given at login.
    ''' </summary>
    Private Sub Invia(ByVal flusso As Stream, ByVal dati As Byte())
        Dim inizio As Integer = 0
        Dim numero As Byte = 1
        Do
            Dim parte As Integer = Math.Min(4088, dati.Length - inizio)
            Dim ultimo As Boolean = inizio + parte = dati.Length
            Dim lunghezza As Integer = parte + 8
            flusso.Write({4, CByte(If(ultimo, 1, 0)), CByte(lunghezza >> 8), CByte(lunghezza And 255), 0, 0, numero, 0})
            flusso.Write(dati, inizio, parte)
            inizio += parte
            numero = CByte((numero + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
    End Sub
End Module
