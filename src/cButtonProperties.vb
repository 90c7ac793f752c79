''' <summary>
''' Holds a serializable, control-free snapshot of a button's settings, mirroring each editable
''' value of cButtonProp in plain fields. Because nothing here refers to a live Button, the whole
''' object can pass through the serialization-based copy that Clone uses. CloneToCouple reverses
''' CloneToButtonProperties: it builds a fresh cButtonProp and pushes each stored value onto its new
''' Button, so a snapshot can be turned back into a working control.
''' </summary>
<Serializable()> _
Public Class cButtonProperties
    Inherits cControlProperties

    ''' <summary>
    ''' Text, Synoptic and Font start as Nothing and the colors as Color.Empty; if they are never
    ''' set, CloneToCouple copies these defaults onto the Button unchanged.
    ''' </summary>
    Private mText As String
    Private mBackColor As Color
    Private mForeColor As Color
    Private mFont As Font
    Private mSynoptic As String
    Private mSameWindow As Boolean
    ''' <summary>
    ''' These defaults match cButtonProp's fields, so a snapshot that was never filled in carries
    ''' the same Open_Synoptic action and empty output settings as a new button.
    ''' </summary>
    Private mAction As cButtonProp.BUTTON_ACTION = cButtonProp.BUTTON_ACTION.Open_Synoptic
    Private mOutputID As String = ""
    Private mOutputValue As Single = 0
    Private mTargetID As String = ""
    Private mValueFromTarget As Boolean = False

    <ComponentModel.Description("Text of the item.")> _
    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    <ComponentModel.Description("Background color of the item.")> _
    Public Property BackColor() As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal value As Color)
            mBackColor = value
        End Set
    End Property

    <ComponentModel.Description("Text color of the item.")> _
    Public Property ForeColor() As Color
        Get
            Return mForeColor
        End Get
        Set(ByVal value As Color)
            mForeColor = value
        End Set
    End Property

    <ComponentModel.Description("Text font of the item")> _
    Public Property Font() As Font
        Get
            Return mFont
        End Get
        Set(ByVal value As Font)
            mFont = value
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

    <ComponentModel.Description("Set if the button opens the synoptic in the same window or in a new one.")> _
    Public Property SameWindow() As Boolean
        Get
            Return mSameWindow
        End Get
        Set(ByVal value As Boolean)
            mSameWindow = value
        End Set
    End Property

    <ComponentModel.Description("Action of the button.")> _
    Public Property Action() As cButtonProp.BUTTON_ACTION
        Get
            Return mAction
        End Get
        Set(ByVal value As cButtonProp.BUTTON_ACTION)
            mAction = value
        End Set
    End Property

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

    <ComponentModel.Description("Value that the button sets for the Output.")> _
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
    ''' Declared with Overloads, not Overrides, so it is chosen only when the variable is typed
    ''' cButtonProperties; calls through a cControlProperties reference or ICloneable reach the base
    ''' Clone instead, which also hands Me to CloneObject.
    ''' </summary>
    Public Overloads Function Clone() As cButtonProperties
        Return ClassiBase.GlobalFunctions.CloneObject(Me)
    End Function

    ''' <summary>
    ''' The new wrapper's constructor has already created its Button and wired it for clicks before
    ''' any value is assigned, and its ButtonClick event starts with no subscribers.
    ''' </summary>
    Public Function CloneToCouple() As cButtonProp
        Dim ButtonProp As New cButtonProp

        ButtonProp.Name = Me.Name
        ButtonProp.Text = Me.Text
        ButtonProp.Left = Me.Left
        ButtonProp.Top = Me.Top
        ButtonProp.Width = Me.Width
        ButtonProp.Height = Me.Height

        ButtonProp.BackColor = Me.BackColor
        ButtonProp.ForeColor = Me.ForeColor
        ButtonProp.Font = Me.Font
        ' Synoptic, Action and the output settings land in the wrapper's own fields rather than on
        ' the Button.
        ButtonProp.Synoptic = Me.Synoptic
        ButtonProp.SameWindow = Me.SameWindow
        ButtonProp.Action = Me.Action
        ButtonProp.OutputID = Me.OutputID
        ButtonProp.OutputValue = Me.OutputValue
        ButtonProp.TargetID = Me.TargetID
        ButtonProp.ValueFromTarget = Me.ValueFromTarget

        Return ButtonProp
    End Function

End Class
