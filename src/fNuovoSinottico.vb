Imports System.IO
Imports ClassiBase
Imports ConfigurazioneCanali
Imports GestioneUtenti

''' <summary>
''' Editor of one synoptic: its name, its background image and its controls, which stand on the
''' design surface as live couples (cLabelProp, cButtonProp, cWebCamProp). Every change to the
''' controls is pushed as a cAzioneSinottico, and Annulla takes back the last one.
''' </summary>
Public Class fNuovoSinottico
    Implements IMyFormObj(Of cSinottico)

    ''' <summary>
    ''' Raised after selections, recorded actions, copy, undo, a new image and the OK button, so a
    ''' listener can follow the user's activity.
    ''' </summary>
    Public Event UserActive()
    Private mSinottico As cSinottico
    Private mModifica As Boolean
    Private mListaIngressi As cConfCanali
    Private mListaUscite As cConfUscite
    Private mListaSinottici As cListaSinottici
    Private mUtente As cUtente
    Private mAbilitaGruppi As Boolean
    Private mSaveDirectory As String = ""
    Private mImmagine As String
    ''' <summary>
    ''' The live couples in insertion order; each one's Control is a child of pnlSinottico for
    ''' exactly as long as the couple is in this list, because Aggiungi and Togli keep both in step.
    ''' </summary>
    Private mCoppie As New List(Of cControlProp)
    ''' <summary>
    ''' Undo stack: the last action pushed is the first taken back, and a popped action is dropped,
    ''' so there is no redo.
    ''' </summary>
    Private mAzioni As New Stack(Of cAzioneSinottico)
    Private mSelezionato As cControlProp
    ''' <summary>
    ''' Copy of the selected control from before its next change or move.
    ''' </summary>
    Private mPrima As cControlProp
    ''' <summary>
    ''' Clipboard, cloned at copy time so later edits to the original do not reach it; each paste
    ''' clones it again, so one copy can be pasted many times.
    ''' </summary>
    Private mAppunti As cControlProp
    ''' <summary>
    ''' Point where the mouse went down, in the control's own coordinates; dragging moves the
    ''' control by the offset from it.
    ''' </summary>
    Private mPresa As Point
    Private mNomeVuoto As String = "Inserire il nome del sinottico."
    Private mNomeUsato As String = "Esiste già un sinottico con questo nome."

    Public Property MyCollObj() As cSinottico Implements IMyFormObj(Of cSinottico).MyCollObj
        Get
            Return mSinottico
        End Get
        Set(ByVal value As cSinottico)
            mSinottico = value
        End Set
    End Property

    Public Property Modifica() As Boolean Implements IMyFormObj(Of cSinottico).Modifica
        Get
            Return mModifica
        End Get
        Set(ByVal value As Boolean)
            mModifica = value
        End Set
    End Property

    Public WriteOnly Property ListaIngressi() As cConfCanali
        Set(ByVal value As cConfCanali)
            mListaIngressi = value
        End Set
    End Property

    Public WriteOnly Property ListaUscite() As cConfUscite
        Set(ByVal value As cConfUscite)
            mListaUscite = value
        End Set
    End Property

    Public WriteOnly Property ListaSinottici() As cListaSinottici
        Set(ByVal value As cListaSinottici)
            mListaSinottici = value
        End Set
    End Property

    Public WriteOnly Property Utente() As cUtente
        Set(ByVal value As cUtente)
            mUtente = value
        End Set
    End Property

    Public WriteOnly Property AbilitaGruppi() As Boolean
        Set(ByVal value As Boolean)
            mAbilitaGruppi = value
        End Set
    End Property

    Public WriteOnly Property SaveDirectory() As String
        Set(ByVal value As String)
            mSaveDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' Stored controls become live couples in their stored order, without recording actions, so the
    ''' undo stack starts empty; MyCollObj must be set before the form loads.
    ''' </summary>
    Private Sub fNuovoSinottico_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        txtNome.Text = mSinottico.Descrizione
        MostraImmagine(mSinottico.Immagine)
        For Each stored As Object In mSinottico.Controls
            Aggiungi(stored.CloneToCouple())
        Next
    End Sub

    Private Sub MostraImmagine(ByVal iImmagine As String)
        mImmagine = iImmagine
        ' In VB Nothing compares equal to "", so a missing image and an empty name both fall to
        ' the Else branch and clear the background.
        Dim percorso As String = Path.Combine(mSaveDirectory, If(iImmagine, ""))
        If iImmagine <> "" AndAlso File.Exists(percorso) Then
            ' Reading the bytes first leaves the file on disk unlocked, so a later File.Copy over
            ' it can still succeed.
            pnlSinottico.BackgroundImage = Image.FromStream(New MemoryStream(File.ReadAllBytes(percorso)))
        Else
            pnlSinottico.BackgroundImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The image is kept in SaveDirectory: one picked elsewhere is copied there.
    ''' </summary>
    Private Sub tsbImmagine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbImmagine.Click
        ofdImmagine.InitialDirectory = mSaveDirectory
        If ofdImmagine.ShowDialog(Me) <> DialogResult.OK Then Return
        Dim destinazione As String = Path.Combine(mSaveDirectory, Path.GetFileName(ofdImmagine.FileName))
        ' Comparing full paths skips the copy when the picked file already is the destination,
        ' since File.Copy onto itself raises an IOException.
        If Path.GetFullPath(ofdImmagine.FileName) <> Path.GetFullPath(destinazione) Then
            File.Copy(ofdImmagine.FileName, destinazione, True)
        End If
        ' Only the file name is stored; MostraImmagine resolves it against SaveDirectory.
        MostraImmagine(Path.GetFileName(destinazione))
        RaiseEvent UserActive()
    End Sub

    ''' <summary>
    ''' A negative position appends; undo passes an index so a restored copy takes back its slot.
    ''' BringToFront puts the control on top of the others on the panel.
    ''' </summary>
    Private Sub Aggiungi(ByVal p As cControlProp, Optional ByVal iPosizione As Integer = -1)
        mCoppie.Insert(If(iPosizione < 0, mCoppie.Count, iPosizione), p)
        pnlSinottico.Controls.Add(p.Control)
        p.Control.BringToFront()
        AddHandler p.Control.MouseDown, AddressOf Control_MouseDown
        AddHandler p.Control.MouseMove, AddressOf Control_MouseMove
        AddHandler p.Control.MouseUp, AddressOf Control_MouseUp
    End Sub

    ''' <summary>
    ''' Removing the handlers keeps a couple held only on the undo stack from reacting to the mouse;
    ''' clearing the selection keeps the grid off a control that is no longer shown.
    ''' </summary>
    Private Sub Togli(ByVal p As cControlProp)
        mCoppie.Remove(p)
        pnlSinottico.Controls.Remove(p.Control)
        RemoveHandler p.Control.MouseDown, AddressOf Control_MouseDown
        RemoveHandler p.Control.MouseMove, AddressOf Control_MouseMove
        RemoveHandler p.Control.MouseUp, AddressOf Control_MouseUp
        If mSelezionato Is p Then Seleziona(Nothing)
    End Sub

    ''' <summary>
    ''' The clone taken here is the baseline that the next property change or move is recorded
    ''' against.
    ''' </summary>
    Private Sub Seleziona(ByVal p As cControlProp)
        mSelezionato = p
        mPrima = If(p Is Nothing, Nothing, p.Clone())
        pgProprieta.SelectedObject = p
        pgProprieta.Enabled = Not Bloccato(p)
        RaiseEvent UserActive()
    End Sub

    ''' <summary>
    ''' True while groups are in use and p is bound to an input (VariableID) or an output
    ''' (OutputID) outside the user's groups: it can't be changed, moved or deleted.
    ''' </summary>
    Private Function Bloccato(ByVal p As cControlProp) As Boolean
        If Not mAbilitaGruppi OrElse p Is Nothing Then Return False
        ' Late binding reads OutputID or VariableID from the subclass: buttons are checked against
        ' outputs, every other kind against inputs.
        Dim o As Object = p
        If TypeOf p Is cButtonProp Then Return FuoriGruppi(mListaUscite, o.OutputID)
        Return FuoriGruppi(mListaIngressi, o.VariableID)
    End Function

    Private Function FuoriGruppi(ByVal iLista As Object, ByVal iID As String) As Boolean
        ' An empty ID or one not in the list never locks; iLista is an Object so both cConfCanali
        ' and cConfUscite can be passed.
        Return iID <> "" AndAlso iLista.Tipi.Contains(iID) AndAlso Not mUtente.AppartieneForza(iLista.Tipi.Item(iID).Gruppi)
    End Function

    Private Sub Registra(ByVal iAzione As cAzioneSinottico.SIN_AZIONE, ByVal iOggetto As cControlProp)
        Dim azione As New cAzioneSinottico
        azione.Azione = iAzione
        azione.Oggetto = iOggetto
        mAzioni.Push(azione)
        RaiseEvent UserActive()
    End Sub

    ''' <summary>
    ''' Pushes the copy from before the change; its control's Tag is the live couple that Annulla
    ''' replaces with it.
    ''' </summary>
    Private Sub RegistraPrima(ByVal iAzione As cAzioneSinottico.SIN_AZIONE)
        mPrima.Control.Tag = mSelezionato
        Registra(iAzione, mPrima)
        ' The baseline moves to the current state, so the next change records only what happened
        ' after this one.
        mPrima = mSelezionato.Clone()
    End Sub

    ''' <summary>
    ''' Returns the lowest free number from 1: with Label1 and Label3 present, n=1 is taken, n=2 is
    ''' free, giving Label2.
    ''' </summary>
    Private Function NomeLibero(ByVal iPrefisso As String) As String
        Dim n As Integer = 1
        While mCoppie.Exists(Function(c) c.Name = iPrefisso & n)
            n += 1
        End While
        Return iPrefisso & n
    End Function

    ''' <summary>
    ''' The action is pushed before selection, so undo of it removes the control.
    ''' </summary>
    Private Sub Nuovo(ByVal p As cControlProp, ByVal iPrefisso As String)
        p.Name = NomeLibero(iPrefisso)
        p.Control.Text = p.Name
        p.Left = 10
        p.Top = 10
        Aggiungi(p)
        Registra(cAzioneSinottico.SIN_AZIONE.SA_NUOVO, p)
        Seleziona(p)
    End Sub

    Private Sub tsbLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbLabel.Click
        Nuovo(New cLabelProp, "Label")
    End Sub

    Private Sub tsbButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbButton.Click
        Nuovo(New cButtonProp, "Button")
    End Sub

    Private Sub tsbWebCam_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbWebCam.Click
        Nuovo(New cWebCamProp, "WebCam")
    End Sub

    Private Sub tsbElimina_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbElimina.Click
        ' The couple itself goes on the stack, so undo puts back the same instance and Aggiungi
        ' re-attaches its mouse handlers.
        If mSelezionato Is Nothing OrElse Bloccato(mSelezionato) Then Return
        Dim p As cControlProp = mSelezionato
        Togli(p)
        Registra(cAzioneSinottico.SIN_AZIONE.SA_ELIMINA, p)
    End Sub

    Private Sub tsbCopia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbCopia.Click
        If mSelezionato Is Nothing Then Return
        ' Copying changes nothing in the synoptic, so no action is recorded.
        mAppunti = mSelezionato.Clone()
        RaiseEvent UserActive()
    End Sub

    ''' <summary>
    ''' The copy gets the name of the copied control with the first free number.
    ''' </summary>
    Private Sub tsbIncolla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbIncolla.Click
        If mAppunti Is Nothing Then Return
        Dim p As cControlProp = mAppunti.Clone()
        ' Trailing digits are stripped to get the prefix: copying Button12 gives Button, and the
        ' paste takes the first free ButtonN; it lands 10 pixels right and down of the copied
        ' control.
        p.Name = NomeLibero(mAppunti.Name.TrimEnd("0123456789".ToCharArray))
        p.Left += 10
        p.Top += 10
        Aggiungi(p)
        Registra(cAzioneSinottico.SIN_AZIONE.SA_INCOLLA, p)
        Seleziona(p)
    End Sub

    Private Sub tsbAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAnnulla.Click
        If mAzioni.Count = 0 Then Return
        Dim azione As cAzioneSinottico = mAzioni.Pop()
        Select Case azione.Azione
            ' Undo of new or paste removes the control; undo of delete appends it at the end of
            ' mCoppie.
            Case cAzioneSinottico.SIN_AZIONE.SA_NUOVO, cAzioneSinottico.SIN_AZIONE.SA_INCOLLA
                Togli(azione.Oggetto)
            Case cAzioneSinottico.SIN_AZIONE.SA_ELIMINA
                Aggiungi(azione.Oggetto)
            Case Else
                ' For a change or a move, the Tag holds the live couple that the pushed copy
                ' replaces; clearing it drops that link, and the index is read before Togli so the
                ' copy goes back into the same slot, where Seleziona takes a fresh baseline.
                Dim vivo As cControlProp = CType(azione.Oggetto.Control.Tag, cControlProp)
                azione.Oggetto.Control.Tag = Nothing
                Dim posizione As Integer = mCoppie.IndexOf(vivo)
                Togli(vivo)
                Aggiungi(azione.Oggetto, posizione)
                Seleziona(azione.Oggetto)
        End Select
        RaiseEvent UserActive()
    End Sub

    Private Sub pgProprieta_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles pgProprieta.PropertyValueChanged
        ' Each edit made in the grid pushes the state from before it, taken at selection or at the
        ' last recorded action.
        RegistraPrima(cAzioneSinottico.SIN_AZIONE.SA_CAMBIA_PROPRIETA)
    End Sub

    Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Seleziona(mCoppie.Find(Function(c) c.Control Is sender))
        mPresa = e.Location
    End Sub

    Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Only left-button drags of unlocked controls move. The control moves under the cursor, so
        ' the offset from mPresa is each step's increment: grabbed at (5,5), the mouse at (8,5)
        ' adds 3 to Left.
        If e.Button <> MouseButtons.Left OrElse mSelezionato Is Nothing OrElse Bloccato(mSelezionato) Then Return
        mSelezionato.Left += e.X - mPresa.X
        mSelezionato.Top += e.Y - mPresa.Y
    End Sub

    Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If mSelezionato Is Nothing Then Return
        ' A click without a real move records nothing; Refresh shows the new Left and Top in the
        ' grid.
        If mSelezionato.Left <> mPrima.Left OrElse mSelezionato.Top <> mPrima.Top Then
            RegistraPrima(cAzioneSinottico.SIN_AZIONE.SA_SPOSTA)
            pgProprieta.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Refuses an empty name, and a name of another synoptic; then each couple goes back into
    ''' Controls in its stored form.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim nome As String = txtNome.Text.Trim
        If nome = "" Then
            MsgBox(mNomeVuoto, MsgBoxStyle.Exclamation, Text)
        ElseIf mListaSinottici.Tipi.Contains(nome) AndAlso Not (mModifica AndAlso nome = mSinottico.Descrizione) Then
            MsgBox(mNomeUsato, MsgBoxStyle.Exclamation, Text)
        Else
            mSinottico.Descrizione = nome
            mSinottico.Immagine = mImmagine
            ' Controls are written in mCoppie order, each in its stored form.
            mSinottico.Controls = mCoppie.ConvertAll(Function(p) p.CloneToProperties())
            DialogResult = DialogResult.OK
        End If
        ' Raised whether the name was refused or accepted.
        RaiseEvent UserActive()
    End Sub
End Class
