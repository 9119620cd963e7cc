' Immutable snapshot of five flags for the product details screen: add or edit mode, whether no
' product option exists, and consumable status. Each flag is set only by the constructor.
Namespace Product.Details
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoProductOption As Boolean
        Public ReadOnly Property IsConsumable As Boolean
        ''' <summary>
        ''' This is a separate argument, and the constructor doesn't force it to be the opposite of
        ''' IsConsumable.
        ''' </summary>
        Public ReadOnly Property IsNotConsumable As Boolean

        Public Sub New(ByVal Add As Boolean,
                      ByVal Edit As Boolean,
                      ByVal HasNoProductOption As Boolean,
                      ByVal IsConsumable As Boolean,
                      ByVal IsNotConsumable As Boolean)

            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoProductOption = HasNoProductOption
            Me.IsConsumable = IsConsumable
            Me.IsNotConsumable = IsNotConsumable
        End Sub
    End Structure
End Namespace
