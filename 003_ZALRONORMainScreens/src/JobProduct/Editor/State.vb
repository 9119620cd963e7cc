' Value type carrying the Add, Edit and HasNotProductOption flags, each fixed by the constructor
' because the properties are read-only.
Namespace JobProduct.Editor
Public Structure [State]
Public ReadOnly Property [Add] As Boolean
Public ReadOnly Property [Edit] As Boolean
Public ReadOnly Property [HasNotProductOption] As Boolean

Public Sub New([Add] As Boolean, [Edit] As Boolean, [HasNotProductOption] As Boolean)
    _Add = [Add]
    _Edit = [Edit]
    _HasNotProductOption = [HasNotProductOption]
End Sub
End Structure
End Namespace
