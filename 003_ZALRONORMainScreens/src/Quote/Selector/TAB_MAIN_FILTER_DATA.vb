' Treats the filter input as valid for any Fields, since it always returns True.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers

Namespace Quote.Selector
    Friend Module TAB_MAIN_FILTER_DATA

        Function IsValid(fields As Fields) As Boolean
            Return True
        End Function

    End Module

End Namespace
