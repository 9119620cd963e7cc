' Holds module-level cache items for the product kit screen and checks whether they are still
' usable, plus a parameter object for opening the screen with a job. Because SCREENDATA is a
' module, its cache items are shared by everything that uses this screen.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Interfaces
Imports RalnoRo.WinForms.Interfaces

Namespace ProductSelection_CreateFromJob.Editor

    Module SCREENDATA

#Region "Screen Cache Item "

        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property ClientIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property EndClientIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' The main cache item is mandatory, and the two combo caches are optional. Checks run in
        ''' order, and the first stale item is cleared before False is returned, so items later in
        ''' the order are not checked on that call.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Compare returning 0 counts as expired, so an expiry of 10:00 checked at exactly
            ' 10:00 fails.
            If (Not DataLayer.Product.CacheExists(CacheItem.CacheItemID)) OrElse (Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
                CacheItem = Nothing
                Return False
            End If

            ' A combo cache that is Nothing is skipped and does not make the result False.
            If ClientIDComboBox_CACHEITEM IsNot Nothing Then
                If (Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID)) OrElse (Date.Compare(ClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    ClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If EndClientIDComboBox_CACHEITEM IsNot Nothing Then
                If (Not DataLayer.EndClient.CacheExists(EndClientIDComboBox_CACHEITEM.CacheItemID)) OrElse (Date.Compare(EndClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    EndClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region


    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
        End Sub

        ''' <summary>
        ''' This flag is only ever set to True by the JobID setter and is never reset by it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        'Screen Specific Spawn Parameters for Call
        Private _JobID As Integer? = Nothing
        Public Property JobID As Integer?
            Get
                Return _JobID
            End Get
            Set(ByVal value As Integer?)
                _JobID = value
                ' Assigning Nothing leaves the flag unchanged, so setting JobID to 5 and then to
                ' Nothing keeps HasSpawnCallValue True.
                If value Is Nothing = False Then HasSpawnCallValue = True
            End Set
        End Property


    End Class

End Namespace
