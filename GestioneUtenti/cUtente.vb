''' <summary>
''' The logged-in user, with the names of the groups he belongs to.
''' </summary>
Public Class cUtente
    Private mGruppi As New List(Of String)

    Public Property Gruppi() As List(Of String)
        Get
            Return mGruppi
        End Get
        Set(ByVal value As List(Of String))
            mGruppi = value
        End Set
    End Property

    ''' <summary>
    ''' True when the user belongs to at least one of iGruppi.
    ''' </summary>
    Public Function AppartieneForza(ByVal iGruppi As List(Of String)) As Boolean
        Return iGruppi.Any(Function(g) mGruppi.Contains(g))
    End Function
End Class
