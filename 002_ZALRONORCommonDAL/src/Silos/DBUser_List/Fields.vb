' Holds the column names of the user-list result table, used as keys when reading DataRow values.
' CacheItem.ApplyLinq reads five of them (ISACTIVE, ISNOTSYSTEM, USERROLEID, ISWINDOWSUSER,
' ISVALID) to filter cached rows.
Imports System.Reflection
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports FW = ZALRONOR.Common.DAL.Framework
Imports DP = ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.DBUser_List
	Public Module Fields

		''' <summary>
		''' These are public variables, not constants, so any code can reassign one and change the
		''' column that every reader looks up; each value equals its own name.
		''' </summary>
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public ISACTIVE As String = "ISACTIVE"
		Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
		Public OFFICEPHONE As String = "OFFICEPHONE"
		Public USERINITIALS As String = "USERINITIALS"
		Public USERNAME As String = "USERNAME"
		Public USERROLEID As String = "USERROLEID"
		Public USERROLENAME As String = "USERROLENAME"
		Public ISVERIFIED As String = "ISVERIFIED"
		Public ISWEBUSER As String = "ISWEBUSER"
		Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public TEAMROLENAME As String = "TEAMROLENAME"
		Public ISVALID As String = "ISVALID"
		Public ISPASSWORDRESETREQUIRED As String = "ISPASSWORDRESETREQUIRED"
		Public ISNOTVERIFIED As String = "ISNOTVERIFIED"
		Public HASTWOFACTOR As String = "HASTWOFACTOR"
		Public ISVALIDANDVERIFIED As String = "ISVALIDANDVERIFIED"
		Public ISVALIDANDVERIFIEDANDHASTWOFACTOR As String = "ISVALIDANDVERIFIEDANDHASTWOFACTOR"
	End Module

End Namespace
