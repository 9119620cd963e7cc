' Carries the Add and Edit flags that GetState derives from whether an order ID exists.
Option Explicit On

Namespace PurchaseOrder.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean)
        _Add = Add
        _Edit = Edit
    End Sub
End Structure
End Namespace
