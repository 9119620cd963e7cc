Imports ZALRONOR.Common

Namespace ProductSelection.List
	Friend Module FILTER_PANEL_DATA
		''' <summary>
		''' Always returns True, so filter panel data is never treated as stale.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean
			'This function should check for events that might change the filter panel (TenantContext change, logout/login, etc.)
			Return True
		End Function
	End Module
End Namespace
