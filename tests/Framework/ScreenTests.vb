Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Views
Imports Xunit

Namespace Framework
    ''' <summary>
    ''' Tests in the same xUnit collection never run in parallel with each other, so the forms and
    ''' the shared fields of NestingScreen are not touched by two tests at once.
    ''' </summary>
    <Collection("WinForms")>
    Public Class ScreenTests

        ''' <summary>
        ''' The logging override has an empty body, so handled exceptions raised during a test are
        ''' swallowed instead of being logged.
        ''' </summary>
        Private Class TestMainForm
            Inherits MainForm
            Public Sub New()
                InitializeComponent()
            End Sub
            Public Overrides Sub LogHandledWindowsException(eventName As String, userErrorMessage As String, Optional parameterText As String = Nothing, Optional ex As Exception = Nothing)
            End Sub
        End Class

        ''' <summary>
        ''' Counts the calls to Initialise and GetScreenView, so the tests can see which build steps
        ''' run again when a screen is reopened.
        ''' </summary>
        Private Class CountingScreen
            Inherits Configuration
            Public Property InitialiseCount As Integer
            Public Property ViewCount As Integer
            Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
                InitialiseCount += 1
                ScreenTitle = "Counting"
                DialogWidth = 300
                DialogHeight = 200
                ' OpenDialogReturnsTheDialogsResultAndFields expects this exact value back in the
                ' dialog's ScreenResult.Fields.
                _fields = "the fields"
            End Sub
            Public Overrides Function GetScreenView() As LayoutPanel
                ViewCount += 1
                Return New LayoutPanel(New List(Of ViewSection) From {New ViewSection})
            End Function
            ''' <summary>
            ''' When the screen is docked rather than shown as a dialog, DialogForm is Nothing and
            ''' nothing is hooked.
            ''' </summary>
            Public Overrides Sub ShowScreen()
                ' As a dialog: the user presses OK as soon as it is shown.
                If DialogForm IsNot Nothing Then AddHandler DialogForm.Shown, Sub() DialogForm.DialogResult = DialogResult.OK
            End Sub
        End Class

        Private Class NestingScreen
            Inherits CountingScreen
            ''' <summary>
            ''' These are Shared so the test can read values captured inside the Shown handler; each
            ''' nested handler assigns them only after its inner OpenDialog returns, so the
            ''' outermost dialog's values are written last.
            ''' </summary>
            Public Shared ParentDialog As DialogForm
            Public Shared TopAfterNestedOpen As DialogForm
            Public Overrides Sub ShowScreen()
                ' As a dialog: once shown it opens its own type again, then the user presses OK.
                AddHandler DialogForm.Shown, Sub()
                                                 App.MainForm.OpenDialog(GetType(NestingScreen), Nothing)
                                                 ParentDialog = DialogForm
                                                 TopAfterNestedOpen = App.MainForm.CurrentDialog
                                                 DialogForm.DialogResult = DialogResult.OK
                                             End Sub
            End Sub
        End Class

        ''' <summary>
        ''' Closing and reopening the same screen type should reuse the configuration: Initialise
        ''' runs on each open, so the count is 2, but the view is built once, so ViewCount stays 1.
        ''' </summary>
        <Fact>
        Public Sub OpenScreenDocksTheViewAndReusesTheConfiguration()
            Using form As New TestMainForm
                form.OpenScreen(GetType(CountingScreen), Nothing)
                Dim window = CType(form.ScreenDock.ActiveWindow, ScreenWindow)
                Dim config = CType(window.Configuration, CountingScreen)
                Assert.Equal("Counting", window.Text)
                Assert.Contains(window.ScreenPanel, window.Controls.Cast(Of Control))

                form.CloseScreen(config)
                form.OpenScreen(GetType(CountingScreen), Nothing)

                Assert.Same(config, CType(form.ScreenDock.ActiveWindow, ScreenWindow).Configuration)
                Assert.Equal(2, config.InitialiseCount)
                Assert.Equal(1, config.ViewCount)
            End Using
        End Sub

        <Fact>
        Public Sub ExpiredScreenIsBuiltAnewWhenOpenedAgainFromTheMenu()
            Using form As New TestMainForm
                ' The third argument is True here, as it is on the reopen below.
                form.OpenScreen(GetType(CountingScreen), Nothing, True)
                Dim expired = CType(form.ScreenDock.ActiveWindow, ScreenWindow).Configuration

                ' After this call, the next open with True must build a new configuration rather
                ' than reuse the old one.
                form.ExpireNextView()
                form.OpenScreen(GetType(CountingScreen), Nothing, True)

                Dim config = CType(CType(form.ScreenDock.ActiveWindow, ScreenWindow).Configuration, CountingScreen)
                Assert.NotSame(expired, config)
                Assert.Equal(1, config.ViewCount)
                ' Only one dock window remains, so the new window takes the place of the expired
                ' one instead of being added beside it.
                Assert.Single(form.ScreenDock.DockWindows)
            End Using
        End Sub

        <Fact>
        Public Sub OpenDialogReturnsTheDialogsResultAndFields()
            Using form As New TestMainForm
                Dim result As ScreenResult = form.OpenDialog(GetType(CountingScreen), Nothing)

                Assert.Equal(DialogResult.OK, result.Result)
                Assert.Equal("the fields", result.Fields)
                ' CurrentDialog goes back to Nothing once the modal dialog has closed.
                Assert.Null(form.CurrentDialog)
            End Using
        End Sub

        <Fact>
        Public Sub DialogOpeningItsOwnTypeStaysOnTopOfTheOpenDialogs()
            Using form As New TestMainForm
                ' The fields are Shared and outlive each test, so they are reset before the run.
                NestingScreen.ParentDialog = Nothing
                NestingScreen.TopAfterNestedOpen = Nothing

                form.OpenDialog(GetType(NestingScreen), Nothing)

                Assert.NotNull(NestingScreen.ParentDialog)
                ' After the nested dialog closes, CurrentDialog points to the parent dialog again
                ' rather than to the closed child.
                Assert.Same(NestingScreen.ParentDialog, NestingScreen.TopAfterNestedOpen)
                Assert.Null(form.CurrentDialog)
            End Using
        End Sub

    End Class
End Namespace
