' Configuration window for the list of synoptic screens, built on fCollPlus, with the work
' delegated to a fConfSinotticiClass instance. Each toolbar action runs the base handler first and
' then the same action on Contenuto. The user, save directory, connection string and data loading
' are passed straight through. State flags are read back from Contenuto, and on Load the grid and
' status label are handed to it.
Imports ClassiBase
Imports System.ComponentModel
Public Class fConfSinottici
    Inherits fCollPlus

    'VARIABILI CHE OCCORRONO PER ANDARE ALLA GESTIONE DI
    'TUTTE LE FUNZIONI GESTITE NELLA CLASSE
    Private WithEvents Contenuto As New fConfSinotticiClass

    Public Property Utente() As GestioneUtenti.cUtente
        Get
            Return Contenuto.Utente
        End Get
        Set(ByVal value As GestioneUtenti.cUtente)
            Contenuto.Utente = value
        End Set
    End Property


    Public Property SaveDirectory() As String
        Get
            Return Contenuto.SaveDirectory
        End Get
        Set(ByVal value As String)
            Contenuto.SaveDirectory = value
        End Set
    End Property

    Protected Overrides Sub CustomConnectionString(ByVal Str As String)
        Contenuto.ConnectionString = Str
    End Sub


    ''' <summary>
    ''' Reading returns Contenuto's flag, while writing stores the value only in the base form.
    ''' </summary>
    Public Overrides Property ExitSalva() As Boolean
        Get
            Return Contenuto.ExitSalva
        End Get
        Set(ByVal value As Boolean)
            MyBase.ExitSalva = value
        End Set
    End Property

    ''' <summary>
    ''' Same split as ExitSalva: the value is read from Contenuto and written to the base form.
    ''' </summary>
    Public Overrides Property Applica() As Boolean
        Get
            Return Contenuto.Applica
        End Get
        Protected Set(ByVal value As Boolean)
            MyBase.Applica = value
        End Set
    End Property

    Public Overrides ReadOnly Property Modificato() As Boolean
        Get
            Return Contenuto.Modificato
        End Get
    End Property

    'EVENTI CHE SI RIFERISCONO ALL'INTERO FORM
    Private Sub fConfSinottici_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'OCCORRE PER GESTIRE LA CHIUSURA DELLE 
        'FINESTRE MODELESS 
        Contenuto.BaseFormClosing(e)
    End Sub

    Private Sub fConfSinottici_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Contenuto has no grid or status label until this handler runs.
        Contenuto.Dgw = dgwSinottici
        Contenuto.StatusLabel = StatusLabel()
    End Sub
    'EVENTI DEL DEL TOOLBAR O DEL RELATIVO MENU
    Protected Overrides Sub Nuovo(ByVal e As System.EventArgs)
        MyBase.Nuovo(e)
        Contenuto.Nuovo(e)
    End Sub

    Protected Overrides Sub Modifica(ByVal e As System.EventArgs)
        MyBase.Modifica(e)
        Contenuto.Modifica(e)
    End Sub

    Protected Overrides Sub Copia(ByVal e As System.EventArgs)
        MyBase.Copia(e)
        Contenuto.Copia(e)
    End Sub

    Protected Overrides Sub Elimina(ByVal e As System.EventArgs)
        MyBase.Elimina(e)
        Contenuto.Elimina(e)
    End Sub

    Protected Overrides Sub Salva(ByVal e As System.EventArgs)
        MyBase.Salva(e)
        Contenuto.Salva(e)
    End Sub

    Public Overrides Function CaricaDati() As Boolean
        Return Contenuto.CaricaDati()
    End Function

    ''' <summary>
    ''' Forwards Contenuto's UserActive event to the base form's OnUserActive.
    ''' </summary>
    Private Sub Contenuto_UserActive() Handles Contenuto.UserActive
        OnUserActive()
    End Sub

    Public Overrides Sub UpdateLanguage(ByVal Lang As ClassiBase.cLanguage)
        ' The form's own texts change only when the fConfSinottici section is found, but the base
        ' form and Contenuto are updated either way. The loop reads the keys dgwSinotticiCol1 and
        ' dgwSinotticiCol2 for the first two columns, so the grid needs at least two columns.
        If Lang.SetSection("fConfSinottici") = True Then
            Me.Text = Lang.CercaVoce("Title", Me.Text)
            Me.BaseMenuItem.Text = Lang.CercaVoce("Menu", Me.BaseMenuItem.Text)
            For i As Integer = 0 To 1
                Me.dgwSinottici.Columns(i).HeaderText = Lang.CercaVoce("dgwSinotticiCol" & i + 1, Me.dgwSinottici.Columns(i).HeaderText)
            Next
        End If
        MyBase.UpdateLanguage(Lang)
        Contenuto.UpdateLanguage(Lang)
    End Sub
End Class
