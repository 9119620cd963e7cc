' Immutable pair of flags built by BusinessLogic.GetState: Add when there is no stock ID, Edit
' otherwise.
Imports RalnoRo.WinForms.Security

Namespace Stock_Move.Editor
Public Structure State
  ReadOnly Property Add As Boolean
  ReadOnly Property Edit As Boolean
  Sub New (ByVal Add As Boolean, ByVal Edit As Boolean)
    Me.Add = Add
    Me.Edit = Edit
  End Sub
End Structure

End Namespace
