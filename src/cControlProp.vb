''' <summary>
''' Base for wrappers that expose a live WinForms control through editable properties. Name and the
''' four geometry values read and write the wrapped control directly. Subclasses add their own
''' settings and must supply both a detached snapshot and a typed copy. ICloneable is satisfied
''' privately by forwarding to the typed Clone.
''' </summary>
<Serializable()> _
Public MustInherit Class cControlProp
    Implements IControlProp
    Implements ICloneable

    ''' <summary>
    ''' Excluded from serialization, so after deserialization it is Nothing, and every
    ''' control-backed property throws a NullReferenceException until Control is assigned again.
    ''' </summary>
    <NonSerialized()> _
    Protected mControl As Control

    Public MustOverride Function CloneToProperties() As cControlProperties Implements IControlProp.CloneToProperties
    Public MustOverride Shadows Function Clone() As cControlProp

    <ComponentModel.Description("Name of the item.")> _
    Public Property Name() As String
        Get
            Return mControl.Name
        End Get
        Set(ByVal value As String)
            mControl.Name = value
        End Set
    End Property

    <ComponentModel.Description("Distance between the top margin of the item and the top margin of the form.")> _
    Public Property Top() As Integer
        Get
            Return mControl.Top
        End Get
        Set(ByVal value As Integer)
            mControl.Top = value
        End Set
    End Property

    <ComponentModel.Description("Distance between the left margin of the item and the left margin of the form.")> _
    Public Property Left() As Integer
        Get
            Return mControl.Left
        End Get
        Set(ByVal value As Integer)
            mControl.Left = value
        End Set
    End Property

    <ComponentModel.Description("Width of the item.")> _
    Public Property Width() As Integer
        Get
            Return mControl.Width
        End Get
        Set(ByVal value As Integer)
            mControl.Width = value
        End Set
    End Property

    <ComponentModel.Description("Height of the item.")> _
    Public Property Height() As Integer
        Get
            Return mControl.Height
        End Get
        Set(ByVal value As Integer)
            mControl.Height = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves mControl Nothing, so a subclass must assign it before any property is used.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal iControl As Control)
        mControl = iControl
    End Sub

    <ComponentModel.Browsable(False)> _
    Public Property Control() As Control
        Get
            Return mControl
        End Get
        Set(ByVal value As Control)
            mControl = value
        End Set
    End Property

    ''' <summary>
    ''' Being private, this is reached only through an ICloneable reference, and it dispatches to
    ''' the subclass's typed Clone.
    ''' </summary>
    Private Function Clone1() As Object Implements System.ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
