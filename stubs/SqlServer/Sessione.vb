' Part of the SQL Server stand-in: one client's session, on its own SQLite connection.
Imports System.Globalization

Public Class Sessione
    Private ReadOnly mConn As SqliteConnection
    Private mTrans As SqliteTransaction
    Private mNumeroTrans As Long

    Public Class Risultato
        Public Nomi As New List(Of String)
        Public Tipi As New List(Of String)
        Public Righe As New List(Of Object())
    End Class

    Public Sub New(ByVal conne As SqliteConnection)
        mConn = conne
    End Sub

    ''' <summary>
    ''' Runs T-SQL on SQLite: CREATE PROCEDURE is kept in Procedure_TSQL, and "(max)" is dropped
    ''' from type names. Returns the result sets; toccate is the count of rows changed.
    ''' </summary>
    Public Function Esegui(ByVal sql As String, ByVal parametri As IEnumerable(Of SqliteParameter), Optional ByRef toccate As Integer = 0) As List(Of Risultato)
        Dim proc As Match = Regex.Match(sql, "^\s*CREATE\s+PROC(?:EDURE)?\s+(\S+).*?\bAS\b(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If proc.Success Then
            sql = "INSERT OR REPLACE INTO Procedure_TSQL (Nome, Corpo) VALUES (@Nome, @Corpo)"
            parametri = {New SqliteParameter("@Nome", NomeProcedura(proc.Groups(1).Value)), New SqliteParameter("@Corpo", proc.Groups(2).Value)}
        End If
        Dim ris As New List(Of Risultato)
        Using comm As New SqliteCommand(Regex.Replace(sql, "\(\s*max\s*\)", "", RegexOptions.IgnoreCase), mConn, mTrans)
            comm.Parameters.AddRange(parametri)
            Using rd As SqliteDataReader = comm.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then
                        Dim r As New Risultato
                        Dim riga As Boolean = rd.Read()
                        For i As Integer = 0 To rd.FieldCount - 1
                            r.Nomi.Add(rd.GetName(i))
                            Try
                                r.Tipi.Add(Codice(rd.GetDataTypeName(i)))
                            Catch ex As InvalidOperationException
                                r.Tipi.Add("S")
                            End Try
                        Next
                        While riga
                            Dim valori(rd.FieldCount - 1) As Object
                            rd.GetValues(valori)
                            r.Righe.Add(valori)
                            riga = rd.Read()
                        End While
                        ris.Add(r)
                    End If
                Loop While rd.NextResult()
                toccate = rd.RecordsAffected
            End Using
        End Using
        Return ris
    End Function

    Private Shared Function NomeProcedura(ByVal nome As String) As String
        Return nome.Substring(nome.LastIndexOf(".") + 1).Trim("["c, "]"c)
    End Function

    ''' <summary>
    ''' The TDS type of a declared column type: I4, I8, BIT, F, BIN or S (text).
    ''' </summary>
    Private Shared Function Codice(ByVal tipo As String) As String
        tipo = tipo.ToLowerInvariant
        If tipo = "bit" Then Return "BIT"
        If tipo = "bigint" OrElse tipo = "integer" Then Return "I8"
        If tipo.Contains("int") Then Return "I4"
        If tipo.Contains("float") OrElse tipo.Contains("real") OrElse tipo.Contains("double") Then Return "F"
        If tipo.Contains("binary") OrElse tipo.Contains("blob") OrElse tipo = "image" Then Return "BIN"
        Return "S"
    End Function

    ''' <summary>
    ''' The response to one client message; Nothing when none is due.
    ''' </summary>
    Public Function Rispondi(ByVal tipo As Byte, ByVal dati As Byte()) As Byte()
        Dim w As New Scrittore
        Dim r As New Lettore(dati)
        Select Case tipo
            Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
                w.B(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF)
                w.B(15, 0, 7, &HD0, 0, 0, 2, 0, 0)
            Case &H10 ' LOGIN7, accepted for any user
                Dim e As New Scrittore
                e.B(1) : e.BVarchar("Sinottici") : e.BVarchar("master")
                w.Token(&HE3, e)
                e = New Scrittore
                e.B(7, 5) : e.B(Scrittore.Collazione) : e.B(0)
                w.Token(&HE3, e)
                e = New Scrittore
                e.B(1, &H74, 0, 0, 4) : e.BVarchar("SqlServer") : e.B(15, 0, 7, &HD0)
                w.Token(&HAD, e)
                e = New Scrittore
                e.B(4) : e.BVarchar("4096") : e.BVarchar("4096")
                w.Token(&HE3, e)
                w.Done(&HFD, 0, 0)
            Case 1 ' SQL batch
                r.SaltaIntestazioni()
                Risultati(w, r.Testo((dati.Length - r.Pos) \ 2), {}, False)
            Case 3 ' RPC
                Rpc(w, r)
            Case &HE ' transaction manager request
                Transazione(w, r)
            Case 6 ' attention
                w.Done(&HFD, &H20, 0)
            Case Else
                Return Nothing
        End Select
        Return w.ToArray
    End Function

    ''' <summary>
    ''' sp_executesql (procedure ID 10: statement, declarations, then the values) or a procedure
    ''' of Procedure_TSQL by name, its body run with the call's parameters.
    ''' </summary>
    Private Sub Rpc(ByVal w As Scrittore, ByVal r As Lettore)
        r.SaltaIntestazioni()
        Dim lunghezza As Integer = r.U16()
        Dim nome As String = Nothing
        If lunghezza = &HFFFF Then r.U16() Else nome = NomeProcedura(r.Testo(lunghezza))
        r.U16()
        Dim parametri As New List(Of SqliteParameter)
        While Not r.Fine
            Dim nomeParametro As String = r.Testo(r.Byte1())
            r.Byte1()
            parametri.Add(New SqliteParameter(nomeParametro, r.Valore()))
        End While
        If nome Is Nothing Then
            Risultati(w, parametri(0).Value.ToString, parametri.Skip(2), True)
            Return
        End If
        Dim corpo As List(Of Risultato) = Esegui("SELECT Corpo FROM Procedure_TSQL WHERE Nome = @Nome", {New SqliteParameter("@Nome", nome)})
        If corpo(0).Righe.Count = 0 Then
            Errore(w, "Could not find stored procedure '" & nome & "'.")
            w.Done(&HFE, 2, 0)
        Else
            Risultati(w, corpo(0).Righe(0)(0).ToString, parametri, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs the SQL and writes its result sets, then DONE, or for an RPC DONEINPROC, RETURNSTATUS
    ''' and DONEPROC; a failure is written as an ERROR token.
    ''' </summary>
    Private Sub Risultati(ByVal w As Scrittore, ByVal sql As String, ByVal parametri As IEnumerable(Of SqliteParameter), ByVal rpc As Boolean)
        Dim fine As Byte = If(rpc, CByte(&HFE), CByte(&HFD))
        Dim insiemi As List(Of Risultato)
        Dim toccate As Integer
        Try
            insiemi = Esegui(sql, parametri, toccate)
        Catch ex As Exception
            Errore(w, ex.Message)
            w.Done(fine, 2, 0)
            Return
        End Try
        For Each r As Risultato In insiemi
            ScriviRisultato(w, r)
            w.Done(If(rpc, CByte(&HFF), CByte(&HFD)), &H11, r.Righe.Count)
        Next
        If rpc Then
            w.Done(&HFF, &H10, toccate)
            w.B(&H79) : w.U32(0)
            w.Done(&HFE, 0, 0)
        Else
            w.Done(&HFD, &H10, toccate)
        End If
    End Sub

    ''' <summary>
    ''' COLMETADATA and the ROW tokens: integers, bits and floats as nullable fixed types, text
    ''' as nvarchar(max) and binary as varbinary(max).
    ''' </summary>
    Private Shared Sub ScriviRisultato(ByVal w As Scrittore, ByVal r As Risultato)
        w.B(&H81) : w.U16(r.Nomi.Count)
        For i As Integer = 0 To r.Nomi.Count - 1
            w.U32(0) : w.U16(1)
            Select Case r.Tipi(i)
                Case "I4" : w.B(&H26, 4)
                Case "I8" : w.B(&H26, 8)
                Case "BIT" : w.B(&H68, 1)
                Case "F" : w.B(&H6D, 8)
                Case "BIN" : w.B(&HA5) : w.U16(&HFFFF)
                Case Else : w.B(&HE7) : w.U16(&HFFFF) : w.B(Scrittore.Collazione)
            End Select
            w.BVarchar(r.Nomi(i))
        Next
        For Each riga As Object() In r.Righe
            w.B(&HD1)
            For i As Integer = 0 To riga.Length - 1
                Dim v As Object = riga(i)
                Dim nullo As Boolean = IsDBNull(v)
                Select Case r.Tipi(i)
                    Case "I4" : If nullo Then w.B(0) Else w.B(4) : w.B(BitConverter.GetBytes(Convert.ToInt32(v)))
                    Case "I8" : If nullo Then w.B(0) Else w.B(8) : w.B(BitConverter.GetBytes(Convert.ToInt64(v)))
                    Case "BIT" : If nullo Then w.B(0) Else w.B(1, CByte(If(Convert.ToBoolean(v), 1, 0)))
                    Case "F" : If nullo Then w.B(0) Else w.B(8) : w.B(BitConverter.GetBytes(Convert.ToDouble(v)))
                    Case "BIN" : w.Plp(If(nullo, Nothing, If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.UTF8.GetBytes(v.ToString))))
                    Case Else : w.Plp(If(nullo, Nothing, Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))))
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Begin (5), commit (7) and rollback (8), on a SQLite transaction, answered with the
    ''' ENVCHANGE that carries the transaction's number.
    ''' </summary>
    Private Sub Transazione(ByVal w As Scrittore, ByVal r As Lettore)
        r.SaltaIntestazioni()
        Dim richiesta As Integer = r.U16()
        Dim e As New Scrittore
        Try
            If richiesta = 5 Then
                mTrans = mConn.BeginTransaction()
                mNumeroTrans += 1
                e.B(8, 8) : e.B(BitConverter.GetBytes(mNumeroTrans)) : e.B(0)
            Else
                If richiesta = 7 Then mTrans.Commit() Else mTrans.Rollback()
                mTrans.Dispose()
                mTrans = Nothing
                e.B(CByte(If(richiesta = 7, 9, 10)), 0, 8) : e.B(BitConverter.GetBytes(mNumeroTrans))
            End If
        Catch ex As Exception
            Errore(w, ex.Message)
            w.Done(&HFD, 2, 0)
            Return
        End Try
        w.Token(&HE3, e)
        w.Done(&HFD, 0, 0)
    End Sub

    ''' <summary>
    ''' ERROR token of class 16, so that the client raises SqlException with this message.
    ''' </summary>
    Private Shared Sub Errore(ByVal w As Scrittore, ByVal messaggio As String)
        Dim e As New Scrittore
        e.U32(50000) : e.B(1, 16) : e.UsVarchar(messaggio) : e.BVarchar("SqlServer") : e.BVarchar("") : e.U32(1)
        w.Token(&HAA, e)
    End Sub
End Class
