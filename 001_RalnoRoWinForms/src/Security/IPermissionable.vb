Imports RalnoRo.WinForms.Helpers

Namespace Security
    ''' <summary>
    ''' A control whose shown, enabled and read-only state follows its ControlPermissionHelper.
    ''' </summary>
    Public Interface IPermissionable
        ReadOnly Property ControlPermissionHelper As ControlPermissionHelper
        Sub ApplyPermissionType()
    End Interface
End Namespace
