' Serializable description of a webcam control, adding only the linked input ID and the camera
' choice to the base control properties. CloneToCouple turns it back into a live cWebCamProp,
' copying name, position, size and both fields. Clone copies the description itself through
' CloneObject.
Imports ClassiBase
Imports System.ComponentModel
Imports ConfigurazioneCanali
Imports GestioneUtenti
<Serializable()> _
Public Class cWebCamProperties
    Inherits cControlProperties

#Region "Private"
    Private mVariableID As String = ""
    Private mWebCam As cWebCamProp.WEBCAM_NUM = cWebCamProp.WEBCAM_NUM.WebCam1
#End Region

#Region "Public"
    <System.ComponentModel.Description("ID of the variable linked to the item."), _
    TypeConverter(GetType(cInputList))> _
    Public Property VariableID() As String
        Get
            Return mVariableID
        End Get
        Set(ByVal value As String)
            mVariableID = value
        End Set
    End Property

    <Description("WebCam of the variable.")> _
    Public Property WebCam() As cWebCamProp.WEBCAM_NUM
        Get
            Return mWebCam
        End Get
        Set(ByVal value As cWebCamProp.WEBCAM_NUM)
            mWebCam = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Shadows hides the base Clone rather than overriding it, so a call made through a
    ''' cControlProperties reference still runs the base version.
    ''' </summary>
    Public Shadows Function Clone() As cWebCamProperties
        Return CloneObject(Me)
    End Function

    Public Function CloneToCouple() As cWebCamProp
        Dim newCouple As New cWebCamProp

        newCouple.Name = Name
        newCouple.Left = Left
        newCouple.Top = Top
        newCouple.Width = Width
        newCouple.Height = Height
        newCouple.VariableID = VariableID
        newCouple.WebCam = WebCam

        Return newCouple
    End Function
End Class
