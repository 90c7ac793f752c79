' Wraps a webcam control on a synoptic at design time and at runtime. It owns a PictureBox created
' in the constructor and holds the linked input ID, the choice between two cameras and the
' connection settings. It also forwards download results from an attached cWebCam as its own
' events. ImpostaMenu and ImpostaToolTip decorate the PictureBox, and the Shot menu item raises
' ApriShot with the linked ID. CloneToWebCamProperties produces the serializable cWebCamProperties
' description, and CloneToWebCamProp produces a new instance with its own PictureBox. Both copy
' only name, position, size, VariableID and WebCam.
Imports ClassiBase
Imports System.ComponentModel
Imports WebCam
Imports ConfigurazioneCanali
<Serializable()> _
Public Class cWebCamProp
    Inherits cControlProp

#Region "Enum"
    <Serializable()> _
    Public Enum WEBCAM_NUM As Integer
        WebCam1 = 0
        WebCam2 = 1
    End Enum
    Public Event ApriShot(ByVal sender As Object, ByVal ID As String)
#End Region

#Region "Private"
    Private mVariableID As String = ""
    Private mWebCam As WEBCAM_NUM = WEBCAM_NUM.WebCam1

    'Webcam Properties
    Private mWebCamClass As cWebCam
    ''' <summary>
    ''' The connection fields from here on are hidden from the property grid by Browsable(False),
    ''' and neither clone method copies them.
    ''' </summary>
    Private mHandler As Integer
    Private mIsNetwork As Boolean = False
    Private mIsEnabled As Boolean = False

    Private mImageUri As String = ""
    Private mAbilitaCredenziali As Boolean
    Private mUserName As String = ""
    Private mPassword As String = ""
    Private mDomain As String = ""
    Private mRate As Integer = 100
    Private mLastUpdate As DateTime
    Private mDownloadComplete As Boolean

    ''' <summary>
    ''' The menu, tooltip and menu item are excluded from serialization. After deserialization they
    ''' are Nothing until ImpostaMenu or ImpostaToolTip runs again.
    ''' </summary>
    <NonSerialized()> Private MyMenu As ContextMenuStrip
    <NonSerialized()> Private mToolTip As ToolTip
    <NonSerialized()> Private TSIShot As ToolStripMenuItem

    ''' <summary>
    ''' Handles clicks on the Shot menu item. It reads mVariableID at click time, so listeners
    ''' receive the current link, not the one set when the menu was built.
    ''' </summary>
    Private Sub ClickShot(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ApriShot(Me, mVariableID)
    End Sub
#End Region

#Region "Public"
    ''' <summary>
    ''' The property grid edits this value through the cInputList type converter.
    ''' </summary>
    <TypeConverter(GetType(cInputList)), _
    System.ComponentModel.Description("ID of the variable linked to the item.")> _
    Public Property VariableID() As String
        Get
            Return mVariableID
        End Get
        Set(ByVal value As String)
            mVariableID = value
        End Set
    End Property

    <Description("WebCam of the variable.")> _
    Public Property WebCam() As WEBCAM_NUM
        Get
            Return mWebCam
        End Get
        Set(ByVal value As WEBCAM_NUM)
            mWebCam = value
        End Set
    End Property

#Region "DA CONTROL PROPS"
    <Browsable(False)> _
    Public Property WebCamClass() As cWebCam
        Get
            Return mWebCamClass
        End Get
        Set(ByVal value As cWebCam)
            mWebCamClass = value
            ' Subscribes to the camera's download events on every set. The value must not be
            ' Nothing, because AddHandler needs an instance. A camera assigned earlier keeps these
            ' handlers and still forwards through this object.
            AddHandler mWebCamClass.DownloadComplete, AddressOf MyEvDownloadComplete
            AddHandler mWebCamClass.DownloadError, AddressOf MyEvDownloadError
        End Set
    End Property

    <Browsable(False)> _
    Public Property Handler() As Integer
        Get
            Return mHandler
        End Get
        Set(ByVal value As Integer)
            mHandler = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property IsNetwork() As Boolean
        Get
            Return mIsNetwork
        End Get
        Set(ByVal value As Boolean)
            mIsNetwork = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property IsEnabled() As Boolean
        Get
            Return mIsEnabled
        End Get
        Set(ByVal value As Boolean)
            mIsEnabled = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property ImageUri() As String
        Get
            Return mImageUri
        End Get
        Set(ByVal value As String)
            mImageUri = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Rate() As Integer
        Get
            Return mRate
        End Get
        Set(ByVal value As Integer)
            mRate = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property AbilitaCredenziali() As Boolean
        Get
            Return mAbilitaCredenziali
        End Get
        Set(ByVal value As Boolean)
            mAbilitaCredenziali = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            mPassword = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Domain() As String
        Get
            Return mDomain
        End Get
        Set(ByVal value As String)
            mDomain = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property LastUpdate() As DateTime
        Get
            Return mLastUpdate
        End Get
        Set(ByVal value As DateTime)
            mLastUpdate = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property DownloadComplete() As Boolean
        Get
            Return mDownloadComplete
        End Get
        Set(ByVal value As Boolean)
            mDownloadComplete = value
        End Set
    End Property
#End Region
#End Region

#Region "Metodi"
    ''' <summary>
    ''' Creates the ToolTip on the first call and updates its text on later ones. Call it only
    ''' after the constructor has created mControl.
    ''' </summary>
    Public Sub ImpostaToolTip(ByVal iDescr As String)
        If mToolTip Is Nothing Then mToolTip = New ToolTip
        mToolTip.SetToolTip(mControl, iDescr)
    End Sub

    ''' <summary>
    ''' Builds a new menu on each call and releases the one built before; Clear only empties the
    ''' new strip. The menu becomes the PictureBox's context menu.
    ''' </summary>
    Public Sub ImpostaMenu()
        If MyMenu IsNot Nothing Then MyMenu.Dispose()
        MyMenu = New ContextMenuStrip
        MyMenu.Items.Clear()
        ' Adding text to a ContextMenuStrip creates a ToolStripMenuItem, which is why this cast
        ' succeeds.
        TSIShot = CType(MyMenu.Items.Add("Shot"), ToolStripMenuItem)
        ' ClickShot raises ApriShot, so anyone listening to ApriShot on this object receives the
        ' Shot clicks.
        AddHandler TSIShot.Click, AddressOf ClickShot
        mControl.ContextMenuStrip = MyMenu
    End Sub
#End Region

    Public Sub New()
        ' The PictureBox is stored in the base-class field mControl, which is why the casts below
        ' are needed to reach PictureBox members. It starts stretched over an image from the
        ' project resources.
        mControl = New PictureBox
        CType(mControl, PictureBox).SizeMode = PictureBoxSizeMode.StretchImage
        CType(mControl, PictureBox).Image = My.Resources.Setup_LogoRALRAVIK
    End Sub

#Region "EVENTI"
    ''' <summary>
    ''' Re-raises the event with Me as sender, so listeners can tell which control the download
    ''' belongs to. The stream is passed on by reference unchanged.
    ''' </summary>
    Private Sub MyEvDownloadComplete(ByVal sender As Object, ByRef ms As System.IO.MemoryStream)
        RaiseEvent EvDownloadComplete(Me, ms)
    End Sub

    Private Sub MyEvDownloadError(ByVal sender As Object, ByRef Ex As System.Exception)
        RaiseEvent EvDownloadError(Me, Ex)
    End Sub
#End Region

    Public Event EvDownloadComplete(ByVal sender As Object, ByRef ms As System.IO.MemoryStream)
    Public Event EvDownloadError(ByVal sender As Object, ByRef Ex As System.Exception)

    ''' <summary>
    ''' Only the layout and link fields are carried over. Handler, the camera settings, the
    ''' credentials and the attached cWebCam are left out.
    ''' </summary>
    Public Function CloneToWebCamProperties() As cWebCamProperties
        Dim newcWebCamProperties As New cWebCamProperties
        newcWebCamProperties.Name = Name
        newcWebCamProperties.Left = Left
        newcWebCamProperties.Top = Top
        newcWebCamProperties.Width = Width
        newcWebCamProperties.Height = Height
        newcWebCamProperties.VariableID = VariableID
        newcWebCamProperties.WebCam = WebCam
        Return newcWebCamProperties
    End Function

    ''' <summary>
    ''' Goes through New, so the copy gets its own PictureBox and default camera settings instead of
    ''' sharing the original's.
    ''' </summary>
    Public Function CloneToWebCamProp() As cWebCamProp
        Dim newcWebCamProp As New cWebCamProp()
        newcWebCamProp.Height = Height
        newcWebCamProp.Left = Left
        newcWebCamProp.Name = Name
        newcWebCamProp.Top = Top
        newcWebCamProp.VariableID = VariableID
        newcWebCamProp.WebCam = WebCam
        newcWebCamProp.Width = Width
        Return newcWebCamProp
    End Function

    ''' <summary>
    ''' These overrides let code holding a cControlProp get the matching description or copy without
    ''' knowing it is a webcam.
    ''' </summary>
    Public Overrides Function CloneToProperties() As cControlProperties
        Return CloneToWebCamProperties()
    End Function

    Public Overrides Function Clone() As cControlProp
        Return CloneToWebCamProp()
    End Function

End Class
