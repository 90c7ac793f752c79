' Loads and saves the list of synoptics (sinottici). The base collection class handles the
' ConfSinottici rows through SelectQuery, DeleteQuery, StoredProcedure and the RiempiCampi and
' CompilaParametri hooks. This class then handles each synoptic's controls in LabelSinottici,
' stored as serialized cControlProperties and matched by the synoptic's Descrizione. Loading runs
' the base load first and then reads the controls; saving runs the base save first and then
' rewrites every control row in one transaction.
Imports ClassiBase.GlobalFunctions
Imports System.Data
Imports System.Data.SqlClient
Public Class cListaSinottici
    Inherits ClassiBase.cMyTableCollPlus(Of cSinottico, String)

    Public Overrides Function CaricaDati() As Boolean
        SelectQuery = "SELECT * FROM ConfSinottici order by CN_Descrizione"

        ' The base result is kept but does not stop the control loading; the method returns it
        ' only if the control loading also succeeds.
        Dim ris As Boolean = MyBase.CaricaDati()
        Using conne As New SqlConnection(mConnStr)
            Try
                conne.Open()

            Catch ex As Exception
                mExMessage = ex.Message
                Return False
            End Try
            Try
                ' One query per loaded synoptic, so its controls attach by the description stored
                ' in LS_NomeSinottico.
                For Each MyS As cSinottico In mTipi.Values
                    Dim adapt As SqlDataAdapter
                    Dim ds As New DataSet
                    Dim LabelQuery As String = "SELECT * FROM LabelSinottici where LS_NomeSinottico=@NomeSinottico"
                    adapt = New SqlDataAdapter(LabelQuery, conne)
                    adapt.SelectCommand.Parameters.AddWithValue("@NomeSinottico", MyS.Descrizione)
                    adapt.Fill(ds, "LabelSinottici")
                    For Each dr As DataRow In ds.Tables("LabelSinottici").Rows
                        ' A blob that fails to deserialize, or that is not a cControlProperties,
                        ' throws; the catch below then returns False with the message.
                        Dim MyProp As cControlProperties = CType(Deserialize(dr("LS_Properties")), cControlProperties)
                        MyS.Controls.Add(MyProp)
                    Next
                Next
            Catch ex As Exception
                mExMessage = ex.Message
                Return False
            End Try
        End Using


        Return ris
    End Function
    Public Overrides Function SalvaDati() As Boolean
        ' The base save deletes all ConfSinottici rows and reinserts them through
        ' INSERT_CONFSINOTTICI, using CompilaParametri for each synoptic.
        DeleteQuery = "delete from ConfSinottici"
        StoredProcedure = "INSERT_CONFSINOTTICI"

        Dim ris As Boolean = MyBase.SalvaDati()
        Dim comm As SqlCommand
        Using conne As New SqlConnection(mConnStr)
            Try
                conne.Open()
            Catch ex As Exception
                mExMessage = ex.Message
                Return False
            End Try
            Dim myTrans As SqlTransaction
            ' The base save has already run outside this transaction, so a rollback here restores
            ' the old control rows but does not undo the synoptic rows.
            myTrans = conne.BeginTransaction
            Try
                ' Every control row is deleted first and then rewritten from memory, so controls
                ' of synoptics no longer in mTipi are dropped.
                Dim ExeQuery As String = "delete from LabelSinottici"
                comm = New SqlCommand(ExeQuery, conne)
                comm.Transaction = myTrans
                comm.ExecuteNonQuery()
                For Each MyS As cSinottico In mTipi.Values

                    For Each MyC As cControlProperties In MyS.Controls
                        ExeQuery = "INSERT_LABELSINOTTICI"
                        comm = New SqlCommand(ExeQuery, conne)

                        comm.CommandType = CommandType.StoredProcedure
                        comm.Transaction = myTrans

                        ' Sized to 50 characters, the same limit as @Descrizione in
                        ' CompilaParametri.
                        Dim param As SqlParameter = comm.Parameters.Add("@NomeSinottico", SqlDbType.VarChar, 50)
                        param.Value = MyS.Descrizione
                        param = comm.Parameters.Add("@Name", SqlDbType.VarChar, 255)
                        param.Value = MyC.Name
                        param = comm.Parameters.Add("@Properties", SqlDbType.VarBinary)
                        ' The whole control object is stored, so its name appears both in @Name
                        ' and inside the blob.
                        param.Value = Serialize(MyC)
                        comm.ExecuteNonQuery()
                    Next
                Next
                myTrans.Commit()
            Catch ex As Exception
                myTrans.Rollback()
                mExMessage = ex.Message
                Return False
            End Try

        End Using
        Return ris
    End Function

    Protected Overrides Sub CompilaParametri(ByVal p As cSinottico, ByVal Comm As System.Data.SqlClient.SqlCommand)
        Dim param As SqlParameter = Comm.Parameters.Add("@Descrizione", SqlDbType.VarChar, 50)
        param.Value = p.Descrizione
        param = Comm.Parameters.Add("@Immagine", SqlDbType.VarChar, 100)
        param.Value = p.Immagine
    End Sub

    ''' <summary>
    ''' ToString on a DBNull column gives an empty string, and Trim removes padding from fixed-width
    ''' columns.
    ''' </summary>
    Protected Overrides Sub RiempiCampi(ByVal p As cSinottico, ByVal myRow As System.Data.DataRow)
        With p
            .Descrizione = myRow("CN_Descrizione").ToString.Trim
            .Immagine = myRow("CN_Immagine").ToString.Trim
        End With
    End Sub
End Class
