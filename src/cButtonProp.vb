''' <summary>
''' Wraps a WinForms Button so that its layout, appearance and click behaviour can be edited as
''' plain properties, for instance in a property grid. Text, colors, font and the inherited geometry
''' read and write the live Button, while the synoptic, action and output settings live in private
''' fields. Clicks on the Button are raised again as ButtonClick, with the wrapper as sender.
''' CloneToButtonProperties snapshots every value into a detached cButtonProperties, and
''' CloneToButtonProp builds a new wrapper with its own Button.
''' </summary>
<Serializable()> _
Public Class cButtonProp
    Inherits cControlProp

    Public Sub New()
        ' The base field must be set before any property is touched, because Name, Text, Top and
        ' the rest all forward to it; the parameterless base constructor leaves it Nothing.
        mControl = New Button
        CType(MyBase.mControl, Button).UseVisualStyleBackColor = True
        ' Each instance wires its own handler, so a copy made by CloneToButtonProp gets a separate
        ' Button and handler but none of this instance's ButtonClick subscribers.
        AddHandler mControl.Click, AddressOf MyButtonClick
    End Sub

    Public Event ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub MyButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Subscribers receive the wrapper rather than the Button as sender, so they can read
        ' Action, OutputID and the other settings from it directly.
        RaiseEvent ButtonClick(Me, e)
    End Sub

    <ComponentModel.Description("Text of the item.")> _
    Public Property Text() As String
        Get
            Return mControl.Text
        End Get
        Set(ByVal value As String)
            mControl.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Synoptic starts as an empty string here, but a fresh cButtonProperties starts it as Nothing,
    ''' so the two differ until values are copied across.
    ''' </summary>
    Private mSynoptic As String = ""
    Private mSameWindow As Boolean

    <ComponentModel.Description("Set if the button opens the synoptic in the same window or in a new one.")> _
    Public Property SameWindow() As Boolean
        Get
            Return mSameWindow
        End Get
        Set(ByVal value As Boolean)
            mSameWindow = value
        End Set
    End Property

    <ComponentModel.Description("Background color of the item.")> _
    Public Property BackColor() As Color
        Get
            Return mControl.BackColor
        End Get
        Set(ByVal value As Color)
            mControl.BackColor = value
        End Set
    End Property

    <ComponentModel.Description("Text color of the item.")> _
    Public Property ForeColor() As Color
        Get
            Return mControl.ForeColor
        End Get
        Set(ByVal value As Color)
            mControl.ForeColor = value
        End Set
    End Property

    <ComponentModel.Description("Text font of the item")> _
    Public Property Font() As Font
        Get
            Return mControl.Font
        End Get
        Set(ByVal value As Font)
            mControl.Font = value
        End Set
    End Property

    <ComponentModel.TypeConverter(GetType(cSynList)), _
    ComponentModel.Description("Name of the Synoptic that the button opens.")> _
    Public Property Synoptic() As String
        Get
            Return mSynoptic
        End Get
        Set(ByVal value As String)
            mSynoptic = value
        End Set
    End Property

    ''' <summary>
    ''' Members take the implicit values 0 to 4 in declaration order, and a serialized mAction is
    ''' stored by that number, so inserting or reordering members changes what saved data reads back
    ''' as.
    ''' </summary>
    <Serializable()> _
    Public Enum BUTTON_ACTION
        Open_Synoptic
        Set_Output
        Close_DO
        Open_DO
        Close_DO_MS
    End Enum

    Private mAction As BUTTON_ACTION = BUTTON_ACTION.Open_Synoptic
    Private mOutputID As String = ""
    Private mOutputValue As Single = 0
    Private mTargetID As String = ""
    Private mValueFromTarget As Boolean = False

    <ComponentModel.Description("Action of the button.")> _
    Public Property Action() As BUTTON_ACTION
        Get
            Return mAction
        End Get
        Set(ByVal value As BUTTON_ACTION)
            mAction = value
        End Set
    End Property

    ''' <summary>
    ''' The named converter supplies the editing behaviour the property grid uses for this string;
    ''' the stored value is still only the ID text.
    ''' </summary>
    <ComponentModel.Description("ID of the Output that the button sets.")> _
    <ComponentModel.TypeConverter(GetType(cOutputList))>
    Public Property OutputID() As String
        Get
            Return mOutputID
        End Get
        Set(ByVal value As String)
            mOutputID = value
        End Set
    End Property

    <System.ComponentModel.Description("Value that the button sets for the Output.")> _
    Public Property OutputValue() As Single
        Get
            Return mOutputValue
        End Get
        Set(ByVal value As Single)
            mOutputValue = value
        End Set
    End Property

    <ComponentModel.Description("TextBox that sets the value for the Output.")> _
    <ComponentModel.TypeConverter((GetType(cTextBoxList)))>
    Public Property TargetID() As String
        Get
            Return mTargetID
        End Get
        Set(ByVal value As String)
            mTargetID = value
        End Set
    End Property

    <ComponentModel.Description("Sets if the value for the Output is taken from a control specified by TargetID.")> _
    Public Property ValueFromTarget() As Boolean
        Get
            Return mValueFromTarget
        End Get
        Set(ByVal value As Boolean)
            mValueFromTarget = value
        End Set
    End Property

    ''' <summary>
    ''' Produces a snapshot of plain values with no Button behind it; Name and geometry come through
    ''' the base properties and so from the live control.
    ''' </summary>
    Public Function CloneToButtonProperties() As cButtonProperties
        Dim iButtonProp As New cButtonProperties

        iButtonProp.Name = Me.Name
        iButtonProp.Text = Me.Text
        iButtonProp.Left = Me.Left
        iButtonProp.Top = Me.Top
        iButtonProp.Width = Me.Width
        iButtonProp.Height = Me.Height
        iButtonProp.BackColor = Me.BackColor
        iButtonProp.ForeColor = Me.ForeColor
        iButtonProp.Font = Me.Font
        iButtonProp.Synoptic = Me.Synoptic
        iButtonProp.SameWindow = Me.SameWindow
        iButtonProp.Action = Me.Action
        iButtonProp.OutputID = Me.OutputID
        iButtonProp.OutputValue = Me.OutputValue
        iButtonProp.TargetID = Me.TargetID
        iButtonProp.ValueFromTarget = Me.ValueFromTarget

        Return iButtonProp
    End Function

    ''' <summary>
    ''' The new wrapper runs its own constructor first, so it owns a separate Button, and each value
    ''' here is assigned onto that new control.
    ''' </summary>
    Public Function CloneToButtonProp() As cButtonProp
        Dim ButtonProp As New cButtonProp

        ButtonProp.BackColor = Me.BackColor
        ButtonProp.Font = Me.Font
        ButtonProp.ForeColor = Me.ForeColor
        ButtonProp.Height = Me.Height
        ButtonProp.Left = Me.Left
        ButtonProp.Name = Me.Name
        ButtonProp.Text = Me.Text
        ButtonProp.Top = Me.Top
        ButtonProp.Synoptic = Me.Synoptic
        ButtonProp.SameWindow = Me.SameWindow
        ButtonProp.Width = Me.Width
        ButtonProp.Action = Me.Action
        ButtonProp.OutputID = Me.OutputID
        ButtonProp.OutputValue = Me.OutputValue
        ButtonProp.TargetID = Me.TargetID
        ButtonProp.ValueFromTarget = Me.ValueFromTarget

        Return ButtonProp
    End Function

    ''' <summary>
    ''' These overrides let callers that hold only a cControlProp get the button-specific snapshot
    ''' or copy without knowing the concrete type.
    ''' </summary>
    Public Overrides Function CloneToProperties() As cControlProperties
        Return CloneToButtonProperties()
    End Function

    Public Overrides Function Clone() As cControlProp
        Return CloneToButtonProp()
    End Function

End Class
