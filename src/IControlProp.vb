''' <summary>
''' A settings object backed by a live control, which gives its stored form.
''' </summary>
Public Interface IControlProp
    Function CloneToProperties() As cControlProperties
End Interface

''' <summary>
''' The stored form of a control's settings.
''' </summary>
Public Interface IControlProperties
End Interface
