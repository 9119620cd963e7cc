Namespace Location.Editor
''' <summary>
''' Immutable screen flags, fixed at construction.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoPostcode As Boolean

    ''' <summary>
    ''' A default State, such as Nothing, skips this constructor and leaves every flag False.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoPostcode As Boolean)
        ' Assigns the ReadOnly auto-properties through their underscore-prefixed backing fields.
        _Add = Add
        _Edit = Edit
        _HasNoPostcode = HasNoPostcode
    End Sub
End Structure
End Namespace
