Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework

Namespace DAL
    ''' <summary>
    ''' How ProcResult sorts a failed call and words it. Finalise logs each failure through the
    ''' data layer, which the database fixture points at the seeded database.
    ''' </summary>
    <Collection("Database")>
    Public Class ProcResultTests

        ''' <summary>
        ''' Passes the SqlException as Finalise's fifth argument; the fourth, used for other
        ''' exceptions, is Nothing.
        ''' </summary>
        Private Shared Function Failed(number As Integer, message As String) As ProcResult
            Dim result As New ProcResult With {.ProcName = "usp_SaveTitle", .ProcType = ProcType.SAVE}
            result.Finalise(Nothing, Nothing, Nothing, Nothing, SqlErrors.Make(number, message))
            Return result
        End Function

        ''' <summary>
        ''' Number 50000 counts as validation only when the message starts with "*"; without it, and
        ''' for 547, the call is a plain SQL exception, and -2 is a timeout. IsNotValidation is
        ''' False only for validation.
        ''' </summary>
        <Theory>
        <InlineData(50000, "*Title is in use", ErrorType.SQLValidation, "SQL Validation")>
        <InlineData(50000, "Title is in use", ErrorType.SQLException, "SQL Exception")>
        <InlineData(-2, "Timeout expired", ErrorType.SQLTimeout, "SQL Timeout")>
        <InlineData(547, "Conflicts with a FOREIGN KEY", ErrorType.SQLException, "SQL Exception")>
        Public Sub SqlErrorIsSortedByNumberAndLeadingStar(number As Integer, message As String, expected As ErrorType, expectedName As String)
            Dim result = Failed(number, message)
            Assert.False(result.Success)
            Assert.Equal(number, result.ErrorNumber)
            Assert.Equal(expected, result.ErrorTypeID)
            Assert.Equal(expectedName, result.ErrorTypeName)
            Assert.Equal(expected <> ErrorType.SQLValidation, result.IsNotValidation)
        End Sub

        <Fact>
        Public Sub ValidationMessageIsShownToTheUserAsRaised()
            ' A validation message is shown unchanged, leading star included, after the save
            ' prefix and a blank line.
            Dim result = Failed(50000, "*Title is in use")
            Assert.Equal("The save could not be completed:" & vbNewLine & vbNewLine & "*Title is in use", result.UserErrorMessage)
        End Sub

        <Fact>
        Public Sub SqlExceptionMessageNamesTheProcedureAndDropsServerNoise()
            ' ErrorMessage drops the server's second line, and the user message adds a line that
            ' names the failed procedure.
            Dim result = Failed(547, "Conflicts with a FOREIGN KEY" & vbNewLine & "The statement has been terminated.")
            Assert.Equal("Conflicts with a FOREIGN KEY", result.ErrorMessage)
            Assert.Equal("The save could not be completed:" & vbNewLine & vbNewLine & "* 'usp_SaveTitle' failed to execute" & vbNewLine & "Conflicts with a FOREIGN KEY", result.UserErrorMessage)
        End Sub

        <Fact>
        Public Sub DalExceptionIsNamedAfterRootAndAction()
            ' An exception that is not a SqlException is a DALException, and EventName joins
            ' RootName with the procedure type: "Title" and SAVE give "Title.Save".
            Dim result As New ProcResult With {.ProcName = "usp_SaveTitle", .RootName = "Title", .ProcType = ProcType.SAVE}
            result.Finalise(Nothing, Nothing, Nothing, New InvalidOperationException("No value was returned for TitleID"))
            Assert.Equal(ErrorType.DALException, result.ErrorTypeID)
            Assert.Equal("Title.Save", result.EventName)
            Assert.True(result.IsNotValidation)
        End Sub

    End Class
End Namespace
