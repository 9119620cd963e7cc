Imports System.Data.SqlClient
Imports System.Reflection

Namespace DAL
    ''' <summary>
    ''' Builds a SqlException with a given number and message. SqlException has no public
    ''' constructor, so the tests reach the internal members that Mono's SqlClient itself uses when
    ''' a server error arrives (SqlError, SqlErrorCollection, SqlException.CreateException).
    ''' </summary>
    Friend Module SqlErrors

        Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

        Friend Function Make(number As Integer, message As String) As SqlException
            Dim errorCtor = GetType(SqlError).GetConstructors(Hidden).
                Where(Function(c) c.GetParameters().Length = 8).First()
            Dim sqlError = errorCtor.Invoke(New Object() {number, CByte(1), CByte(16), "127.0.0.1", message, "usp_Test", 1, Nothing})
            Dim errors = GetType(SqlErrorCollection).GetConstructor(Hidden, Nothing, Type.EmptyTypes, Nothing).Invoke(Nothing)
            GetType(SqlErrorCollection).GetMethod("Add", Hidden).Invoke(errors, New Object() {sqlError})
            Dim create = GetType(SqlException).GetMethod("CreateException", BindingFlags.NonPublic Or BindingFlags.Static, Nothing,
                                                         New Type() {GetType(SqlErrorCollection), GetType(String)}, Nothing)
            Return DirectCast(create.Invoke(Nothing, New Object() {errors, "11.0.0"}), SqlException)
        End Function

    End Module
End Namespace
