' Holds the shared cache handle for the job cost grid data and reports whether it can still be
' used.
Imports RENNONOR = ZALRONOR.Common.Helpers.RENNONOR
Imports DAL = ZALRONOR.Common.DAL

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.ValueTypes

Namespace Job_Cost.List

    ''' <summary>
    ''' Grid_DATA
    ''' </summary>
    Friend Module Grid_DATA

        Public Property CacheItem() As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            ' A handle that is Nothing, gone from the job cost cache, or expiring at or before now
            ' is cleared and reported as invalid.
            If CacheItem Is Nothing _
                OrElse Not RENNONOR.DataLayer.Job_Cost.CacheExists(CacheItem.CacheItemID) _
                OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False

            End If

            Return True

        End Function

    End Module

End Namespace
