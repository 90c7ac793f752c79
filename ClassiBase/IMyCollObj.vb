''' <summary>
''' An item of a cMyTableCollPlus, kept there under its Key.
''' </summary>
Public Interface IMyCollObj(Of K)
    Inherits ICloneable
    ReadOnly Property Key() As K
End Interface

''' <summary>
''' The dialog that cFormClassPlus opens to create or change one item.
''' </summary>
Public Interface IMyFormObj(Of T)
    ''' <summary>
    ''' The item handed in before the dialog opens, read back after OK.
    ''' </summary>
    Property MyCollObj() As T
    ''' <summary>
    ''' True when the dialog edits an existing item, False for a new item or a copy.
    ''' </summary>
    Property Modifica() As Boolean
End Interface
