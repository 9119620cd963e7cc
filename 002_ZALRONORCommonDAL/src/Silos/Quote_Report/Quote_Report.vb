Imports System.Data

Namespace Silos.Quote_Report
''' <summary>
''' Holds the arguments of one quote report request. QuoteID is the only value sent to the
''' procedure.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property QuoteID As Integer?

    ''' <summary>
    ''' A new list is built and CreateParameter is called again on every read. A SqlParameter can
    ''' sit in only one SqlParameterCollection, so each command should take its parameters from a
    ''' fresh read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim ListOfParams As New List(Of System.Data.SqlClient.SqlParameter)
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", System.Data.SqlDbType.Int, ParameterDirection.Input, QuoteID))

            Return ListOfParams
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters, in the same order, as SQLParameters. In the search cache, a
    ''' non-empty list is what makes ApplyLinq filter the cached rows.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim ListOfParams As New List(Of System.Data.SqlClient.SqlParameter)
            ListOfParams.AddRange(SQLParameters)

            Return ListOfParams
        End Get
    End Property

    ''' <summary>
    ''' QuoteID stays Nothing until it is set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal QuoteID As Integer?)

        Me.QuoteID = QuoteID
    End Sub
End Class

''' <summary>
''' Column names of the report result set. Each string equals its member name, and rows are read by
''' that string, so it must keep matching the procedure's column name. The summaries give the source
''' table and type. USERSIGNATURE comes back as a Byte() and the prices as Decimal.
''' </summary>
Public Module Fields
    '<summary>
    '<para>Property = BUILDTYPENAME.</para>
    '<para>Field = BUILDTYPENAME.BUILDTYPENAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public BUILDTYPENAME As String = "BUILDTYPENAME"
    '<summary>
    '<para>Property = CABTYPENAME.</para>
    '<para>Field = CABTYPE.CABTYPENAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public CABTYPENAME As String = "CABTYPENAME"
    '<summary>
    '<para>Property = ENDCLIENTNAME.</para>
    '<para>Field = CLIENT.CLIENTNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public ENDCLIENTNAME As String = "ENDCLIENTNAME"
    '<summary>
    '<para>Property = FULLADDRESS.</para>
    '<para>Field = FULLADDRESS.FULLADDRESS.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 1000.</para>
    '</summary>
    Public FULLADDRESS As String = "FULLADDRESS"
    '<summary>
    '<para>Property = GVW.</para>
    '<para>Field = VV.GVW.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public GVW As String = "GVW"
    '<summary>
    '<para>Property = IVAPRICE.</para>
    '<para>Field = QUOTE.IVAPRICE.</para>
    '<para>Type = Decimal.</para>
    '</summary>
    Public IVAPRICE As String = "IVAPRICE"
    '<summary>
    '<para>Property = MANUFACTURERNAME.</para>
    '<para>Field = MANUFACTURER.MANUFACTURERNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    '<summary>
    '<para>Property = NOOFAXLES.</para>
    '<para>Field = NOOFAXLES.NOOFAXLES.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public NOOFAXLES As String = "NOOFAXLES"
    '<summary>
    '<para>Property = PRODUCTIONYEAR.</para>
    '<para>Field = QUOTE.PRODUCTIONYEAR.</para>
    '<para>Type = Short.</para>
    '</summary>
    Public PRODUCTIONYEAR As String = "PRODUCTIONYEAR"
    '<summary>
    '<para>Property = QUOTEDATE.</para>
    '<para>Field = QUOTE.QUOTEDATE.</para>
    '<para>Type = DateTime.</para>
    '</summary>
    Public QUOTEDATE As String = "QUOTEDATE"
    '<summary>
    '<para>Property = QUOTEID.</para>
    '<para>Field = QUOTE.QUOTEID.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public QUOTEID As String = "QUOTEID"
    '<summary>
    '<para>Property = QUOTENO.</para>
    '<para>Field = QUOTE.QUOTENO.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public QUOTENO As String = "QUOTENO"
    '<summary>
    '<para>Property = QUOTENOTEXT.</para>
    '<para>Field = QUOTE.QUOTENOTEXT.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 17.</para>
    '</summary>
    Public QUOTENOTEXT As String = "QUOTENOTEXT"
    '<summary>
    '<para>Property = TOTALEXCVAT.</para>
    '<para>Field = QUOTE.TOTALEXCVAT.</para>
    '<para>Type = Decimal.</para>
    '</summary>
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    '<summary>
    '<para>Property = USERSIGNATURE.</para>
    '<para>Field = USERSIGNATURE.</para>
    '<para>Type = Byte().</para>
    '</summary>
    Public USERSIGNATURE As String = "USERSIGNATURE"
    '<summary>
    '<para>Property = VEHICLEHEIGHT.</para>
    '<para>Field = VV.VEHICLEHEIGHT.</para>
    '<para>Type = Decimal.</para>
    '</summary>
    Public VEHICLEHEIGHT As String = "VEHICLEHEIGHT"
    '<summary>
    '<para>Property = VEHICLEHEIGHTTEXT.</para>
    '<para>Field = VV.VEHICLEHEIGHTTEXT.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public VEHICLEHEIGHTTEXT As String = "VEHICLEHEIGHTTEXT"
    '<summary>
    '<para>Property = VEHICLELENGTH.</para>
    '<para>Field = VV.VEHICLELENGTH.</para>
    '<para>Type = Decimal.</para>
    '</summary>
    Public VEHICLELENGTH As String = "VEHICLELENGTH"
    '<summary>
    '<para>Property = VEHICLELENGTHTEXT.</para>
    '<para>Field = VV.VEHICLELENGTHTEXT.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public VEHICLELENGTHTEXT As String = "VEHICLELENGTHTEXT"
    '<summary>
    '<para>Property = VEHICLEMODELNAME.</para>
    '<para>Field = VEHICLEMODEL.VEHICLEMODELNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public VEHICLEMODELNAME As String = "VEHICLEMODELNAME"
    '<summary>
    '<para>Property = VEHICLEQTY.</para>
    '<para>Field = OV.VEHICLEQTY.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public VEHICLEQTY As String = "VEHICLEQTY"
    '<summary>
    '<para>Property = VEHICLEWIDTH.</para>
    '<para>Field = VV.VEHICLEWIDTH.</para>
    '<para>Type = Decimal.</para>
    '</summary>
    Public VEHICLEWIDTH As String = "VEHICLEWIDTH"
    '<summary>
    '<para>Property = VEHICLEWIDTHTEXT.</para>
    '<para>Field = VV.VEHICLEWIDTHTEXT.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public VEHICLEWIDTHTEXT As String = "VEHICLEWIDTHTEXT"
    '<summary>
    '<para>Property = VERSIONNO.</para>
    '<para>Field = QUOTE.VERSIONNO.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public VERSIONNO As String = "VERSIONNO"
    '<summary>
    '<para>Property = QUOTECONTACTNAME.</para>
    '<para>Field = CONTACT.CONTACTNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8001.</para>
    '</summary>
    Public QUOTECONTACTNAME As String = "QUOTECONTACTNAME"
    '<summary>
    '<para>Property = QUOTEBYUSERDISPLAYNAME.</para>
    '<para>Field = USER.DISPLAYNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 8000.</para>
    '</summary>
    Public QUOTEBYUSERDISPLAYNAME As String = "QUOTEBYUSERDISPLAYNAME"
End Module
End Namespace
