' Builds SqlParameter objects for stored-procedure calls and renders a list of them as a readable
' EXEC statement. CreateParameter prefixes the name with @ and maps a missing value to DBNull, or
' to False for Bit. ParameterText then writes each parameter as name=literal, quoting text and
' dates and printing NULL for DBNull.
Imports System.Data.SqlClient
Imports System.Text

Namespace Helpers
Public Module ParameterHelper

    Public Function CreateParameter(fieldName As String, sqlType As SqlDbType, direction As System.Data.ParameterDirection, Optional ByVal value As Object = Nothing) As SqlParameter
        Dim sqlParam As New SqlParameter

        sqlParam.ParameterName = String.Format("@{0}", fieldName)
        sqlParam.Direction = direction
        sqlParam.SqlDbType = sqlType
        ' Example: CreateParameter("Active", SqlDbType.Bit, ParameterDirection.Input) gives
        ' @Active the value False, while an Int with no value gets DBNull.
        If value Is Nothing Then
            If sqlParam.SqlDbType.Equals(SqlDbType.Bit) Then
                sqlParam.Value = False
            Else
                sqlParam.Value = DBNull.Value
            End If
        Else
            sqlParam.Value = value
        End If

        Return sqlParam

    End Function

    Friend Function ParameterText(procName As String, sqlParameters As List(Of SqlParameter)) As String

        Dim s As New StringBuilder
        Dim v As String

        s.Append(String.Format("EXEC dbo.{0}", procName))

        ' The null-conditional Count makes a Nothing or empty list yield just "EXEC dbo.name" with
        ' no arguments.
        If sqlParameters?.Count > 0 Then
            For Each sqlParam In sqlParameters
                ' A comma goes before each parameter that is not the list's first object, giving
                ' for example EXEC dbo.P @A=1, @B='x'.
                If Not sqlParam Is sqlParameters(0) Then s.Append(",")
                s.Append(" ")
                s.Append(String.Format("{0}=", sqlParam.ParameterName))
                If sqlParam.Value Is DBNull.Value Then
                    s.Append("NULL")
                Else
                    If sqlParam.SqlDbType = SqlDbType.VarChar OrElse sqlParam.SqlDbType = SqlDbType.NVarChar OrElse sqlParam.SqlDbType = SqlDbType.Time Then
                        ' Single quotes are doubled, so O'Neil prints as 'O''Neil'.
                        v = String.Format("'{0}'", Convert.ToString(sqlParam.Value).Replace("'", "''"))
                    Else
                        If sqlParam.SqlDbType = SqlDbType.Date Then
                            v = String.Format("'{0:yyyy-MM-dd}'", CType(sqlParam.Value, Date))
                        Else
                            If sqlParam.SqlDbType = SqlDbType.DateTime Then
                                ' DateTime prints to whole seconds, so fractions of a second do
                                ' not appear in the text.
                                v = String.Format("'{0:yyyy-MM-dd HH:mm:ss}'", CType(sqlParam.Value, Date))
                            Else
                                If sqlParam.SqlDbType = SqlDbType.Bit Then
                                    ' Bit prints as 0 or 1 through Convert.ToInt32.
                                    v = String.Format("{0}", Convert.ToInt32(sqlParam.Value))
                                Else
                                    v = String.Format("{0}", sqlParam.Value)
                                End If
                            End If
                        End If
                    End If
                    s.Append(v)
                End If
            Next
        End If

        Return s.ToString

    End Function

End Module
End Namespace
