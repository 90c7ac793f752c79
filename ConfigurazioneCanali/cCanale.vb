Imports ClassiBase

''' <summary>
''' An input or an output of the plant: its ID and the names of the groups it belongs to.
''' </summary>
<Serializable()> _
Public MustInherit Class cCanale
    Implements IMyCollObj(Of String)

    Private mID As String = ""
    Private mGruppi As New List(Of String)

    Public Property ID() As String
        Get
            Return mID
        End Get
        Set(ByVal value As String)
            mID = value
        End Set
    End Property

    Public Property Gruppi() As List(Of String)
        Get
            Return mGruppi
        End Get
        Set(ByVal value As List(Of String))
            mGruppi = value
        End Set
    End Property

    Public ReadOnly Property Key() As String Implements IMyCollObj(Of String).Key
        Get
            Return mID
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CloneObject(Me)
    End Function
End Class

<Serializable()> _
Public Class cIngresso
    Inherits cCanale
End Class

''' <summary>
''' The input as the viewer of the synoptics reads it, from cListaIngressi.
''' </summary>
<Serializable()> _
Public Class cMainIngresso
    Inherits cIngresso
End Class

<Serializable()> _
Public Class cUscita
    Inherits cCanale
End Class

''' <summary>
''' Loads a table of channels: column Prefisso_ID is the ID, Prefisso_Gruppi the groups
''' separated by ";".
''' </summary>
Public MustInherit Class cListaCanali(Of T As {cCanale, New})
    Inherits cMyTableCollPlus(Of T, String)

    Private mPrefisso As String

    Protected Sub New(ByVal iTabella As String, ByVal iPrefisso As String)
        mPrefisso = iPrefisso
        SelectQuery = "SELECT * FROM " & iTabella & " ORDER BY " & iPrefisso & "_ID"
    End Sub

    Protected Overrides Sub RiempiCampi(ByVal p As T, ByVal myRow As DataRow)
        p.ID = myRow(mPrefisso & "_ID").ToString.Trim
        For Each gruppo As String In myRow(mPrefisso & "_Gruppi").ToString.Split(";"c)
            If gruppo.Trim <> "" Then p.Gruppi.Add(gruppo.Trim)
        Next
    End Sub
End Class

Public Class cConfCanali
    Inherits cListaCanali(Of cIngresso)

    Public Sub New()
        MyBase.New("Ingressi", "IN")
    End Sub
End Class

Public Class cListaIngressi
    Inherits cListaCanali(Of cMainIngresso)

    Public Sub New()
        MyBase.New("Ingressi", "IN")
    End Sub
End Class

Public Class cConfUscite
    Inherits cListaCanali(Of cUscita)

    Public Sub New()
        MyBase.New("Uscite", "US")
    End Sub
End Class
