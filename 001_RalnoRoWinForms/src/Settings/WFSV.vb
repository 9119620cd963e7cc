Imports RalnoRo.WinForms.Security

Namespace Settings
    ''' <summary>
    ''' Framework-wide settings and state shared by every screen.
    ''' </summary>
    Public NotInheritable Class WFSV
        ''' <summary>
        ''' While True, the controls raise none of their change events, so screens can load values
        ''' without their handlers running.
        ''' </summary>
        Public Shared Property IsSuppressEvents As Boolean = False

        Public Shared Property CurrentUser As User

        Public Shared ReadOnly Property IsUserLoggedIn As Boolean
            Get
                Return CurrentUser IsNot Nothing
            End Get
        End Property

        Public Shared Property AppTitle As String = ""
        Public Shared Property IsAutoCollapseFilterPanel As Boolean = False
        Public Shared Property IsAutoCollapseLeftMenu As Boolean = False

        Public Shared Property CloseTabKeys As Keys = Keys.F4
        Public Shared Property CloseTabModifiers As Keys = Keys.Control
        Public Shared Property NextTabKeys As Keys = Keys.Tab
        Public Shared Property NextTabModifiers As Keys = Keys.Control
        Public Shared Property PrevTabKeys As Keys = Keys.Tab
        Public Shared Property PrevTabModifiers As Keys = Keys.Control Or Keys.Shift

        Public Shared Property PersistentSettings As New PersistentSettings
    End Class

    ''' <summary>
    ''' What the login screens remember from the last sign-in, kept for the running session.
    ''' </summary>
    Public Class PersistentSettings
        Public Property LastAppInstance As Integer?
        Public Property LastDatabaseServer As String
        Public Property LastDatabase As String
    End Class
End Namespace
