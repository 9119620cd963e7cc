' Holds one shared cache item for the movement grid and reports whether it is still usable.
Imports ZALRONOR.Main.Screens.Button_Panels.Stock_Movement
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo
Imports ZALRONOR.Common.Models.RENNONOR
Imports RalnoRo.Core.Models
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Screen
Imports Telerik.WinControls.UI
Namespace Stock_Movement.List

    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' When the item is stale it is cleared, so later calls return False at once until a
            ' new item is stored.
            If (Not Common.Helpers.RENNONOR.DataLayer.Movement.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
