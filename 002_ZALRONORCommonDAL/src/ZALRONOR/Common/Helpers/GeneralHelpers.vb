Imports System.Runtime.CompilerServices

Namespace Global.ZALRONOR.Common.Helpers
    ''' <summary>
    ''' Small helpers shared by the data layer and the screens: value matching for cache lookups,
    ''' safe row access on result tables and text trimming.
    ''' </summary>
    Public Module GeneralHelpers

        ''' <summary>
        ''' True when both values are equal, counting two Nothing values as equal and Nothing against
        ''' a value as different. Strings compare case-sensitively.
        ''' </summary>
        Public Function ExactMatch(Of T)(value As T, other As T) As Boolean
            Return Object.Equals(value, other)
        End Function

        ' The same test called on a value, e.g. item.JobID.ExactMatch(JobID), for the value types
        ' the cache keys use.
        <Extension>
        Public Function ExactMatch(value As Integer?, other As Integer?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As Long?, other As Long?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As Decimal?, other As Decimal?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As Date?, other As Date?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As Boolean?, other As Boolean?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As Boolean, other As Boolean?) As Boolean
            Return Object.Equals(value, other)
        End Function
        <Extension>
        Public Function ExactMatch(value As String, other As String) As Boolean
            Return Object.Equals(value, other)
        End Function

        Public Function IsEmpty(table As DataTable) As Boolean
            Return table Is Nothing OrElse table.Rows.Count = 0
        End Function

        Public Function IsNotEmpty(table As DataTable) As Boolean
            Return Not IsEmpty(table)
        End Function

        <Extension>
        Public Function IsSingleRow(table As DataTable) As Boolean
            Return table IsNot Nothing AndAlso table.Rows.Count = 1
        End Function

        ''' <summary>
        ''' The row at index, or Nothing when the table is Nothing or has no such row.
        ''' </summary>
        Public Function SafeRows(table As DataTable, index As Integer) As DataRow
            If table Is Nothing OrElse index < 0 OrElse index >= table.Rows.Count Then Return Nothing
            Return table.Rows(index)
        End Function

        ''' <summary>
        ''' The rows whose fieldName column equals value, as a new table with the same columns;
        ''' Nothing when the table is Nothing.
        ''' </summary>
        Public Function Filter(table As DataTable, fieldName As String, value As Object) As DataTable
            If table Is Nothing Then Return Nothing
            Dim result As DataTable = table.Clone()
            For Each row As DataRow In table.Rows
                If Object.Equals(row(fieldName), value) Then result.ImportRow(row)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The distinct values of a column in the order they first appear; an empty list when the
        ''' table is Nothing.
        ''' </summary>
        Public Function DistinctValues(Of T)(table As DataTable, fieldName As String) As List(Of T)
            If table Is Nothing Then Return New List(Of T)
            Return table.AsEnumerable().Select(Function(row) row.Field(Of T)(fieldName)).Distinct().ToList()
        End Function

        Public Function Space(count As Integer) As String
            Return New String(" "c, count)
        End Function

        ''' <summary>
        ''' The text after the first occurrence of marker; the whole text when marker is not found.
        ''' E.g. "a\b\c" after "\" gives "b\c".
        ''' </summary>
        <Extension>
        Public Function TrimAfter(text As String, marker As String) As String
            If text Is Nothing Then Return Nothing
            Dim position As Integer = text.IndexOf(marker, StringComparison.Ordinal)
            If position < 0 Then Return text
            Return text.Substring(position + marker.Length)
        End Function

        ''' <summary>
        ''' The text before the first occurrence of marker; the whole text when marker is not found.
        ''' </summary>
        <Extension>
        Public Function TrimBeforeFirst(text As String, marker As String) As String
            If text Is Nothing Then Return Nothing
            Dim position As Integer = text.IndexOf(marker, StringComparison.Ordinal)
            If position < 0 Then Return text
            Return text.Substring(0, position)
        End Function

        ''' <summary>
        ''' The text before the last occurrence of marker; the whole text when marker is not found.
        ''' </summary>
        <Extension>
        Public Function TrimBeforeLast(text As String, marker As String) As String
            If text Is Nothing Then Return Nothing
            Dim position As Integer = text.LastIndexOf(marker, StringComparison.Ordinal)
            If position < 0 Then Return text
            Return text.Substring(0, position)
        End Function

        ''' <summary>
        ''' The screen folder from a source file path: the part after ".Main\Screens\" up to the next
        ''' "\", e.g. "...\ZALRONOR.Main\Screens\Custom\Quote\Details.vb" gives "Quote".
        ''' </summary>
        Public Function GetScreenNameFromFilePath(filePath As String) As String
            If filePath Is Nothing Then Return Nothing
            Dim screenPath As String = TrimAfter(filePath, ".Main\Screens\")
            If screenPath.StartsWith("Custom\") OrElse screenPath.StartsWith("Gen\") Then screenPath = TrimAfter(screenPath, "\")
            Return TrimBeforeFirst(screenPath, "\")
        End Function

        ''' <summary>
        ''' Writes one row to the error log. The unnamed trailing values have no column in the log
        ''' and are not kept.
        ''' </summary>
        Public Sub LogError(eventName As String, errorTypeID As Integer, userErrorMessage As String, errorMessage As String,
                            Optional errorNo As Integer? = Nothing, Optional executionTime As Integer? = Nothing,
                            Optional webUserName As String = Nothing, Optional errorLogID As Integer? = Nothing,
                            Optional procName As String = Nothing, Optional parameterText As String = Nothing,
                            Optional extra1 As Object = Nothing, Optional extra2 As Object = Nothing,
                            Optional extra3 As Object = Nothing, Optional extra4 As Object = Nothing)
            Dim errorText As String = If(errorMessage, userErrorMessage)
            RENNONOR.DataLayer?.ErrorLog.Save(errorLogID, errorNo, errorText, errorTypeID, If(procName Is Nothing, eventName, $"{eventName} ({procName})"), executionTime, parameterText, webUserName)
        End Sub

    End Module
End Namespace
