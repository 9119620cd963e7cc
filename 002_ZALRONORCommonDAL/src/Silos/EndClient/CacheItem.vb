' Defines the end client cache entry, whose single filter, IsActive, becomes a SQL bit parameter
' and also an in-memory row filter. ApplyLinq derives a new entry from one that is already loaded:
' it copies the metadata and filters the MasterData rows rather than querying again.
Imports System.Collections.Generic
Imports System.Data
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports Microsoft.SqlServer

Namespace Silos.EndClient

Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean 

	Public ReadOnly Property SQLParameters() As List(Of System.Data.SqlClient.SqlParameter)
        Get
			Dim l_Params As New List(Of System.Data.SqlClient.SqlParameter)
            l_Params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)) 
			Return l_Params
        End Get
	End Property
	
	Public ReadOnly Property LinqParameters() As List(Of System.Data.SqlClient.SqlParameter)
        Get
			Dim l_Params As New List(Of System.Data.SqlClient.SqlParameter)
			l_Params.AddRange(SQLParameters)
			Return l_Params
        End Get
    End Property
	
	Public Sub New()
	End Sub
	
	Public Sub New(ByVal IsActive As Boolean)
		Me.IsActive = IsActive
	End Sub
	
    ''' <summary>
    ''' Returns a new entry and leaves this instance and its MasterData unchanged. With IsActive
    ''' False every row is kept; with True, only rows whose ISACTIVE column is True are kept.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem

		Dim l_Result As New CacheItem(Me.IsActive)
		With l_Result

			.IsActive = IsActive

			.CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
		End With
		
		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

			Dim l_LinqOutput As IEnumerable(Of DataRow)
			Try
				l_LinqOutput = From row In MasterData.AsEnumerable()
					Where (Not l_Result.IsActive OrElse (l_Result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
			Catch l_ex As Exception
				Throw New Exception("Linq filtering exception for EndClient", l_ex)
			End Try
			If l_LinqOutput IsNot Nothing AndAlso l_LinqOutput.Count > 0 Then
				l_Result.MasterData = l_LinqOutput.CopyToDataTable()
			Else
				' CopyToDataTable cannot build a table from zero rows, so when nothing matches,
				' the result is a row-less Clone that keeps the column layout.
				l_Result.MasterData = MasterData.Clone()
			End If

		Else
			l_Result.MasterData = MasterData.Copy()
		End If

		Return l_Result

	End Function

	
End Class
End Namespace
