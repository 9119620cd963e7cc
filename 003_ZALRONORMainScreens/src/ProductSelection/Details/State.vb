' An immutable pair of Add and Edit flags, set only through the constructor; as a structure, each
' copy keeps its own values.
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace ProductSelection.Details

Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

#Region " Debugger Browsable Never Region "


    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)

        Me.Add = Add
        Me.Edit = Edit
    End Sub

#End Region


End Structure

End Namespace
