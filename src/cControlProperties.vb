''' <summary>
''' Stores a control's name and geometry in plain fields with no control attached, so it survives
''' serialization and serves as the base snapshot type for the subclasses. Cloning goes through
''' CloneObject, and the ICloneable entry point forwards to the typed Clone.
''' </summary>
<Serializable()> _
Public Class cControlProperties
    Implements ICloneable
    Implements IControlProperties

    Private mName As String
    Private mTop As Integer
    Private mLeft As Integer
    Private mWidth As Integer
    Private mHeight As Integer

    <ComponentModel.Description("Name of the item.")> _
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    <ComponentModel.Description("Distance between the top margin of the item and the top margin of the form.")> _
    Public Property Top() As Integer
        Get
            Return mTop
        End Get
        Set(ByVal value As Integer)
            mTop = value
        End Set
    End Property

    <ComponentModel.Description("Distance between the left margin of the item and the left margin of the form.")> _
    Public Property Left() As Integer
        Get
            Return mLeft
        End Get
        Set(ByVal value As Integer)
            mLeft = value
        End Set
    End Property

    <ComponentModel.Description("Width of the item.")> _
    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            mWidth = value
        End Set
    End Property

    <ComponentModel.Description("Height of the item.")> _
    Public Property Height() As Integer
        Get
            Return mHeight
        End Get
        Set(ByVal value As Integer)
            mHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Routing through Me.Clone lets a subclass override take effect for ICloneable callers; a
    ''' subclass that only overloads Clone is not reached this way.
    ''' </summary>
    Public Function CloneMe() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

    ''' <summary>
    ''' Overridable and typed, so callers get a cControlProperties without casting; the result is
    ''' whatever CloneObject produces for the runtime instance.
    ''' </summary>
    Public Overridable Shadows Function Clone() As cControlProperties
        Return ClassiBase.GlobalFunctions.CloneObject(Me)
    End Function

End Class
