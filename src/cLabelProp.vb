' Wraps a Windows Forms Label, held in the inherited mControl, to expose its text, colours and
' font, link it to a variable by ID and field, and give it a right-click menu whose items raise
' events carrying that ID. cLabelProperties holds the same settings without any control, and
' CloneToLabelProperties and CloneToCouple convert between the two forms. cInputList supplies the
' drop-down of variable IDs that the property grid offers for VariableID, reading its shared
' mInput list. The menu, the tooltip and the item fields are marked NonSerialized, so ImpostaMenu
' and ImpostaToolTip have to run again on any copy that is rebuilt from a serialized form.
Imports ClassiBase
Imports ClassiBase.GlobalFunctions
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
<Serializable()> Public Class cLabelProp
    Inherits cControlProp

    Sub New()
        mControl = New Label
        ' Field initializers have already run at this point, so this replaces the LimeGreen
        ' default: a new label starts with its non-alarm colour equal to its own default
        ' background.
        mNonAlarmColor = mControl.BackColor
    End Sub
#Region "Menu associato alla label"
    ''' <summary>
    ''' Built by ImpostaMenu and attached to the label as its ContextMenuStrip; Nothing until the
    ''' first call, which is how ImpostaMenu knows whether an old menu must be disposed.
    ''' </summary>
    <NonSerialized()> Private MyMenu As ContextMenuStrip
    ''' <summary>
    ''' Created on the first ImpostaToolTip call and reused after that.
    ''' </summary>
    <NonSerialized()> Private mToolTip As ToolTip
    ''' <summary>
    ''' The items are kept in fields so that ImpostaMenu can reach the WebCam bitmaps again when it
    ''' rebuilds the menu.
    ''' </summary>
    <NonSerialized()> Private TSIRealTime As ToolStripMenuItem
    <NonSerialized()> Private TSIStorico As ToolStripMenuItem
    <NonSerialized()> Private TSIImmagine As ToolStripMenuItem
    <NonSerialized()> Private TSIProcedura As ToolStripMenuItem
    <NonSerialized()> Private TSIVarie As ToolStripMenuItem
    <NonSerialized()> Private TSIWebCam1 As ToolStripMenuItem
    <NonSerialized()> Private TSIWebCam2 As ToolStripMenuItem
    <NonSerialized()> Private TSIAllarmi As ToolStripMenuItem
    <NonSerialized()> Private TSIDispositivo As ToolStripMenuItem


    ''' <summary>
    ''' Each handler ignores its sender and raises the matching event with mVariableID as it is at
    ''' click time, so changing VariableID after the menu is built changes the ID that listeners
    ''' receive.
    ''' </summary>
    Private Sub ClickRealTime(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriRealTime(mVariableID)
    End Sub

    Private Sub ClickStorico(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriStorico(mVariableID)
    End Sub
    Private Sub ClickImmagine(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriImmagine(mVariableID)
    End Sub
    Private Sub ClickProcedura(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriProcedura(mVariableID)
    End Sub
    Private Sub ClickVarie(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriVarie(mVariableID)
    End Sub
    Private Sub ClickWebCam1(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriWebCam1(mVariableID)
    End Sub
    Private Sub ClickWebCam2(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriWebCam2(mVariableID)
    End Sub
    Private Sub ClickAllarmi(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriAllarmi(mVariableID)
    End Sub
    Private Sub ClickDispositivo(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriDispositivo(mVariableID)
    End Sub


    ''' <summary>
    ''' Imposta il tooltip visibile sulla label
    ''' </summary>
    ''' <param name="iDescr">Descrizione del tooltip</param>
    Public Sub ImpostaToolTip(ByVal iDescr As String)
        ' The one ToolTip is reused, so a later call replaces the text shown for this label
        ' instead of adding a second tip.
        If mToolTip Is Nothing Then mToolTip = New ToolTip
        mToolTip.SetToolTip(mControl, iDescr)
    End Sub
    ''' <summary>
    ''' Imposta il menu visibile sulla label
    ''' </summary>
    Public Sub ImpostaMenu(ByVal iRT As String, ByVal iSD As String, ByVal iIM As String, ByVal iPR As String, ByVal iVA As String, ByVal iCA As String, ByVal iDI As String, ByVal image As Image)
        ' A menu built before is released with its items and the bitmaps converted for it; the
        ' caller's image is left alone.
        If MyMenu IsNot Nothing Then
            TSIWebCam1.Image.Dispose()
            TSIWebCam2.Image.Dispose()
            MyMenu.Dispose()
        End If
        MyMenu = New ContextMenuStrip
        MyMenu.Items.Clear()
        ' Items.Add(String) returns a ToolStripItem; the assignment narrows it to
        ' ToolStripMenuItem at run time, which works because a ContextMenuStrip creates menu items
        ' by default. The final order is real time, history, alarms, separator, image, procedure,
        ' various, the two webcams, separator, device.
        TSIRealTime = MyMenu.Items.Add(iRT)
        AddHandler TSIRealTime.Click, AddressOf ClickRealTime
        TSIStorico = MyMenu.Items.Add(iSD)
        AddHandler TSIStorico.Click, AddressOf ClickStorico
        ' The caller's image is only referenced here, so the caller still owns it and it is not
        ' disposed when the menu is rebuilt.
        TSIStorico.Image = image
        TSIAllarmi = MyMenu.Items.Add(iCA)
        AddHandler TSIAllarmi.Click, AddressOf ClickAllarmi

        MyMenu.Items.Add(New ToolStripSeparator)

        TSIImmagine = MyMenu.Items.Add(iIM)
        AddHandler TSIImmagine.Click, AddressOf ClickImmagine
        TSIImmagine.Image = My.Resources.searchWeb
        ' Magenta pixels in these resource images are drawn as transparent; the WebCam items get
        ' no such setting.
        TSIImmagine.ImageTransparentColor = System.Drawing.Color.Magenta

        TSIProcedura = MyMenu.Items.Add(iPR)
        AddHandler TSIProcedura.Click, AddressOf ClickProcedura
        TSIProcedura.Image = My.Resources.book_open
        TSIProcedura.ImageTransparentColor = System.Drawing.Color.Magenta
        TSIVarie = MyMenu.Items.Add(iVA)
        AddHandler TSIVarie.Click, AddressOf ClickVarie
        ' The two webcam entries get fixed captions instead of texts passed in by the caller.
        TSIWebCam1 = MyMenu.Items.Add("WebCam 1")
        AddHandler TSIWebCam1.Click, AddressOf ClickWebCam1
        ' ToBitmap makes a new bitmap on each call, so each webcam item owns a separate image;
        ' that is why both images are disposed one by one when the menu is rebuilt.
        TSIWebCam1.Image = My.Resources.video.ToBitmap
        TSIWebCam2 = MyMenu.Items.Add("WebCam 2")
        AddHandler TSIWebCam2.Click, AddressOf ClickWebCam2
        TSIWebCam2.Image = My.Resources.video.ToBitmap

        MyMenu.Items.Add(New ToolStripSeparator)
        TSIDispositivo = MyMenu.Items.Add(iDI)
        AddHandler TSIDispositivo.Click, AddressOf ClickDispositivo
        TSIDispositivo.Image = My.Resources.Device
        TSIDispositivo.ImageTransparentColor = System.Drawing.Color.Magenta


        ' Attaching the strip makes it open on a right-click of the label; it replaces the strip
        ' that was disposed above.
        mControl.ContextMenuStrip = MyMenu

    End Sub
#End Region

#Region "gestione variabili"
    ''' <summary>
    ''' Selects which part of the linked variable the label stands for; the AlarmColor description
    ''' limits the alarm colour to Value.
    ''' </summary>
    Public Enum VARIABLE_FIELD
        Value
        ID
        Description
        UM
    End Enum
    ''' <summary>
    ''' Gives the display text for a field, which the VariableID and VariableField setters use to
    ''' build placeholder text. A value outside the enum returns an empty string.
    ''' </summary>
    Public Shared Function FieldToString(ByVal MyF As cLabelProp.VARIABLE_FIELD) As String
        Dim ris As String = ""
        Select Case MyF
            Case VARIABLE_FIELD.Description
                ris = "Description"
            Case VARIABLE_FIELD.ID
                ris = "ID"
            Case VARIABLE_FIELD.UM
                ris = "Unity Of Measurement"
            Case VARIABLE_FIELD.Value
                ris = "Value"
        End Select
        Return ris
    End Function
#End Region

#Region "Proprietà pubbliche"
    <Description("Text of the item.")> Public Property Text() As String
        Get
            Text = mControl.Text
        End Get
        Set(ByVal Value As String)
            mControl.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' While True (the default), the VariableID and VariableField setters leave Text alone.
    ''' Changing this flag does not refresh Text by itself.
    ''' </summary>
    <Description("Set the label as a constant string.")> Public Property IsConstant() As Boolean
        Get
            IsConstant = mIsConstant
        End Get
        Set(ByVal Value As Boolean)
            mIsConstant = Value
        End Set
    End Property
    <Description("Background color of the item.")> Public Overloads Property BackColor() As System.Drawing.Color
        Get
            BackColor = mControl.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Any background set through this property is also stored as NonAlarmColor, while
            ' setting NonAlarmColor directly does not change the visible background.
            mControl.BackColor = Value
            mNonAlarmColor = Value
        End Set
    End Property
    <Description("Background color of the item when an alarm is active on the linked variable (only for VariableField='Value').")> Public Property AlarmColor() As System.Drawing.Color
        Get
            AlarmColor = mAlarmColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mAlarmColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid, and copied by neither clone method; a copy takes its value
    ''' from the BackColor setter instead.
    ''' </summary>
    <Browsable(False)> Public Property NonAlarmColor() As System.Drawing.Color
        Get
            NonAlarmColor = mNonAlarmColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mNonAlarmColor = Value

        End Set
    End Property
    <Description("Text color of the item.")> Public Overloads Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = mControl.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mControl.ForeColor = Value
        End Set
    End Property
    <Description("Text font of the item")> Public Overloads Property Font() As System.Drawing.Font
        Get
            Font = mControl.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            mControl.Font = Value
        End Set
    End Property
    ''' <summary>
    ''' The cInputList converter turns this property into a drop-down list of mInput values in the
    ''' property grid.
    ''' </summary>
    <Description("ID of the variable linked to the item"), TypeConverter(GetType(cInputList))> Public Property VariableID() As String
        Get
            VariableID = mVariableID
        End Get
        Set(ByVal Value As String)
            mVariableID = Value
            If Not mIsConstant Then
                ' For a non-constant label the text becomes a placeholder, e.g. ID "T01" with
                ' field Description gives "T01 Description".
                mControl.Text = mVariableID & " " & FieldToString(mVariableField)
            End If
        End Set
    End Property
    <Description("Field of the variable linked to the item.")> Public Property VariableField() As cLabelProp.VARIABLE_FIELD
        Get
            VariableField = mVariableField
        End Get
        Set(ByVal Value As cLabelProp.VARIABLE_FIELD)
            mVariableField = Value
            If Not mIsConstant Then
                mControl.Text = mVariableID & " " & FieldToString(mVariableField)
            End If
        End Set
    End Property

#End Region

#Region "procedure pubbliche"
    ''' <summary>
    ''' Copies the label's settings into a control-free cLabelProperties. Name, Left, Top, Width and
    ''' Height come from the base class. The setters on the target only store values, so the copied
    ''' Text is kept as it is, and Font is the same Font instance as the label's.
    ''' </summary>
    Public Function CloneToLabelProperties() As cLabelProperties
        Dim NProp As New cLabelProperties()
        NProp.Name = Name
        NProp.Text = Text
        NProp.Left = Left
        NProp.Top = Top
        NProp.Width = Width
        NProp.Height = Height
        NProp.BackColor = BackColor
        NProp.ForeColor = ForeColor
        NProp.Font = Font
        NProp.IsConstant = IsConstant
        NProp.VariableField = VariableField
        NProp.VariableID = VariableID
        NProp.AlarmColor = AlarmColor
        Return NProp
    End Function
    ''' <summary>
    ''' Builds a second live label with its own Label control. IsConstant is copied before
    ''' VariableField and VariableID, so when the source is non-constant those setters replace the
    ''' copied Text with the placeholder, e.g. "T01 Value".
    ''' </summary>
    Public Function CloneToLabelProp() As cLabelProp
        Dim TNProp As New cLabelProp()
        TNProp.AlarmColor = AlarmColor
        ' Goes through the BackColor setter, so the copy's NonAlarmColor becomes the source's
        ' current background.
        TNProp.BackColor = BackColor
        TNProp.Font = Font
        TNProp.ForeColor = ForeColor
        TNProp.Height = Height
        TNProp.IsConstant = IsConstant
        TNProp.Left = Left
        TNProp.Name = Name
        TNProp.Text = Text
        TNProp.Top = Top
        TNProp.VariableField = VariableField
        TNProp.VariableID = VariableID
        TNProp.Width = Width
        Return TNProp
    End Function

    ''' <summary>
    ''' Satisfies the base-class contract by returning the label-specific snapshot.
    ''' </summary>
    Public Overrides Function CloneToProperties() As cControlProperties
        Return CloneToLabelProperties()
    End Function

    ''' <summary>
    ''' Satisfies the base-class contract by returning a new live label built by CloneToLabelProp.
    ''' </summary>
    Public Overrides Function Clone() As cControlProp
        Return CloneToLabelProp()
    End Function
#End Region


    Private mIsConstant As Boolean = True
    Private mVariableID As String = ""
    Private mVariableField As VARIABLE_FIELD = VARIABLE_FIELD.Value
    Private mAlarmColor As Drawing.Color = Drawing.Color.Red
    Private mNonAlarmColor As Drawing.Color = Drawing.Color.LimeGreen

    Public Event ApriRealTime(ByVal ID As String)
    Public Event ApriStorico(ByVal ID As String)
    Public Event ApriImmagine(ByVal ID As String)
    Public Event ApriProcedura(ByVal ID As String)
    Public Event ApriVarie(ByVal ID As String)
    Public Event ApriWebCam1(ByVal ID As String)
    Public Event ApriWebCam2(ByVal ID As String)
    Public Event ApriAllarmi(ByVal ID As String)
    Public Event ApriDispositivo(ByVal ID As String)

End Class
''' <summary>
''' Serializable holder for a label's settings without a control, stored as a blob by
''' cListaSinottici. Its setters only store values, so no placeholder text is ever produced here.
''' </summary>
<Serializable()> Public Class cLabelProperties
    Inherits cControlProperties
    ''' <summary>
    ''' mText, the colours and mFont have no initializer, so they stay Nothing or Color.Empty until
    ''' set; the other defaults match those in cLabelProp.
    ''' </summary>
    Dim mText As String
    Dim mBackColor As Drawing.Color
    Dim mForeColor As Drawing.Color
    Dim mFont As Drawing.Font
    Dim mIsConstant As Boolean = True
    Dim mVariableID As String = ""
    Dim mVariableField As cLabelProp.VARIABLE_FIELD = cLabelProp.VARIABLE_FIELD.Value
    Dim mAlarmColor As Drawing.Color = Drawing.Color.Red

    <Description("Text of the item.")> Public Property Text() As String
        Get
            Text = mText
        End Get
        Set(ByVal Value As String)
            mText = Value
        End Set
    End Property
    <Description("Set the label as a constant string.")> Public Property IsConstant() As Boolean
        Get
            IsConstant = mIsConstant
        End Get
        Set(ByVal Value As Boolean)
            mIsConstant = Value
        End Set
    End Property
    <Description("Background color of the item.")> Public Overloads Property BackColor() As System.Drawing.Color
        Get
            BackColor = mBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mBackColor = Value
        End Set
    End Property
    <Description("Background color of the item when an alarm is active on the linked variable (only for VariableField='Value').")> Public Property AlarmColor() As System.Drawing.Color
        Get
            AlarmColor = mAlarmColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mAlarmColor = Value
        End Set
    End Property
    <Description("Text color of the item.")> Public Overloads Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = mForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mForeColor = Value
        End Set
    End Property
    <Description("Text font of the item")> Public Overloads Property Font() As System.Drawing.Font
        Get
            Font = mFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            mFont = Value
        End Set
    End Property
    <Description("ID of the variable linked to the item"), TypeConverter(GetType(cInputList))> Public Property VariableID() As String
        Get
            VariableID = mVariableID
        End Get
        Set(ByVal Value As String)
            mVariableID = Value

        End Set
    End Property
    <Description("Field of the variable linked to the item.")> Public Property VariableField() As cLabelProp.VARIABLE_FIELD
        Get
            VariableField = mVariableField
        End Get
        Set(ByVal Value As cLabelProp.VARIABLE_FIELD)
            mVariableField = Value

        End Set
    End Property
    ''' <summary>
    ''' ritorna una nuova istanza del label property attuale
    ''' </summary>
    Public Function Clone() As cLabelProperties
        ' Returns the copy made by the shared CloneObject helper, typed as cLabelProperties.
        Return CloneObject(Of cLabelProperties)(Me)
    End Function
    ''' <summary>
    ''' Rebuilds a live cLabelProp from these settings. As in CloneToLabelProp, IsConstant is set
    ''' before VariableField and VariableID, so a non-constant entry ends up with placeholder text
    ''' instead of the stored Text.
    ''' </summary>
    Public Function CloneToCouple() As cLabelProp
        Dim NProp As New cLabelProp
        NProp.Name = Name
        NProp.Text = Text
        NProp.Left = Left
        NProp.Top = Top
        NProp.Width = Width
        NProp.Height = Height

        ' Setting BackColor on the new label also sets its NonAlarmColor to the stored background.
        NProp.BackColor = BackColor
        NProp.ForeColor = ForeColor
        NProp.AlarmColor = AlarmColor
        NProp.Font = Font
        NProp.IsConstant = IsConstant
        NProp.VariableField = VariableField
        NProp.VariableID = VariableID
        Return NProp
    End Function

End Class
''' <summary>
''' Type converter that offers the variable IDs held in mInput as the standard values of a string
''' property.
''' </summary>
Public Class cInputList
    Inherits StringConverter
    ''' <summary>
    ''' Shared, so every property that uses this converter sees the same list, and it is read again
    ''' each time the grid asks for values.
    ''' </summary>
    Public Shared mInput As New List(Of String)

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection

        Return New StandardValuesCollection(mInput)
    End Function
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

        Return True
    End Function
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        ' Exclusive means the grid offers a pick list only, with no free typing, so the list must
        ' be filled before a value can be chosen.
        Return True
    End Function

End Class
