' Loads the remote-server list into the grid. Refresh_Grid fetches the rows into
' Grid_DATA.CacheItem and throws ScreenDataException on failure, which Configuration.Refresh
' converts into abort-and-close. It then adds status columns, merges any pending grid error rows,
' hands the table to the grid and applies permissions.
Imports System.Windows.Forms
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls

Namespace RemoteServer.List

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' load the data (via a data layer call)
                Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.RemoteServer.[Get](Nothing, Nothing)

                If Not Grid_DATA.CacheItem.Success Then
                    ' Throwing here stops the method before any grid state is changed.
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False)
                End If

                ' The Write permission is only recorded here; ApplyPermissionType at the end puts
                ' it into effect.
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Write

                Dim gridTable As Data.DataTable = Grid_DATA.CacheItem.Data

                ' The added columns give every fetched row the defaults valid, not deleted,
                ' unchanged, no error flag and empty error text; the ItemArray copies below assume
                ' the error rows have the same columns in the same order.
                gridTable.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridTable.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Grid.ErrorData IsNot Nothing Then
                    Dim sb As New List(Of String)
                    For Each row As Data.DataRow In .Grid.ErrorData.Rows
                        ' Example: error rows with IDs 5 (still fetched) and 9 (gone), plus one
                        ' with no ID, give row 5 overwritten, the ID-less row inserted at index 0,
                        ' and one message entry "RemoteServerID: 9" followed by its error text.
                        Dim RemoteServerID? = row.Field(Of Integer?)(Fields.Grid_Columns.RemoteServerID.ColumnName)
                        If RemoteServerID.HasValue Then
                            ' Comparing Integer? values gives Nothing when either side is null,
                            ' which Where treats as false, so fetched rows without an ID never
                            ' match.
                            Dim [get] = From gridRow As Data.DataRow In gridTable.Rows Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.RemoteServerID.ColumnName) = RemoteServerID Select gridRow
                            If Not [get].Any() Then
                                sb.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.RemoteServerID.ColumnName, RemoteServerID, vbNewLine & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' Only the first matching fetched row is overwritten if several
                                ' share the ID.
                                gridTable.Rows(gridTable.Rows.IndexOf([get](0))).ItemArray() = row.ItemArray()
                            End If
                        Else
                            Dim newRow As Data.DataRow = gridTable.NewRow()
                            newRow.ItemArray() = row.ItemArray()
                            gridTable.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If sb.Count > 0 Then
                        ' All unmatched error rows are reported together in one message box.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, sb.ToArray())), False)
                    End If
                    ' The error button is made ReadOnly when at least one error row landed on the
                    ' grid; for example 3 error rows with 1 unmatched gives 3 > 1, while 2 rows
                    ' that are both unmatched give Ignore.
                    If .Grid.ErrorData.Rows.Count > sb.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Ignore
                    End If
                    ' The dirty flag is what RefreshGrids_GridTab reads when deciding whether to
                    ' reload.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Ignore
                    .Grid.IsDirty = False
                End If
                ' Error data is merged only once; clearing it keeps later refreshes from merging
                ' it again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(gridTable, Nothing)

                ' Permissions are applied after the data is bound, so they cover the refreshed
                ' grid.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

    End Class

End Namespace
