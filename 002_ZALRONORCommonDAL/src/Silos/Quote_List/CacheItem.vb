' Describes the filter set for a quote-list lookup and turns it into stored-procedure input
' parameters. Twelve nullable properties hold the quote date range and the ID filters. They can be
' set one at a time after the empty constructor, or all at once through the full constructor.
' SQLParameters turns them into a list of typed input parameters, and LinqParameters returns a
' second list holding the same parameters.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Namespace Silos.Quote_List

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' QuoteDateFrom and QuoteDateTo are sent with SqlDbType.Date in SQLParameters, so any
        ''' time-of-day part in these values is not carried as a time.
        ''' </summary>
        Public Property QuoteDateFrom As DateTime?
        Public Property QuoteDateTo As DateTime?
        ''' <summary>
        ''' The remaining ten filters are all Integer? and are all sent with SqlDbType.Int.
        ''' </summary>
        Public Property BuildTypeID As Integer?
        Public Property CabTypeID As Integer?
        Public Property ClientID As Integer?
        Public Property EndClientID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property ProductionYear As Integer?
        Public Property QuoteByUID As Integer?
        Public Property QuoteNo As Integer?
        Public Property QuoteStatusID As Integer?
        Public Property VehicleModelID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, with one input parameter per property in a fixed order:
        ''' the two dates first, then the ten integer filters. Each parameter's name matches its
        ''' property, so renaming a property means changing the matching string here too.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim RetParameters As New List(Of SqlParameter)()
                ' Each property's current value is passed straight to CreateParameter, including
                ' Nothing when a filter is unset.
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuoteDateFrom", SqlDbType.Date, ParameterDirection.Input, QuoteDateFrom))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuoteDateTo", SqlDbType.Date, ParameterDirection.Input, QuoteDateTo))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.Input, BuildTypeID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("CabTypeID", SqlDbType.Int, ParameterDirection.Input, CabTypeID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductionYear", SqlDbType.Int, ParameterDirection.Input, ProductionYear))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuoteByUID", SqlDbType.Int, ParameterDirection.Input, QuoteByUID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuoteNo", SqlDbType.Int, ParameterDirection.Input, QuoteNo))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuoteStatusID", SqlDbType.Int, ParameterDirection.Input, QuoteStatusID))
                RetParameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("VehicleModelID", SqlDbType.Int, ParameterDirection.Input, VehicleModelID))
                Return RetParameters
            End Get
        End Property

        ''' <summary>
        ''' Reads SQLParameters, which builds a new list, and copies its contents into yet another
        ''' list, so callers get the same parameters in the same order.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim RetParameters As New List(Of SqlParameter)
                RetParameters.AddRange(SQLParameters)
                Return RetParameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves every filter as Nothing so a caller can set only the properties it needs.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The arguments are in the same order as the parameters in SQLParameters, so a positional
        ''' call must keep that order.
        ''' </summary>
        Public Sub New(
            ByVal QuoteDateFrom As DateTime?,
            ByVal QuoteDateTo As DateTime?,
            ByVal BuildTypeID As Integer?,
            ByVal CabTypeID As Integer?,
            ByVal ClientID As Integer?,
            ByVal EndClientID As Integer?,
            ByVal ManufacturerID As Integer?,
            ByVal ProductionYear As Integer?,
            ByVal QuoteByUID As Integer?,
            ByVal QuoteNo As Integer?,
            ByVal QuoteStatusID As Integer?,
            ByVal VehicleModelID As Integer?)
            ' Each argument is stored unchanged in the property of the same name, and Me is needed
            ' because the parameter names hide the properties.
            Me.QuoteDateFrom = QuoteDateFrom
            Me.QuoteDateTo = QuoteDateTo
            Me.BuildTypeID = BuildTypeID
            Me.CabTypeID = CabTypeID
            Me.ClientID = ClientID
            Me.EndClientID = EndClientID
            Me.ManufacturerID = ManufacturerID
            Me.ProductionYear = ProductionYear
            Me.QuoteByUID = QuoteByUID
            Me.QuoteNo = QuoteNo
            Me.QuoteStatusID = QuoteStatusID
            Me.VehicleModelID = VehicleModelID
        End Sub

    End Class

End Namespace
