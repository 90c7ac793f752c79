' Manages the configuration of synoptics in a grid, filtering what each user may see and edit by
' group membership when groups are enabled. CaricaDati loads inputs, outputs and groups first,
' stopping at the first failure, then refills the shared lists cInputList.mInput, cOutputList.mOut
' and cSynList.mSyn. Salva refills cSynList.mSyn with the same filter. The input, output and
' synoptic collections, the user, the group flag and the save directory are handed to the
' fNuovoSinottico editor on new, modify and copy, and the editor's UserActive is relayed to this
' class's UserActive event.
Imports ClassiBase
Imports ConfigurazioneCanali
Imports GestioneUtenti

Public Class fConfSinotticiClass
    Inherits cFormClassPlus(Of cSinottico, cListaSinottici, fNuovoSinottico, String)
    ''' <summary>
    ''' Input and output collections, loaded in CaricaDati and handed to every editor form opened
    ''' from here.
    ''' </summary>
    Private ListaCan As New cConfCanali
    Private ListaUscite As New cConfUscite
    Private mListaGruppi As New cListaGruppi
    Private mUtente As New cUtente
    ''' <summary>
    ''' Only passed on to editor forms.
    ''' </summary>
    Private mSaveDirectory As String
    ''' <summary>
    ''' Raised through OnUserActive whenever an editor form raises its own UserActive.
    ''' </summary>
    Public Event UserActive()
    ''' <summary>
    ''' Default Italian texts; UpdateLanguage may replace them from the language file.
    ''' </summary>
    Private mErrIngr As String = "Errore nel caricamento della lista degli ingressi. "
    Private mErrUsc As String = "Errore nel caricamento della lista delle uscite. "
    Private mErrGr As String = "Errore nel caricamento della lista dei gruppi. "
    Private mErrCar As String = "Errore nel caricamento della configurazione dei Sinottici. "
    Private mErrSalva As String = "Errore nel salvataggio della configurazione dei Sinottici. "
    Private mElSin As String = "Elimina il sinottico?"
    Private mNoMod As String = "Gli ingressi del sinottico appartengono a gruppi di cui l'utente non fa parte. Impossibile modificarlo"
    Private mNoEl As String = "Alcuni ingressi del sinottico appartengono a gruppi di cui l'utente non fa parte. Impossibile eliminarlo"

    Public Property Utente() As cUtente
        Get
            Return mUtente
        End Get
        Set(ByVal value As cUtente)
            mUtente = value
        End Set
    End Property

    Public Property SaveDirectory() As String
        Get
            Return mSaveDirectory
        End Get
        Set(ByVal value As String)
            mSaveDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' Gives all three collections the same connection string, so they read from the source the
    ''' base class uses.
    ''' </summary>
    Protected Overrides Sub CustomConnectionString(ByVal iStr As String)
        ListaCan.ConnectionString = iStr
        mListaGruppi.ConnectionString = iStr
        ListaUscite.ConnectionString = iStr
    End Sub

    Private Sub OnUserActive()
        RaiseEvent UserActive()
    End Sub

    ''' <summary>
    ''' The three collections load in order, and the first failure shows its message and returns
    ''' False before the base data or any shared list is touched.
    ''' </summary>
    Public Overrides Function CaricaDati() As Boolean
        Dim res = ListaCan.CaricaDati
        If Not res Then
            MsgBox(mErrIngr & ListaCan.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Return False
        End If
        res = ListaUscite.CaricaDati
        If Not res Then
            MsgBox(mErrUsc & ListaUscite.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Return False
        End If
        res = mListaGruppi.CaricaDati
        If Not res Then
            MsgBox(mErrGr & mListaGruppi.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Return False
        End If
        'carico lista ingressi disponibili
        cInputList.mInput.Clear()
        ' With groups enabled, an input is listed only when AppartieneForza accepts its Gruppi for
        ' the current user; otherwise every input is listed.
        For Each Sta As cIngresso In ListaCan.Tipi.Values
            If mListaGruppi.AbilitaGruppi Then
                If mUtente.AppartieneForza(Sta.Gruppi) Then cInputList.mInput.Add(Sta.ID)
            Else
                cInputList.mInput.Add(Sta.ID)
            End If
        Next
        cOutputList.mOut.Clear()
        For Each Stu As cUscita In ListaUscite.Tipi.Values
            If mListaGruppi.AbilitaGruppi Then
                If mUtente.AppartieneForza(Stu.Gruppi) Then cOutputList.mOut.Add(Stu.ID)
            Else
                cOutputList.mOut.Add(Stu.ID)
            End If
        Next
        ' The synoptic list below is rebuilt even when the base load fails, and that base result
        ' is what the method returns.
        res = MyBase.CaricaDati
        cSynList.mSyn.Clear()
        For Each Syn As cSinottico In Me.MyTableColl.Tipi.Values
            If mListaGruppi.AbilitaGruppi Then
                ' A synoptic is listed when Appartiene returns a value above zero for this user.
                If Syn.Appartiene(ListaCan, mUtente) > 0 Then cSynList.mSyn.Add(Syn.Descrizione)
            Else
                cSynList.mSyn.Add(Syn.Descrizione)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Hands the default message texts to the base class; UpdateLanguage hands them over again
    ''' after translating.
    ''' </summary>
    Public Sub New()
        ErrCarica = mErrCar
        ErrSalva = mErrSalva
        StringElimina = mElSin
    End Sub

    ''' <summary>
    ''' Returns 0 when the added synoptic's description equals str, otherwise 1.
    ''' </summary>
    Protected Overrides Function AddToGrid(ByVal myObj As cSinottico, ByVal str As String) As Integer
        Dim res As Integer
        With myObj
            Dgw.Rows.Add(.Descrizione, .Immagine)
            If myObj.Descrizione = str Then
                res = 0
            Else
                res = 1
            End If
        End With
        'abilito e disabilito record non appartenenti all'utente
        If mListaGruppi.AbilitaGruppi AndAlso myObj.Appartiene(ListaCan, mUtente) = 0 Then
            For t = 0 To mDgw.ColumnCount - 1
                mDgw.Rows(mDgw.RowCount - 1).Cells(t).Style.BackColor = Color.LightGray
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Rebuilds cSynList.mSyn after saving, with the same filter as CaricaDati, so it matches the
    ''' saved collection.
    ''' </summary>
    Public Overrides Sub Salva(ByVal e As System.EventArgs)
        MyBase.Salva(e)
        cSynList.mSyn.Clear()
        For Each Syn As cSinottico In Me.MyTableColl.Tipi.Values
            If mListaGruppi.AbilitaGruppi Then
                If Syn.Appartiene(ListaCan, mUtente) > 0 Then cSynList.mSyn.Add(Syn.Descrizione)
            Else
                cSynList.mSyn.Add(Syn.Descrizione)
            End If
        Next
    End Sub

    Public Overrides Sub BaseFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.BaseFormClosing(e)
    End Sub

    ''' <summary>
    ''' A new handler is attached each time an editor form is prepared, so its UserActive reaches
    ''' this class.
    ''' </summary>
    Protected Overrides Sub CustomNuovo(ByVal MyCollObj As Modulo_Sinottici.cSinottico, ByVal fNI As fNuovoSinottico)
        fNI.ListaIngressi = ListaCan
        fNI.ListaUscite = ListaUscite
        fNI.ListaSinottici = MyTableColl
        fNI.Utente = mUtente
        fNI.AbilitaGruppi = mListaGruppi.AbilitaGruppi
        fNI.SaveDirectory = mSaveDirectory
        AddHandler fNI.UserActive, AddressOf OnUserActive
    End Sub


    ''' <summary>
    ''' Returns False and leaves the editor unconfigured when groups are enabled and Appartiene
    ''' returns zero.
    ''' </summary>
    Protected Overrides Function CustomModifica(ByVal MyCollObj As Modulo_Sinottici.cSinottico, ByVal fNI As fNuovoSinottico) As Boolean
        Dim res As Boolean = True
        If mListaGruppi.AbilitaGruppi AndAlso MyCollObj.Appartiene(ListaCan, mUtente) = 0 Then
            MsgBox(mNoMod, MsgBoxStyle.Information, mMsgBoxTitle)
            res = False
        Else
            fNI.ListaIngressi = ListaCan
            fNI.ListaUscite = ListaUscite
            fNI.ListaSinottici = MyTableColl
            fNI.Utente = mUtente
            fNI.AbilitaGruppi = mListaGruppi.AbilitaGruppi
            fNI.SaveDirectory = mSaveDirectory
            AddHandler fNI.UserActive, AddressOf OnUserActive
        End If
        Return res
    End Function

    Protected Overrides Sub CustomCopia(ByVal MyCollObj As Modulo_Sinottici.cSinottico, ByVal fNI As fNuovoSinottico)
        fNI.ListaIngressi = ListaCan
        fNI.ListaUscite = ListaUscite
        fNI.ListaSinottici = MyTableColl
        fNI.Utente = mUtente
        fNI.AbilitaGruppi = mListaGruppi.AbilitaGruppi
        fNI.SaveDirectory = mSaveDirectory
        AddHandler fNI.UserActive, AddressOf OnUserActive
    End Sub


    ''' <summary>
    ''' Blocks deletion whenever AppartieneAltro returns a value above zero, a stricter check than
    ''' the one used for modifying.
    ''' </summary>
    Protected Overrides Function CustomElimina(ByVal MyCollObj As Modulo_Sinottici.cSinottico) As Boolean
        Dim res As Boolean = True
        If mListaGruppi.AbilitaGruppi AndAlso MyCollObj.AppartieneAltro(ListaCan, mUtente) > 0 Then
            MsgBox(mNoEl, MsgBoxStyle.Information, mMsgBoxTitle)
            res = False
        End If
        Return res
    End Function

    ''' <summary>
    ''' Each CercaVoce keeps the current text as its fallback, and the texts are handed to the base
    ''' class even when the section is missing.
    ''' </summary>
    Public Overrides Sub UpdateLanguage(ByVal Lang As cLanguage)
        MyBase.UpdateLanguage(Lang)
        If Lang.SetSection("fConfSinotticiClass") Then
            mErrIngr = Lang.CercaVoce("ErrIngr", mErrIngr)
            mErrUsc = Lang.CercaVoce("ErrUsc", mErrUsc)
            mErrGr = Lang.CercaVoce("ErrGr", mErrGr)
            mErrCar = Lang.CercaVoce("ErrCar", mErrCar)
            mErrSalva = Lang.CercaVoce("ErrSalva", mErrSalva)
            mElSin = Lang.CercaVoce("ElSin", mElSin)
            mNoMod = Lang.CercaVoce("NoMod", mNoMod)
            mNoEl = Lang.CercaVoce("NoEl", mNoEl)
        End If
        ErrCarica = mErrCar
        ErrSalva = mErrSalva
        StringElimina = mElSin
    End Sub

End Class
