''' <summary>
''' The work of a collection form: it loads and saves the collection, shows it in the grid and
''' opens the dialog TForm to create, change or copy an item.
''' </summary>
Public MustInherit Class cFormClassPlus(Of T As {IMyCollObj(Of K), New}, TColl As {cMyTableCollPlus(Of T, K), New}, TForm As {Form, IMyFormObj(Of T), New}, K)
    ''' <summary>
    ''' The collection being edited; every command works on its Tipi, and the grid is rebuilt from
    ''' it after each change.
    ''' </summary>
    Protected MyTableColl As New TColl
    Protected mDgw As DataGridView
    ''' <summary>
    ''' Caption of the error messages, while questions use mMsgBoxTitle; UpdateLanguage can replace
    ''' both.
    ''' </summary>
    Protected mMsgBoxCap As String = "Errore"
    Protected mMsgBoxTitle As String = "Informazione"
    Private mStatusLabel As ToolStripStatusLabel
    Private mErrCarica As String = ""
    Private mErrSalva As String = ""
    Private mStringElimina As String = ""
    ''' <summary>
    ''' Set by every successful add, change or delete, and cleared by a load or a successful save;
    ''' BaseFormClosing asks to save only while it is True.
    ''' </summary>
    Private mModificato As Boolean
    ''' <summary>
    ''' Becomes True on the first successful save and is not reset anywhere in this class.
    ''' </summary>
    Private mApplica As Boolean
    ''' <summary>
    ''' Set when the user answers Yes to the save question on closing.
    ''' </summary>
    Private mExitSalva As Boolean
    ''' <summary>
    ''' The key of the item that each row of the grid shows.
    ''' </summary>
    Private mChiavi As New List(Of K)
    Private mChiaveUsata As String = "Esiste già un elemento con questo nome: "
    Private mSalvaModifiche As String = "Salvare le modifiche?"
    Private mCaricati As String = "Elementi caricati: "
    Private mSalvati As String = "Dati salvati"

    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            ' The collection gets the string before the hook runs, so an override can already read
            ' it from MyTableColl.
            MyTableColl.ConnectionString = value
            CustomConnectionString(value)
        End Set
    End Property

    Public Property Dgw() As DataGridView
        Get
            Return mDgw
        End Get
        Set(ByVal value As DataGridView)
            mDgw = value
        End Set
    End Property

    Public Property StatusLabel() As ToolStripStatusLabel
        Get
            Return mStatusLabel
        End Get
        Set(ByVal value As ToolStripStatusLabel)
            mStatusLabel = value
        End Set
    End Property

    Public Property ErrCarica() As String
        Get
            Return mErrCarica
        End Get
        Set(ByVal value As String)
            mErrCarica = value
        End Set
    End Property

    Public Property ErrSalva() As String
        Get
            Return mErrSalva
        End Get
        Set(ByVal value As String)
            mErrSalva = value
        End Set
    End Property

    Public Property StringElimina() As String
        Get
            Return mStringElimina
        End Get
        Set(ByVal value As String)
            mStringElimina = value
        End Set
    End Property

    Public ReadOnly Property Modificato() As Boolean
        Get
            Return mModificato
        End Get
    End Property

    Public ReadOnly Property Applica() As Boolean
        Get
            Return mApplica
        End Get
    End Property

    Public ReadOnly Property ExitSalva() As Boolean
        Get
            Return mExitSalva
        End Get
    End Property

    Protected Overridable Sub CustomConnectionString(ByVal iStr As String)
    End Sub

    ''' <summary>
    ''' Adds one row for myObj; returns 0 when that row is to be selected.
    ''' </summary>
    Protected MustOverride Function AddToGrid(ByVal myObj As T, ByVal str As K) As Integer

    Protected Overridable Sub CustomNuovo(ByVal MyCollObj As T, ByVal fNI As TForm)
    End Sub

    ''' <summary>
    ''' False: the item can't be changed, and no dialog opens.
    ''' </summary>
    Protected Overridable Function CustomModifica(ByVal MyCollObj As T, ByVal fNI As TForm) As Boolean
        Return True
    End Function

    Protected Overridable Sub CustomCopia(ByVal MyCollObj As T, ByVal fNI As TForm)
    End Sub

    Protected Overridable Function CustomElimina(ByVal MyCollObj As T) As Boolean
        Return True
    End Function

    Public Overridable Function CaricaDati() As Boolean
        Dim ris As Boolean = MyTableColl.CaricaDati()
        ' A failed load still goes on: the collection is then empty, so the grid is cleared and
        ' the status shows a count of 0. mStatusLabel and mDgw must be set before this call.
        If Not ris Then MsgBox(mErrCarica & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
        mModificato = False
        RiempiGriglia(Nothing)
        mStatusLabel.Text = mCaricati & MyTableColl.Tipi.Count
        Return ris
    End Function

    ''' <summary>
    ''' Rows and mChiavi are appended in the same loop, so row n shows the item whose key is
    ''' mChiavi(n); this holds as long as AddToGrid adds exactly one row per item.
    ''' </summary>
    Private Sub RiempiGriglia(ByVal iChiave As K)
        mDgw.Rows.Clear()
        mChiavi.Clear()
        Dim sel As Integer = -1
        For Each p As T In MyTableColl.Tipi.Values
            ' If several calls return 0 the last such row wins; if none does, CurrentCell is left
            ' as the grid sets it.
            If AddToGrid(p, iChiave) = 0 Then sel = mDgw.RowCount - 1
            mChiavi.Add(p.Key)
        Next
        If sel >= 0 Then mDgw.CurrentCell = mDgw.Rows(sel).Cells(0)
    End Sub

    Private Function Selezionato() As T
        If mDgw.CurrentRow Is Nothing Then Return Nothing
        ' Maps the current row back to its item through mChiavi, not through any cell value.
        Return MyTableColl.Tipi.Item(mChiavi(mDgw.CurrentRow.Index))
    End Function

    ''' <summary>
    ''' Opens the dialog on iObj; after OK its item is added, or replaces the item of key
    ''' iVecchia when iModifica.
    ''' </summary>
    Private Sub Apri(ByVal iObj As T, ByVal fNI As TForm, ByVal iModifica As Boolean, ByVal iVecchia As K)
        fNI.MyCollObj = iObj
        fNI.Modifica = iModifica
        If fNI.ShowDialog() = DialogResult.OK Then
            Dim nuovo As T = fNI.MyCollObj
            ' A key already in use is rejected, except when editing and the key is unchanged. E.g.
            ' editing A and renaming it B while B exists shows the message and changes nothing;
            ' saving A as A passes.
            If MyTableColl.Tipi.Contains(nuovo.Key) AndAlso Not (iModifica AndAlso nuovo.Key.Equals(iVecchia)) Then
                MsgBox(mChiaveUsata & nuovo.Key.ToString, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Else
                ' Removing the old key first lets a changed key replace the item: A renamed to C
                ' removes A and then adds C.
                If iModifica Then MyTableColl.Tipi.Remove(iVecchia)
                MyTableColl.Tipi.Add(nuovo.Key, nuovo)
                mModificato = True
                RiempiGriglia(nuovo.Key)
            End If
        End If
        ' The dialog is disposed after OK and after Cancel alike, so each command creates a fresh
        ' TForm.
        fNI.Dispose()
    End Sub

    Public Overridable Sub Nuovo(ByVal e As EventArgs)
        ' The New constraints on T and TForm are what allow both to be created here.
        Dim obj As New T
        Dim fNI As New TForm
        CustomNuovo(obj, fNI)
        Apri(obj, fNI, False, Nothing)
    End Sub

    Public Overridable Sub Modifica(ByVal e As EventArgs)
        Dim sel As T = Selezionato()
        If sel Is Nothing Then Return
        Dim fNI As New TForm
        If CustomModifica(sel, fNI) Then
            ' The dialog edits a clone, so Cancel or a rejected key leaves the stored item
            ' untouched; the old key is passed so that Apri can replace it.
            Apri(CType(sel.Clone, T), fNI, True, sel.Key)
        Else
            ' The form was created only for CustomModifica and no dialog opens, so it is released
            ' here.
            fNI.Dispose()
        End If
    End Sub

    Public Overridable Sub Copia(ByVal e As EventArgs)
        Dim sel As T = Selezionato()
        If sel Is Nothing Then Return
        Dim fNI As New TForm
        CustomCopia(sel, fNI)
        ' A copy counts as a new item, so it is rejected unless the dialog changes its key to one
        ' not in use.
        Apri(CType(sel.Clone, T), fNI, False, Nothing)
    End Sub

    Public Overridable Sub Elimina(ByVal e As EventArgs)
        Dim sel As T = Selezionato()
        ' CustomElimina can veto the delete before the user is asked.
        If sel Is Nothing OrElse Not CustomElimina(sel) Then Return
        If MsgBox(mStringElimina, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, mMsgBoxTitle) = MsgBoxResult.Yes Then
            MyTableColl.Tipi.Remove(sel.Key)
            mModificato = True
            RiempiGriglia(Nothing)
        End If
    End Sub

    Public Overridable Sub Salva(ByVal e As EventArgs)
        ' On failure mModificato stays True, so closing the form will ask again.
        If MyTableColl.SalvaDati() Then
            mModificato = False
            mApplica = True
            mStatusLabel.Text = mSalvati
        Else
            MsgBox(mErrSalva & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
        End If
    End Sub

    ''' <summary>
    ''' With unsaved changes, asks whether to save them; Cancel keeps the form open.
    ''' </summary>
    Public Overridable Sub BaseFormClosing(ByVal e As FormClosingEventArgs)
        If Not mModificato Then Return
        ' No closes without saving; Yes saves and then records ExitSalva.
        Select Case MsgBox(mSalvaModifiche, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, mMsgBoxTitle)
            Case MsgBoxResult.Yes
                Salva(e)
                mExitSalva = True
            Case MsgBoxResult.Cancel
                e.Cancel = True
        End Select
    End Sub

    Public Overridable Sub UpdateLanguage(ByVal Lang As cLanguage)
        ' Without this section every text keeps its current value, and a missing key keeps its
        ' own.
        If Lang.SetSection("cFormClassPlus") Then
            mChiaveUsata = Lang.CercaVoce("ChiaveUsata", mChiaveUsata)
            mSalvaModifiche = Lang.CercaVoce("SalvaModifiche", mSalvaModifiche)
            mCaricati = Lang.CercaVoce("Caricati", mCaricati)
            mSalvati = Lang.CercaVoce("Salvati", mSalvati)
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
            mMsgBoxTitle = Lang.CercaVoce("MsgBoxTitle", mMsgBoxTitle)
        End If
    End Sub
End Class
