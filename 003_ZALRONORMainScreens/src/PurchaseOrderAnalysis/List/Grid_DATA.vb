' Holds one shared cache handle for the grid's analysis data and reports whether it can still be
' used: the handle must be set, its cache must exist, and it must not have expired.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderAnalysis.List

    Friend Module Grid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
                    ' A stale handle is reset so that later calls fail fast.
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If

        End Function

    End Module

End Namespace
