Namespace Global.ZALRONOR.Common.Helpers
    ''' <summary>
    ''' One traffic light row as reports colour it: its id and its back and fore colours.
    ''' </summary>
    Public Class TrafficLight
        Public Property TrafficLightID As Integer
        Public Property BackColour As Drawing.Color
        Public Property ForeColour As Drawing.Color
    End Class
End Namespace
