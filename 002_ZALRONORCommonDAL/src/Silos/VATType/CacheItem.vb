' Carries one cached VAT type result: the IsActive flag it was loaded with, the parameters for
' usp_GetVATType, and the table inherited from Framework.CacheItem. ApplyLinq produces a filtered
' copy for a caller and leaves the cached table untouched. This lets one item loaded with all rows
' answer both all-rows and active-only requests.
Imports System.Data.SqlClient
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.VATType
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property IsActive As Boolean

        ''' <summary>
        ''' Built afresh on each read, so each SqlCommand gets its own parameter objects.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result = New List(Of SqlParameter)
                result.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Mirrors SQLParameters, so it always holds the single IsActive parameter.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result = New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
            ' Default constructor
        End Sub

        Public Sub New(IsActive As Boolean)
            Me.IsActive = IsActive
        End Sub

        ''' <summary>
        ''' IsActive here is the request and overrides the one passed to the constructor; for three
        ''' master rows of which two are active, True yields two rows and False all three.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean) As CacheItem
            Dim result = New CacheItem(Me.IsActive) With {
                .IsActive = IsActive,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName
            }

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count() > 0 Then
                Dim filter As IEnumerable(Of DataRow)
                Try
                    filter = Me.MasterData.AsEnumerable().
                        Where(Function(row)
                                  Return Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                              End Function).
                            Select(Function(row)
                                       Return row
                                   End Function)


                Catch linqEx As Exception
                    Throw New Exception("Linq filtering exception for VATType", linqEx)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, a Clone is
                ' used instead, which has the columns but no rows.
                If filter IsNot Nothing AndAlso filter.Count() > 0 Then
                    result.MasterData = filter.CopyToDataTable()
                Else
                    result.MasterData = Me.MasterData.Clone()
                End If
            Else
                result.MasterData = Me.MasterData.Copy()
            End If

            Return result
        End Function
    End Class
End Namespace
