Imports System.ComponentModel

''' <summary>
''' Drop-down source for Synoptic in the property grid: the synoptics that the user may open,
''' filled by fConfSinotticiClass.
''' </summary>
Public Class cSynList
    Inherits StringConverter
    Public Shared mSyn As New List(Of String)

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(mSyn)
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class

''' <summary>
''' Drop-down source for OutputID in the property grid: the outputs that the user may set,
''' filled by fConfSinotticiClass.
''' </summary>
Public Class cOutputList
    Inherits StringConverter
    Public Shared mOut As New List(Of String)

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(mOut)
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class

''' <summary>
''' Converter of TargetID: no list is offered, the name of the target is typed in.
''' </summary>
Public Class cTextBoxList
    Inherits StringConverter
End Class
