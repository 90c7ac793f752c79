Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Modulo_Sinottici

''' <summary>
''' Starts the SQL Server stand-in once for all tests, on a free port with a new database and the
''' schema.
''' </summary>
Public Class Ambiente
    Implements IDisposable

    Public Shared ConnStr As String
    ''' <summary>
    ''' Groups A and B; input P1 and output U1 in A, input P2 and output U2 in B.
    ''' </summary>
    Public Const Dati As String = "DELETE FROM ConfSinottici; DELETE FROM LabelSinottici; DELETE FROM Ingressi; DELETE FROM Uscite; DELETE FROM Gruppi;" &
        "INSERT INTO Gruppi VALUES ('A'), ('B'); INSERT INTO Ingressi VALUES ('P1', 'A'), ('P2', 'B'); INSERT INTO Uscite VALUES ('U1', 'A'), ('U2', 'B')"
    Private mServer As Process

    Public Sub New()
        Dim radice As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(radice, "ModuloSinottici.sln"))
            radice = Path.GetDirectoryName(radice.TrimEnd("/"c))
        End While
        Dim ascolto As New TcpListener(IPAddress.Loopback, 0)
        ascolto.Start()
        Dim porta As Integer = CType(ascolto.LocalEndpoint, IPEndPoint).Port
        ascolto.Stop()
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}"" ""{3}""", Path.Combine(radice, "stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll"),
            porta, Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".db"), Path.Combine(radice, "db/schema.sql")))
        info.UseShellExecute = False
        mServer = Process.Start(info)
        ConnStr = "Data Source=127.0.0.1," & porta & ";User ID=sa;Password=x"
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", porta)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mServer.Kill()
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
    End Sub

    Public Shared Sub Esegui(ByVal sql As String)
        Using conne As New SqlConnection(ConnStr)
            conne.Open()
            Call New SqlCommand(sql, conne).ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function Carica() As cListaSinottici
        Dim lista As New cListaSinottici With {.ConnectionString = ConnStr}
        Assert.True(lista.CaricaDati(), lista.ExMessage)
        Return lista
    End Function

    ''' <summary>
    ''' A synoptic with one non-constant label for each input given.
    ''' </summary>
    Public Shared Function Sinottico(ByVal nome As String, ParamArray ByVal ingressi As String()) As cSinottico
        Dim s As New cSinottico With {.Descrizione = nome, .Immagine = nome & ".png"}
        For Each id As String In ingressi
            s.Controls.Add(New cLabelProperties With {.Name = "L" & id, .IsConstant = False, .VariableID = id})
        Next
        Return s
    End Function

    Public Shared Sub Salva(ParamArray ByVal sinottici As cSinottico())
        Dim lista As New cListaSinottici With {.ConnectionString = ConnStr}
        For Each s As cSinottico In sinottici
            lista.Tipi.Add(s.Key, s)
        Next
        Assert.True(lista.SalvaDati(), lista.ExMessage)
    End Sub

    ''' <summary>
    ''' Calls a control's protected On... method, as the window system does for a user's action.
    ''' </summary>
    Public Shared Sub Evento(ByVal c As Object, ByVal nome As String, ByVal e As EventArgs)
        c.GetType.GetMethod("On" & nome, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(c, {e})
    End Sub

    Public Shared Sub Mouse(ByVal c As Control, ByVal nome As String, ByVal x As Integer, ByVal y As Integer)
        Evento(c, nome, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ''' <summary>
    ''' Clicks the toolbar item of that text.
    ''' </summary>
    Public Shared Sub Premi(ByVal f As Control, ByVal testo As String)
        f.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = testo).PerformClick()
    End Sub

    ''' <summary>
    ''' A new folder each run: Mono's file dialog can hang when it is closed while it makes the
    ''' thumbnails of the images it lists.
    ''' </summary>
    Public Shared Cartella As String = Path.Combine(Path.GetTempPath, "immagini_sinottici" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' fConfSinottici as the host opens it, for a user of group A.
    ''' </summary>
    Public Shared Function ApriForm() As fConfSinottici
        Directory.CreateDirectory(Cartella)
        Dim f As New fConfSinottici With {.ConnectionString = ConnStr, .SaveDirectory = Cartella}
        f.Utente = New GestioneUtenti.cUtente
        f.Utente.Gruppi.Add("A")
        f.Show()
        Assert.True(f.CaricaDati())
        Return f
    End Function

    Public Shared Function Righe(ByVal f As Form) As IEnumerable(Of DataGridViewRow)
        Return Trova(Of DataGridView)(f, "dgwSinottici").Rows.Cast(Of DataGridViewRow)
    End Function

    Public Shared Sub Seleziona(ByVal f As Form, ByVal nome As String)
        Trova(Of DataGridView)(f, "dgwSinottici").CurrentCell = Righe(f).First(Function(r) CStr(r.Cells(0).Value) = nome).Cells(0)
    End Sub

    Public Shared Function Tutti(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Tutti(x)))
    End Function

    Public Shared Function Trova(Of T As Control)(ByVal f As Control, ByVal nome As String) As T
        Return CType(f.Controls.Find(nome, True)(0), T)
    End Function
End Class

<CollectionDefinition("Db")> _
Public Class DbCollection
    Implements ICollectionFixture(Of Ambiente)
End Class

''' <summary>
''' A user who answers the modal windows as they open, in order: each answer runs on its window
''' after the window has come up. A message box's text is kept in Messaggi.
''' </summary>
Public Class Operatore
    Public Messaggi As New List(Of String)
    Private mRisposte As New Queue(Of Action(Of Form))
    Private mViste As New List(Of Form)
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Private Shared mAttivo As Operatore

    ''' <summary>
    ''' Takes over from the user before; a window beyond the answers given is closed.
    ''' </summary>
    Public Sub New(ParamArray ByVal risposte As Action(Of Form)())
        For Each r As Action(Of Form) In risposte
            mRisposte.Enqueue(r)
        Next
        If mAttivo IsNot Nothing Then mAttivo.mTimer.Stop()
        mAttivo = Me
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each f As Form In Application.OpenForms
            If f.Modal AndAlso f.IsHandleCreated AndAlso Not mViste.Contains(f) Then
                mViste.Add(f)
                Dim testo As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If testo IsNot Nothing Then Messaggi.Add(CStr(testo.GetValue(f)))
                Dim risposta As Action(Of Form) = If(mRisposte.Count > 0, mRisposte.Dequeue(), Sub(x) x.Close())
                f.BeginInvoke(risposta, f)
                Exit For
            End If
        Next
    End Sub

    Public Shared Function Clic(ByVal testo As String) As Action(Of Form)
        Return Sub(f) Ambiente.Tutti(f).OfType(Of Button).First(Function(b) b.Text = testo).PerformClick()
    End Function

    ''' <summary>
    ''' Types a path into the file dialog and opens it.
    ''' </summary>
    Public Shared Function ApriFile(ByVal percorso As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = percorso
                   Clic("Open")(f)
               End Sub
    End Function
End Class
