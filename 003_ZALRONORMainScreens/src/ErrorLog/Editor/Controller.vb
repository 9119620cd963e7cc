' Defines the editor controller, constructed from the shared configuration during Initialise.
Imports ZALRONOR.Common

Namespace ErrorLog.Editor

	Public Class Controller

		Sub New(ByVal config As Configuration)

			With config

			End With

		End Sub

	End Class

End Namespace
