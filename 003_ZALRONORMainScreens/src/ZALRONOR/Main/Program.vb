Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Global.ZALRONOR.Main

    Public NotInheritable Class Program

        ''' <summary>
        ''' The start: hands the data layer the hooks it calls back into the screens with, then runs
        ''' the main window, which opens the login before it shows itself.
        ''' </summary>
        <STAThread>
        Public Shared Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)

            ZALRONOR.Common.CustomSV.InitialiseRENNONOR()
            RENNONOR.ShowDALHourGlass = AddressOf MousePointerHelper.ShowUIHourGlass
            RENNONOR.HideDALHourGlass = AddressOf MousePointerHelper.HideUIHourGlass
            RENNONOR.ShowProcessHourGlass = AddressOf MousePointerHelper.ShowUIHourGlass
            RENNONOR.HideProcessHourGlass = AddressOf MousePointerHelper.HideUIHourGlass
            RENNONOR.ShowEmailHourGlass = AddressOf MousePointerHelper.ShowUIHourGlass
            RENNONOR.HideEmailHourGlass = AddressOf MousePointerHelper.HideUIHourGlass
            RENNONOR.HandleError = Sub(errorMessage) MessageBoxHelper.ShowOK(errorMessage, True)
            RENNONOR.HandleDALIsMaxRows = Sub(result) MessageBoxHelper.ShowOK(String.Format("Only the first {0} rows are shown. Narrow the filter to see the rest.", result.MaxRows), False)
            RENNONOR.GetCredentials = AddressOf MainForm.GetCredentials

            Application.Run(Screens.My.Forms.MainForm)
        End Sub

    End Class

End Namespace
