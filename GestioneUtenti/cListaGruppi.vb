Imports System.Data.SqlClient

''' <summary>
''' The groups of users: while the table Gruppi is empty, nothing is filtered by groups.
''' </summary>
Public Class cListaGruppi
    Private mConnStr As String = ""
    Private mExMessage As String = ""
    ''' <summary>
    ''' False until CaricaDati has found at least one group.
    ''' </summary>
    Private mAbilitaGruppi As Boolean

    Public Property ConnectionString() As String
        Get
            Return mConnStr
        End Get
        Set(ByVal value As String)
            mConnStr = value
        End Set
    End Property

    Public ReadOnly Property ExMessage() As String
        Get
            Return mExMessage
        End Get
    End Property

    Public ReadOnly Property AbilitaGruppi() As Boolean
        Get
            Return mAbilitaGruppi
        End Get
    End Property

    ''' <summary>
    ''' Only counts the rows of Gruppi: any row turns group filtering on, and an empty table turns
    ''' it off.
    ''' </summary>
    Public Function CaricaDati() As Boolean
        Try
            Using conne As New SqlConnection(mConnStr)
                conne.Open()
                Dim comm As New SqlCommand("SELECT COUNT(*) FROM Gruppi", conne)
                ' ExecuteScalar returns the count boxed, and CLng converts it before the
                ' comparison.
                mAbilitaGruppi = CLng(comm.ExecuteScalar()) > 0
            End Using
            Return True
        Catch ex As Exception
            ' On failure AbilitaGruppi keeps the value of the last successful load, or False if
            ' there was none.
            mExMessage = ex.Message
            Return False
        End Try
    End Function
End Class
