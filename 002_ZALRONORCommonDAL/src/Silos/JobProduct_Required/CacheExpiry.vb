' Declares a CacheExpiry class with no members.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.JobProduct_Required

    Public Class CacheExpiry

    End Class

End Namespace
