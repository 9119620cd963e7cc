' Holds the application's shared state as module-level properties: fixed app values, the data
' layer object, runtime flags, and callback slots the host fills in. The reference-value
' properties read no stored value; each read runs a query through DataLayer and takes the one-row
' result. DataLayer must therefore be assigned before any of those properties is read. The
' delegate properties give this project a way to reach the host's hourglass, error, max-rows and
' credential handling.
Imports ZALRONOR.Common.DAL
Imports System.Drawing

Namespace Global.ZALRONOR.Common.Helpers

    Public Module RENNONOR

#Region "App-Specific Constant Values"

        Public Property AppNamespace As String = "ZALRONOR"
        Public Property AppDisplayName As String = "ZALRONOR"
        Public Property ApplicationImage As Bitmap
        Public Property ReportImage As Bitmap
        Public Property AdditionalReportImage As Bitmap
        ''' <summary>
        ''' Set from the fromWeb argument of InitialiseRENNONOR.
        ''' </summary>
        Public Property IsWeb As Boolean
        Public Property HasChangeLog As Boolean

        ''' <summary>
        ''' InitialiseRENNONOR sets this to True every time it runs.
        ''' </summary>
        Public Property UseLiveEmailRecipients As Boolean

        ''' <summary>
        ''' When False, the silos that check it skip the cache lookup and always query.
        ''' </summary>
        Public Property UseCache As Boolean = True

#End Region

#Region "Application Variables"

        ''' <summary>
        ''' Backing field for AlertEmailAddress; it keeps the last address read successfully, so a
        ''' failed later query still returns that older value.
        ''' </summary>
        Private _alertEmailAddress As String

        ''' <summary>
        ''' The properties below use this without a null check, so it must be assigned before any of
        ''' them is read.
        ''' </summary>
        Public Property DataLayer As ZALRONOR.Common.DAL.AppDBService
        Public Property LastDatabaseServer As String
        Public Property LastActivityDateTime As Date
        Public Property IsRefreshMenuCount As Boolean
        Public Property MainToolStripStatusSuffix As String

#End Region

#Region "Reference Values"

        Public ReadOnly Property AlertEmailAddress As String
            Get
                ' Runs the config query with a Nothing argument on every read; the field is
                ' replaced only when the query succeeds and IsSingleRow accepts the data,
                ' otherwise the previous value is returned.
                Dim result = DataLayer.Config.Get(Nothing)
                If result.Success Then
                    If GeneralHelpers.IsSingleRow(result.Data) Then
                        _alertEmailAddress = result.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ALERTEMAILADDRESS)
                    End If
                End If
                Return _alertEmailAddress
            End Get
        End Property
        Public ReadOnly Property SysDate As Date
            Get
                ' Returns Nothing, which for a Date is Date.MinValue, when the query fails, does
                ' not give a single row, or the column is null; callers cannot tell these cases
                ' from one another.
                Dim result = DataLayer.SysDate.Get
                If result.Success Then
                    If GeneralHelpers.IsSingleRow(result.Data) Then
                        If result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE).HasValue Then
                            Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE).Value
                        End If
                    End If
                End If
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property SysDateTime As Date
            Get
                ' Follows the same query and fallback pattern as SysDate, using the SysDateTime
                ' silo and field.
                Dim result = DataLayer.SysDateTime.Get
                If result.Success Then
                    If GeneralHelpers.IsSingleRow(result.Data) Then
                        If result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME).HasValue Then
                            Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME).Value
                        End If
                    End If
                End If
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property LocalDateTime As Date
            Get
                ' Follows the same pattern again; on any failure it also gives Date.MinValue.
                Dim result = DataLayer.LocalDateTime.Get
                If result.Success Then
                    If GeneralHelpers.IsSingleRow(result.Data) Then
                        If result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).HasValue Then
                            Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).Value
                        End If
                    End If
                End If
                Return Nothing
            End Get
        End Property

#End Region

#Region "Delegates"

        ' Delegates are reqd to keep DAL project independent from UI project

        Public Delegate Sub ShowDALHourGlassDelegate()
        Public Delegate Sub HideDALHourGlassDelegate()
        Public Delegate Sub ShowProcessHourGlassDelegate()
        Public Delegate Sub HideProcessHourGlassDelegate()
        Public Delegate Sub ShowEmailHourGlassDelegate()
        Public Delegate Sub HideEmailHourGlassDelegate()

        Public Delegate Sub HandleErrorDelegate(errorMessage As String)
        ''' <summary>
        ''' The handler receives the CacheItem for the result that the delegate's name ties to the
        ''' max-rows case.
        ''' </summary>
        Public Delegate Sub HandleDALIsMaxRowsDelegate(result As ZALRONOR.Common.DAL.Framework.CacheItem)

        ' Get AppDB connection string into ZALRONOR
        Public Delegate Function GetCredentialsDelegate(appNamespace As String, server As String, database As String) As ZALRONOR.Common.DAL.Framework.AppDBCredentials

#End Region

#Region "Events"

        ''' <summary>
        ''' Each of these properties stays Nothing until the host assigns a handler to it.
        ''' </summary>
        Public Property ShowDALHourGlass As ShowDALHourGlassDelegate
        Public Property HideDALHourGlass As HideDALHourGlassDelegate

        Public Property ShowProcessHourGlass As ShowProcessHourGlassDelegate
        Public Property HideProcessHourGlass As HideProcessHourGlassDelegate

        Public Property ShowEmailHourGlass As ShowEmailHourGlassDelegate
        Public Property HideEmailHourGlass As HideEmailHourGlassDelegate

        Public Property HandleError As HandleErrorDelegate
        Public Property HandleDALIsMaxRows As HandleDALIsMaxRowsDelegate
        ''' <summary>
        ''' Takes the app namespace, server and database name and returns AppDBCredentials supplied
        ''' by the host.
        ''' </summary>
        Public Property GetCredentials As GetCredentialsDelegate

#End Region

    End Module

End Namespace
