Imports Xunit
Imports ZALRONOR.Common.DAL.Helpers

Namespace DAL
    ''' <summary>
    ''' The EXEC text that ParameterHelper writes for the error log and extended messages.
    ''' </summary>
    Public Class ParameterHelperTests

        ''' <summary>
        ''' A Nothing Bit is written as 0, but a Nothing Int as NULL. Strings are quoted with any
        ''' inner quote doubled, the procedure name gets the dbo. prefix, and InputOutput parameters
        ''' are written like inputs.
        ''' </summary>
        <Fact>
        Public Sub TextQuotesStringsShowsNullAndWritesBitsAsZeroOrOne()
            Dim parameters As New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Nothing),
                ParameterHelper.CreateParameter("IsSent", SqlDbType.Bit, ParameterDirection.Input, True),
                ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.InputOutput, Nothing),
                ParameterHelper.CreateParameter("TitleName", SqlDbType.VarChar, ParameterDirection.Input, "O'Brien")}
            Assert.Equal("EXEC dbo.usp_SaveTitle @IsActive=0, @IsSent=1, @TitleID=NULL, @TitleName='O''Brien'", ParameterHelper.ParameterText("usp_SaveTitle", parameters))
        End Sub

        <Fact>
        Public Sub TextWritesDatesInIsoForm()
            ' A Date parameter is written as yyyy-MM-dd alone; a DateTime adds the time to the
            ' second.
            Dim at As New Date(2026, 3, 4, 17, 5, 9)
            Dim parameters As New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("QuoteDate", SqlDbType.Date, ParameterDirection.Input, at),
                ParameterHelper.CreateParameter("SentDateTime", SqlDbType.DateTime, ParameterDirection.Input, at)}
            Assert.Equal("EXEC dbo.usp_Test @QuoteDate='2026-03-04', @SentDateTime='2026-03-04 17:05:09'", ParameterHelper.ParameterText("usp_Test", parameters))
        End Sub

        ''' <summary>
        ''' With no parameters, nothing (not even a space) follows the procedure name.
        ''' </summary>
        <Fact>
        Public Sub TextOfACallWithoutParametersIsTheExecAlone()
            Assert.Equal("EXEC dbo.usp_System_GetHourOfDay", ParameterHelper.ParameterText("usp_System_GetHourOfDay", New List(Of SqlClient.SqlParameter)))
        End Sub

    End Class
End Namespace
