Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Helpers
Public Class VersionHelper

#Region " Enumerations "

	Enum VersionStatus
		Valid = 1
		Invalid = 2
		Missing = 3
	End Enum

#End Region ' " Enumerations

#Region " Fields "

	Private Shared _assemblyMajorVersion As Integer
	Private Shared _assemblyMinorVersion As Integer
	Private Shared _assemblyBuildVersion As Integer
	Private Shared _databaseMajorVersion As Integer
	Private Shared _databaseMinorVersion As Integer
	Private Shared _databaseBuildVersion As Integer
	Private Shared _assemblyVersion As Version

#End Region ' " Fields

#Region " Functions "

	Public Shared Function GetVersionStatus() As VersionStatus

		GetAssemblyVersion()

		Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.CurrentVersion.Get()

		If GeneralHelpers.IsSingleRow(result.Data) Then
			_databaseMajorVersion = result.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.MAJORVERSION)
			_databaseMinorVersion = result.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.MINORVERSION)
			_databaseBuildVersion = result.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.BUILDVERSION)
		Else
			Return VersionStatus.Missing
		End If

		If (_assemblyMajorVersion = _databaseMajorVersion) AndAlso _
		   (_assemblyMinorVersion = _databaseMinorVersion) AndAlso _
		   Not (_assemblyBuildVersion < _databaseBuildVersion) Then

			Return VersionStatus.Valid

		Else

			Return VersionStatus.Invalid

		End If

	End Function

	Public Shared Function GetVersionNumberAsString() As String

		GetAssemblyVersion()

		Return _assemblyVersion.ToString

	End Function

	Public Shared Function GetDatabaseVersionAsString() As String

		' Formats as major.minor.0.build, so database 3.2 build 12 reads 3.2.0.12.
		Return _databaseMajorVersion & "." & _databaseMinorVersion & ".0." & _databaseBuildVersion

	End Function

	Private Shared Sub GetAssemblyVersion()

		If _assemblyVersion Is Nothing Then

			_assemblyVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
			_assemblyMajorVersion = _assemblyVersion.Major
			_assemblyMinorVersion = _assemblyVersion.Minor
			' The fourth part, Revision, is what gets compared with the database build number; the
			' assembly's Build part is not used.
			_assemblyBuildVersion = _assemblyVersion.Revision

		End If

	End Sub

#End Region ' " Functions "

End Class
End Namespace
