' Handles cell edits in the timesheet list grid. When the team member cell gets a value, it looks
' up that user through the data layer and copies the user's team role name and ID into the same
' grid row. A failed lookup or a result that is not exactly one row returns an error result
' instead of a success result.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace Timesheet.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Grid_CellValueChanged(sender As Object, row As GridRow, column As GridColumn) As ICustomMethodResult
            Dim Fields = _cfg.Fields

            ' The column is matched by reference against the configured column object, so edits in
            ' any other column fall straight through to success.
            If column Is Fields.Grid_Columns.TeamMemberUID Then

                ' Clearing the member leaves the existing role values in place and still returns
                ' success.
                If row.Value(Fields.Grid_Columns.TeamMemberUID) IsNot Nothing Then
                    'Set TeamRole from DBUser table
                    Dim dbusercacheitem As Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(row.Value(Fields.Grid_Columns.TeamMemberUID))

                    ' The first error result covers a lookup that failed outright. The second
                    ' covers a lookup that did not return exactly one user row.
                    If Not dbusercacheitem.Success Then
                        Return New CustomMethodError(dbusercacheitem, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Custom\Timesheet.List\CustomMethods.vb", "Grid_CellValueChanged")
                    ElseIf Not dbusercacheitem.IsSingleRow Then
                        Return New CustomMethodDataError(dbusercacheitem, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Custom\Timesheet.List\CustomMethods.vb", "Grid_CellValueChanged")

                    Else
                        ' Both values come from the single row that IsSingleRow guarantees. The
                        ' role ID is read as a nullable Integer, so a missing role is written to
                        ' the cell as Nothing.
                        row.Value(Fields.Grid_Columns.TeamRoleName) = dbusercacheitem.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.TEAMROLENAME)
                        row.Value(Fields.Grid_Columns.TeamRoleID) = dbusercacheitem.Data.Rows(0).Field(Of Integer?)(Silos.DBUser.Fields.TEAMROLEID)
                    End If


                End If


            End If

            Return New CustomMethodSuccess()
        End Function


    End Class
End Namespace
