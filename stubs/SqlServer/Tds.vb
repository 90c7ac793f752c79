' Part of the SQL Server stand-in: reading and writing the data types of TDS.

''' <summary>
''' Writes the tokens of a tabular response.
''' </summary>
Public Class Scrittore
    Public ReadOnly Flusso As New MemoryStream
    Private ReadOnly mW As New BinaryWriter(Flusso, Encoding.Unicode)
    ''' <summary>
    ''' Latin1_General_CI_AS: LCID 1033, sort id 52, which is code page 1252.
    ''' </summary>
    Public Shared ReadOnly Collazione As Byte() = {9, 4, &HD0, 0, &H34}

    Public Sub B(ParamArray ByVal valori As Byte())
        mW.Write(valori)
    End Sub

    Public Sub U16(ByVal valore As Integer)
        mW.Write(CUShort(valore))
    End Sub

    Public Sub U32(ByVal valore As Long)
        mW.Write(CUInt(valore))
    End Sub

    Public Sub U64(ByVal valore As ULong)
        mW.Write(valore)
    End Sub

    Public Sub BVarchar(ByVal testo As String)
        B(CByte(testo.Length))
        mW.Write(Encoding.Unicode.GetBytes(testo))
    End Sub

    Public Sub UsVarchar(ByVal testo As String)
        U16(testo.Length)
        mW.Write(Encoding.Unicode.GetBytes(testo))
    End Sub

    ''' <summary>
    ''' A token whose first field is the length of corpo, in two bytes.
    ''' </summary>
    Public Sub Token(ByVal tipo As Byte, ByVal corpo As Scrittore)
        Dim dati As Byte() = corpo.ToArray
        B(tipo)
        U16(dati.Length)
        B(dati)
    End Sub

    ''' <summary>
    ''' DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).
    ''' </summary>
    Public Sub Done(ByVal token As Byte, ByVal stato As Integer, ByVal righe As Long)
        B(token)
        U16(stato)
        U16(0)
        U64(CULng(Math.Max(righe, 0)))
    End Sub

    ''' <summary>
    ''' A value as a PLP stream: total length, one chunk, terminator; Nothing is PLP null.
    ''' </summary>
    Public Sub Plp(ByVal dati As Byte())
        If dati Is Nothing Then
            U64(ULong.MaxValue)
            Return
        End If
        U64(CULng(dati.Length))
        If dati.Length > 0 Then
            U32(dati.Length)
            B(dati)
        End If
        U32(0)
    End Sub

    Public Function ToArray() As Byte()
        mW.Flush()
        Return Flusso.ToArray
    End Function
End Class

''' <summary>
''' Reads the fields of a client message, from the start.
''' </summary>
Public Class Lettore
    Private ReadOnly mDati As Byte()
    Public Pos As Integer

    Public Sub New(ByVal dati As Byte())
        mDati = dati
    End Sub

    Public ReadOnly Property Fine() As Boolean
        Get
            Return Pos >= mDati.Length
        End Get
    End Property

    Public Function Byte1() As Byte
        Pos += 1
        Return mDati(Pos - 1)
    End Function

    Public Function Bytes(ByVal n As Integer) As Byte()
        Dim ris(n - 1) As Byte
        Array.Copy(mDati, Pos, ris, 0, n)
        Pos += n
        Return ris
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(mDati, Pos - 2)
    End Function

    Public Function U32() As Long
        Pos += 4
        Return BitConverter.ToUInt32(mDati, Pos - 4)
    End Function

    Public Function Testo(ByVal caratteri As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(caratteri * 2))
    End Function

    ''' <summary>
    ''' Skips ALL_HEADERS, whose first field is its whole length.
    ''' </summary>
    Public Sub SaltaIntestazioni()
        Pos += CInt(BitConverter.ToUInt32(mDati, Pos))
    End Sub

    ''' <summary>
    ''' A value of the types that SqlClient sends as RPC parameters; DBNull for null.
    ''' </summary>
    Public Function Valore() As Object
        Dim tipo As Byte = Byte1()
        Select Case tipo
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                Byte1()
                Dim n As Integer = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim v As Byte() = Bytes(n)
                If tipo = &H68 Then Return v(0) <> 0
                If tipo = &H6D Then Return If(n = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
                Select Case n
                    Case 1 : Return CLng(v(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(v, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(v, 0))
                    Case Else : Return BitConverter.ToInt64(v, 0)
                End Select
            Case &HA7, &HAF, &HE7, &HEF ' varchar, char, nvarchar, nchar
                Dim massimo As Integer = U16()
                Bytes(5)
                Dim v As Byte() = Variabile(massimo)
                If v Is Nothing Then Return DBNull.Value
                Return If(tipo >= &HE7, Encoding.Unicode.GetString(v), Encoding.GetEncoding(1252).GetString(v))
            Case &HA5, &HAD ' varbinary, binary
                Dim v As Byte() = Variabile(U16())
                If v Is Nothing Then Return DBNull.Value
                Return v
            Case Else
                Throw New NotSupportedException("Tipo di parametro non gestito: " & tipo)
        End Select
    End Function

    ''' <summary>
    ''' A value of variable length: PLP chunks when the type's maximum is &amp;HFFFF, else a
    ''' length in two bytes; Nothing for null.
    ''' </summary>
    Private Function Variabile(ByVal massimo As Integer) As Byte()
        If massimo <> &HFFFF Then
            Dim n As Integer = U16()
            Return If(n = &HFFFF, Nothing, Bytes(n))
        End If
        If BitConverter.ToUInt64(mDati, Pos) = ULong.MaxValue Then
            Pos += 8
            Return Nothing
        End If
        Pos += 8
        Dim ris As New MemoryStream
        Do
            Dim n As Integer = CInt(U32())
            If n = 0 Then Return ris.ToArray
            ris.Write(Bytes(n))
        Loop
    End Function
End Class
