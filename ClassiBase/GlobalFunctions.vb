Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Copies and byte forms of serializable objects, through binary serialization.
''' </summary>
Public Module GlobalFunctions
    ''' <summary>
    ''' Deep copy: every object reachable from iObj is copied too.
    ''' </summary>
    Public Function CloneObject(Of T)(ByVal iObj As T) As T
        Return CType(Deserialize(Serialize(iObj)), T)
    End Function

    Public Function Serialize(ByVal iObj As Object) As Byte()
        Using ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, iObj)
            Return ms.ToArray
        End Using
    End Function

    Public Function Deserialize(ByVal iBytes As Byte()) As Object
        Using ms As New MemoryStream(iBytes)
            Dim bf As New BinaryFormatter
            Return bf.Deserialize(ms)
        End Using
    End Function
End Module
