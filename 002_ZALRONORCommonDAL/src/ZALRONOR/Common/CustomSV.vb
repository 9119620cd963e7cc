Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common

    Public Module CustomSV

        ' Beware, the app presentation layer obviously must reference this ZALRONOR.Common project for ".Helpers.RENNONOR"
        ' Don't use a circular reference, ie. don't ask this project from the parent project


        Public Sub InitialiseRENNONOR(Optional fromWeb As Boolean = False)
            ' RENNONOR
            ZALRONOR.Common.Helpers.RENNONOR.IsWeb = fromWeb

            ' Each call switches to live recipients and overwrites any earlier setting.
            ZALRONOR.Common.Helpers.RENNONOR.UseLiveEmailRecipients = True
        End Sub
    End Module

End Namespace
