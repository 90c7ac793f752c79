''' <summary>
''' Form of a collection: a menu and a toolbar with the commands Nuovo, Modifica, Copia, Elimina
''' and Salva, and a status bar. A derived form overrides the commands.
''' </summary>
Public Class fCollPlus
    Inherits Form

    ''' <summary>
    ''' Raised by each base command, so a derived override raises it only by calling MyBase or
    ''' OnUserActive.
    ''' </summary>
    Public Event UserActive()
    Private mConnStr As String = ""
    Private mExitSalva As Boolean
    Private mApplica As Boolean
    Private mCopiaVisible As Boolean
    Private mMenu As New MenuStrip
    Private mBaseMenuItem As New ToolStripMenuItem
    Private mToolBar As New ToolStrip
    Private mStatusStrip As New StatusStrip
    Private mStatusLabel As New ToolStripStatusLabel
    Private mVoci As New List(Of ToolStripMenuItem)
    Private mTasti As New List(Of ToolStripButton)
    ''' <summary>
    ''' The position of each name is the index used by Esegui, CopiaVisible and UpdateLanguage;
    ''' index 2 is Copia.
    ''' </summary>
    Private mComandi() As String = {"Nuovo", "Modifica", "Copia", "Elimina", "Salva"}

    Public Sub New()
        For i As Integer = 0 To mComandi.Length - 1
            ' Each lambda gets its own copy of the index, whereas capturing i would share one loop
            ' variable among all of them.
            Dim n As Integer = i
            mVoci.Add(New ToolStripMenuItem(mComandi(i), Nothing, Sub() Esegui(n)))
            mTasti.Add(New ToolStripButton(mComandi(i), Nothing, Sub() Esegui(n)))
        Next
        mBaseMenuItem.DropDownItems.AddRange(mVoci.ToArray)
        mMenu.Items.Add(mBaseMenuItem)
        mToolBar.Items.AddRange(mTasti.ToArray)
        mStatusStrip.Items.Add(mStatusLabel)
        ' Copia starts hidden; a derived form shows it by setting CopiaVisible to True.
        CopiaVisible = False
        ' Docking runs from the last control added, so the menu goes on top of the toolbar.
        Controls.Add(mStatusStrip)
        Controls.Add(mToolBar)
        Controls.Add(mMenu)
        MainMenuStrip = mMenu
    End Sub

    ''' <summary>
    ''' i is the position in mComandi; a value outside 0 to 4 does nothing.
    ''' </summary>
    Private Sub Esegui(ByVal i As Integer)
        Select Case i
            Case 0 : Nuovo(EventArgs.Empty)
            Case 1 : Modifica(EventArgs.Empty)
            Case 2 : Copia(EventArgs.Empty)
            Case 3 : Elimina(EventArgs.Empty)
            Case 4 : Salva(EventArgs.Empty)
        End Select
    End Sub

    Public ReadOnly Property BaseMenuItem() As ToolStripMenuItem
        Get
            Return mBaseMenuItem
        End Get
    End Property

    Public Property MenuText() As String
        Get
            Return mBaseMenuItem.Text
        End Get
        Set(ByVal value As String)
            mBaseMenuItem.Text = value
        End Set
    End Property

    Public Property CopiaVisible() As Boolean
        Get
            Return mCopiaVisible
        End Get
        Set(ByVal value As Boolean)
            mCopiaVisible = value
            mVoci(2).Visible = value
            mTasti(2).Visible = value
        End Set
    End Property

    Public Function StatusLabel() As ToolStripStatusLabel
        Return mStatusLabel
    End Function

    Public Property ConnectionString() As String
        Get
            Return mConnStr
        End Get
        Set(ByVal value As String)
            mConnStr = value
            CustomConnectionString(value)
        End Set
    End Property

    ''' <summary>
    ''' Hook run after the new string is stored; the base does nothing.
    ''' </summary>
    Protected Overridable Sub CustomConnectionString(ByVal Str As String)
    End Sub

    Public Overridable Property ExitSalva() As Boolean
        Get
            Return mExitSalva
        End Get
        Set(ByVal value As Boolean)
            mExitSalva = value
        End Set
    End Property

    ''' <summary>
    ''' Only this form and derived ones can set it; other code can only read it.
    ''' </summary>
    Public Overridable Property Applica() As Boolean
        Get
            Return mApplica
        End Get
        Protected Set(ByVal value As Boolean)
            mApplica = value
        End Set
    End Property

    ''' <summary>
    ''' The base form holds no data, so it reports no unsaved changes; derived forms override it.
    ''' </summary>
    Public Overridable ReadOnly Property Modificato() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The base form has nothing to load, so it reports success.
    ''' </summary>
    Public Overridable Function CaricaDati() As Boolean
        Return True
    End Function

    Protected Sub OnUserActive()
        RaiseEvent UserActive()
    End Sub

    Protected Overridable Sub Nuovo(ByVal e As EventArgs)
        OnUserActive()
    End Sub

    Protected Overridable Sub Modifica(ByVal e As EventArgs)
        OnUserActive()
    End Sub

    Protected Overridable Sub Copia(ByVal e As EventArgs)
        OnUserActive()
    End Sub

    Protected Overridable Sub Elimina(ByVal e As EventArgs)
        OnUserActive()
    End Sub

    Protected Overridable Sub Salva(ByVal e As EventArgs)
        OnUserActive()
    End Sub

    ''' <summary>
    ''' Translates the commands, with the keys Nuovo, Modifica, Copia, Elimina and Salva.
    ''' </summary>
    Public Overridable Sub UpdateLanguage(ByVal Lang As cLanguage)
        ' Only the section fCollPlus is read, and the text of BaseMenuItem is not changed here.
        If Lang.SetSection("fCollPlus") Then
            For i As Integer = 0 To mComandi.Length - 1
                ' The current text is the default, so a missing key keeps it; the button then
                ' copies the menu item, so one key translates both.
                mVoci(i).Text = Lang.CercaVoce(mComandi(i), mVoci(i).Text)
                mTasti(i).Text = mVoci(i).Text
            Next
        End If
    End Sub
End Class
