' Models one synoptic screen. It holds a description that also serves as its collection key, the
' name of a background image and the list of control descriptions placed on the screen. The
' Appartiene overloads and AppartieneAltro walk that control list and look up each linked input in
' a channel configuration. They then ask the user object whether it belongs to that input's
' groups, which yields counts of reachable and unreachable inputs. Labels flagged constant and
' button controls never take part in a count. Copies go through CloneObject, reached from both the
' typed Clone and the interface Clone.
Imports ClassiBase
<Serializable()> _
Public Class cSinottico
    Implements ClassiBase.IMyCollObj(Of String)

#Region "Private"
    Private mDescr As String
    Private mImmagine As String
    ''' <summary>
    ''' Starts as an empty list so the counting methods can loop over a new object. The Controls
    ''' setter can replace it, and a Nothing list would make those For Each loops throw.
    ''' </summary>
    Private mControls As New List(Of cControlProperties)
#End Region

#Region "Proprieta'"
    ''' <value>Nome del Sinottico da visualizzare</value>
    ''' <returns>Nome del Sinottico da visualizzare</returns>
    Public Property Descrizione() As String
        Get
            Return mDescr
        End Get
        Set(ByVal value As String)
            mDescr = value
        End Set
    End Property

    ''' <value>Immagine dello sfondo del Sinottico</value>
    ''' <returns>Immagine dello sfondo del Sinottico</returns>
    Public Property Immagine() As String
        Get
            Return mImmagine
        End Get
        Set(ByVal value As String)
            mImmagine = value
        End Set
    End Property

    Public Property Controls() As List(Of cControlProperties)
        Get
            Return mControls
        End Get
        Set(ByVal value As List(Of cControlProperties))
            mControls = value
        End Set
    End Property
#End Region

#Region "Metodi"
    ''' <summary>
    ''' Conta il numero di ingressi a cui ha accesso un utente
    ''' </summary>
    Public Function Appartiene(ByVal iConfCanali As ConfigurazioneCanali.cConfCanali, ByVal iUtente As GestioneUtenti.cUtente) As Integer
        Dim mNum As Integer = 0
        ' Stays True until some control's ID is found in iConfCanali.Tipi, whether or not the user
        ' may see that input. Only then is the counted total used instead of the fallback.
        Dim mNoControls As Boolean = True
        For Each mControl As cControlProperties In mControls
            If TypeOf mControl Is cLabelProperties Then
                Dim mLabel As cLabelProperties = CType(mControl, cLabelProperties)
                ' Labels flagged constant are skipped entirely, so they neither count nor clear
                ' mNoControls.
                If mLabel.IsConstant = False Then
                    If Not mLabel.VariableID Is Nothing And mLabel.VariableID <> "" Then
                        ' IDs that are absent from the configuration are ignored and leave
                        ' mNoControls unchanged.
                        If iConfCanali.Tipi.Contains(mLabel.VariableID) Then
                            mNoControls = False
                            Dim mIngresso As ConfigurazioneCanali.cIngresso = iConfCanali.Tipi.Item(mLabel.VariableID)
                            If iUtente.AppartieneForza(mIngresso.Gruppi) Then
                                mNum += 1
                            End If
                        End If
                    End If
                End If
            ElseIf TypeOf mControl Is cButtonProperties Then

            ElseIf TypeOf mControl Is cWebCamProperties Then
                ' Webcams are counted like variable labels, but they have no constant flag to
                ' check.
                Dim mWebCam As cWebCamProperties = CType(mControl, cWebCamProperties)
                If Not mWebCam.VariableID Is Nothing And mWebCam.VariableID <> "" Then
                    If iConfCanali.Tipi.Contains(mWebCam.VariableID) Then
                        mNoControls = False
                        Dim mIngresso As ConfigurazioneCanali.cIngresso = iConfCanali.Tipi.Item(mWebCam.VariableID)
                        If iUtente.AppartieneForza(mIngresso.Gruppi) Then
                            mNum += 1
                        End If
                    End If
                End If
            End If
        Next
        ' With no control tied to a known input the result is 1, not 0. For example, a screen
        ' holding only buttons returns 1. Labels on inputs A and B with the user in A's groups
        ' only return 1. The same labels with the user in neither group return 0.
        If mNoControls = True Then mNum = 1
        Return mNum
    End Function

    ''' <summary>
    ''' Same walk as the overload above, but against a cListaIngressi whose Tipi entries are
    ''' cMainIngresso objects. The rules, including the fallback to 1, are identical.
    ''' </summary>
    Public Function Appartiene(ByVal iConfCanali As ConfigurazioneCanali.cListaIngressi, ByVal iUtente As GestioneUtenti.cUtente) As Integer
        Dim mNum As Integer = 0
        Dim mNoControls As Boolean = True
        For Each mControl As cControlProperties In mControls
            If TypeOf mControl Is cLabelProperties Then
                Dim mLabel As cLabelProperties = CType(mControl, cLabelProperties)
                If mLabel.IsConstant = False Then
                    If Not mLabel.VariableID Is Nothing And mLabel.VariableID <> "" Then
                        If iConfCanali.Tipi.Contains(mLabel.VariableID) Then
                            mNoControls = False
                            Dim mIngresso As ConfigurazioneCanali.cMainIngresso = iConfCanali.Tipi.Item(mLabel.VariableID)
                            If iUtente.AppartieneForza(mIngresso.Gruppi) Then
                                mNum += 1
                            End If
                        End If
                    End If
                End If
            ElseIf TypeOf mControl Is cButtonProperties Then

            ElseIf TypeOf mControl Is cWebCamProperties Then
                Dim mWebCam As cWebCamProperties = CType(mControl, cWebCamProperties)
                If Not mWebCam.VariableID Is Nothing And mWebCam.VariableID <> "" Then
                    If iConfCanali.Tipi.Contains(mWebCam.VariableID) Then
                        mNoControls = False
                        Dim mIngresso As ConfigurazioneCanali.cMainIngresso = iConfCanali.Tipi.Item(mWebCam.VariableID)
                        If iUtente.AppartieneForza(mIngresso.Gruppi) Then
                            mNum += 1
                        End If
                    End If
                End If
            End If
        Next
        If mNoControls = True Then mNum = 1
        Return mNum
    End Function

    ''' <summary>
    ''' Counterpart of Appartiene: counts linked inputs known to the configuration whose groups do
    ''' not include the user. It has no fallback, so a screen without linked inputs gives 0. For
    ''' labels A and B with the user only in A's groups, this returns 1.
    ''' </summary>
    Public Function AppartieneAltro(ByVal iConfCanali As ConfigurazioneCanali.cConfCanali, ByVal iUtente As GestioneUtenti.cUtente) As Integer
        Dim mNum As Integer = 0
        For Each mControl As cControlProperties In mControls
            If TypeOf mControl Is cLabelProperties Then
                Dim mLabel As cLabelProperties = CType(mControl, cLabelProperties)
                If mLabel.IsConstant = False Then
                    If Not mLabel.VariableID Is Nothing And mLabel.VariableID <> "" Then
                        If iConfCanali.Tipi.Contains(mLabel.VariableID) Then
                            Dim mIngresso As ConfigurazioneCanali.cIngresso = iConfCanali.Tipi.Item(mLabel.VariableID)
                            If Not iUtente.AppartieneForza(mIngresso.Gruppi) Then
                                mNum += 1
                            End If
                        End If
                    End If
                End If
            ElseIf TypeOf mControl Is cWebCamProperties Then
                Dim mWebCam As cWebCamProperties = CType(mControl, cWebCamProperties)
                If Not mWebCam.VariableID Is Nothing And mWebCam.VariableID <> "" Then
                    If iConfCanali.Tipi.Contains(mWebCam.VariableID) Then
                        Dim mIngresso As ConfigurazioneCanali.cIngresso = iConfCanali.Tipi.Item(mWebCam.VariableID)
                        If Not iUtente.AppartieneForza(mIngresso.Gruppi) Then
                            mNum += 1
                        End If
                    End If
                End If
            End If
        Next
        Return mNum
    End Function
#End Region


    ''' <summary>
    ''' The key is the description itself, so two screens with the same Descrizione have equal keys,
    ''' and setting Descrizione changes the key.
    ''' </summary>
    Public ReadOnly Property Key() As String Implements ClassiBase.IMyCollObj(Of String).Key
        Get
            Return mDescr
        End Get
    End Property

    ''' <summary>
    ''' Private, so callers see only the typed Clone; a call made through the ICloneable interface
    ''' is routed there.
    ''' </summary>
    Private Function Clone1() As Object Implements ICloneable.Clone
        Return Clone()
    End Function
    Public Function Clone() As cSinottico
        Return CloneObject(Me)
    End Function
End Class
