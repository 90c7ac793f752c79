Imports System.Data.SqlClient

''' <summary>
''' Items by key, in the order they were added, as Tipi of a cMyTableCollPlus.
''' </summary>
Public Class cMyColl(Of K, T)
    Inherits Dictionary(Of K, T)

    ''' <summary>
    ''' Same test as ContainsKey, under the name cFormClassPlus uses.
    ''' </summary>
    Public Function Contains(ByVal iKey As K) As Boolean
        Return ContainsKey(iKey)
    End Function
End Class

''' <summary>
''' A table of SQL Server held as items: SelectQuery loads it, DeleteQuery and StoredProcedure
''' (one call an item) save it.
''' </summary>
Public MustInherit Class cMyTableCollPlus(Of T As {IMyCollObj(Of K), New}, K)
    Protected mConnStr As String = ""
    Protected mExMessage As String = ""
    ''' <summary>
    ''' Keyed by each item's Key, so two items with the same key cannot both be held.
    ''' </summary>
    Protected mTipi As New cMyColl(Of K, T)
    Private mSelectQuery As String
    Private mDeleteQuery As String
    Private mStoredProcedure As String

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

    Public ReadOnly Property Tipi() As cMyColl(Of K, T)
        Get
            Return mTipi
        End Get
    End Property

    Public Property SelectQuery() As String
        Get
            Return mSelectQuery
        End Get
        Set(ByVal value As String)
            mSelectQuery = value
        End Set
    End Property

    Public Property DeleteQuery() As String
        Get
            Return mDeleteQuery
        End Get
        Set(ByVal value As String)
            mDeleteQuery = value
        End Set
    End Property

    Public Property StoredProcedure() As String
        Get
            Return mStoredProcedure
        End Get
        Set(ByVal value As String)
            mStoredProcedure = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the items with the rows of SelectQuery; on failure the collection stays empty.
    ''' </summary>
    Public Overridable Function CaricaDati() As Boolean
        ' Cleared first, so that a failure part-way leaves no mix of old and new items.
        mTipi.Clear()
        Try
            Dim dt As New DataTable
            Using conne As New SqlConnection(mConnStr)
                Dim adapt As New SqlDataAdapter(mSelectQuery, conne)
                ' Fill opens and closes the connection itself, so no Open is needed here.
                adapt.Fill(dt)
            End Using
            For Each myRow As DataRow In dt.Rows
                Dim p As New T
                RiempiCampi(p, myRow)
                ' A duplicate key among the rows makes Add throw, which lands in the Catch: the
                ' load fails and the collection is emptied.
                mTipi.Add(p.Key, p)
            Next
            Return True
        Catch ex As Exception
            mTipi.Clear()
            mExMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' In one transaction: DeleteQuery, then StoredProcedure for each item.
    ''' </summary>
    Public Overridable Function SalvaDati() As Boolean
        Using conne As New SqlConnection(mConnStr)
            Dim myTrans As SqlTransaction = Nothing
            Try
                conne.Open()
                ' The delete and every insert share this transaction, so the table is either fully
                ' replaced or left as it was.
                myTrans = conne.BeginTransaction
                Dim comm As New SqlCommand(mDeleteQuery, conne, myTrans)
                ' DeleteQuery clears the stored rows and each item is then written again through
                ' StoredProcedure, so items removed from Tipi are simply not re-inserted.
                comm.ExecuteNonQuery()
                For Each p As T In mTipi.Values
                    comm = New SqlCommand(mStoredProcedure, conne, myTrans)
                    comm.CommandType = CommandType.StoredProcedure
                    ' The base CompilaParametri adds no parameters; a derived class fills them
                    ' from p.
                    CompilaParametri(p, comm)
                    comm.ExecuteNonQuery()
                Next
                myTrans.Commit()
                Return True
            Catch ex As Exception
                ' myTrans is still Nothing when Open or BeginTransaction fails, and then there is
                ' nothing to roll back.
                If myTrans IsNot Nothing Then myTrans.Rollback()
                mExMessage = ex.Message
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Called once per loaded row on a new T; it must set the fields that make up the item's Key,
    ''' since Add uses it right after.
    ''' </summary>
    Protected MustOverride Sub RiempiCampi(ByVal p As T, ByVal myRow As DataRow)

    Protected Overridable Sub CompilaParametri(ByVal p As T, ByVal Comm As SqlCommand)
    End Sub
End Class
