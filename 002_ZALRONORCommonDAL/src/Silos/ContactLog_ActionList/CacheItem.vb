Namespace Silos.ContactLog_ActionList
Partial Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' The four nullable Integer properties and Subject are each passed straight through as one
    ''' input parameter in SQLParameters, so a property left unset reaches CreateParameter as
    ''' Nothing.
    ''' </summary>
    Public Property ActionByUID As Integer?
    Public Property ActionFilterID As Integer?
    Public Property ClientID As Integer?
    Public Property Subject As String
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Each read builds a new list of five input parameters in a fixed order, named exactly as the
    ''' properties with no "@" prefix.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, Me.ActionByUID))
            result.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActionFilterID", SqlDbType.Int, ParameterDirection.Input, Me.ActionFilterID))
            result.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
            ' Subject is the only text parameter and is typed VarChar, with no length given here.
            result.Add(DAL.Helpers.ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Me.Subject))
            result.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
            Return result
        End Get
    End Property

End Class
End Namespace
