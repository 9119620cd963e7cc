' Turns traffic-light rows from the data layer's cache into colours for reports. Colour values are
' stored as hex without a leading '#', so each one gets the prefix before ColorTranslator.FromHtml
' parses it.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Models

Namespace Global.ZALRONOR.Common.Helpers
Public Module TrafficLightHelper

#Region " Functions "

	''' <summary>
	''' Maps every cached row to a TrafficLight; for example, a back colour of FF0000 becomes
	''' #FF0000, pure red.
	''' </summary>
	Public Function ReportingTrafficLightList() As List(Of TrafficLight)

		Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.TrafficLight.Get()

		Dim returnList As List(Of TrafficLight) = New List(Of TrafficLight)

		For Each row As DataRow In result.Data.Rows

			Dim tl As TrafficLight = New TrafficLight With {
				.TrafficLightID = row.Field(Of Integer)(DAL.Silos.TrafficLight.Fields.TRAFFICLIGHTID),
				.BackColour = Drawing.ColorTranslator.FromHtml(String.Format("#{0}", row.Field(Of String)(DAL.Silos.TrafficLight.Fields.BACKCOLORHEX))),
				.ForeColour = Drawing.ColorTranslator.FromHtml(String.Format("#{0}", row.Field(Of String)(DAL.Silos.TrafficLight.Fields.FORECOLORHEX)))
			}
			returnList.Add(tl)
		Next

		Return returnList

	End Function

	Public Function TrafficLightBGColour(ByVal trafficLightID As Integer) As Drawing.Color

		Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID)

		' Zero rows, or more than one, for the ID fall back to light grey #ECECEC instead of
		' reading a row.
		If Not GeneralHelpers.IsSingleRow(cacheItem.Data) Then
			Return Drawing.ColorTranslator.FromHtml("#ECECEC")
		Else
			Return Drawing.ColorTranslator.FromHtml("#" & cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TrafficLight.Fields.BACKCOLORHEX))
		End If

	End Function

	Public Function TrafficLightFGColour(ByVal trafficLightID As Integer) As Drawing.Color

		Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID)

		' The foreground falls back to black under the same single-row rule.
		If Not GeneralHelpers.IsSingleRow(cacheItem.Data) Then
			Return Drawing.Color.Black
		Else
			Return Drawing.ColorTranslator.FromHtml("#" & cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TrafficLight.Fields.FORECOLORHEX))
		End If

	End Function

#End Region

End Module
End Namespace
