' Moves one configuration record between the data layer and the editor's text boxes.
' RefreshControls clears the boxes on first load, fetches the record by ConfigID into SCREENDATA
' through LoadScreenData and copies each stored value into its box. Main_Save sends the box values
' back and adopts the returned ConfigID. IsDirty, which Configuration.Refresh reads, is cleared
' after each completed load and each successful save.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.DAL.ConstantsEnums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports SILO = ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers

Namespace Config.Editor
  
   Public Class DataBinder

#Region " Properties "
      ''' <summary>
      ''' Cleared here after a completed load or a successful save; Configuration.Refresh reloads
      ''' the controls whenever it is True.
      ''' </summary>
      Public Property IsDirty As Boolean = False

#End Region

#Region " Fields "
      Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
      Public Sub New(configuration As Configuration)
         _cfg = configuration
         IsDirty = False
      End Sub

#End Region

#Region " Private Methods "

      ''' <summary>
      ''' Leaves SCREENDATA.CacheItem Nothing when there is no ConfigID. It throws
      ''' ScreenDataException when the fetch fails or does not return a single row, and
      ''' Configuration.Refresh turns that exception into an abort.
      ''' </summary>
      Private Sub LoadScreenData()
         With _cfg.Fields
            If .ConfigID IsNot Nothing Then
               ' Get all the screen data.
               Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.[Get](.ConfigID)
               If Not cacheItem.Success Then
                  Throw New ScreenDataException(cacheItem, False)
               End If
               If Not cacheItem.IsSingleRow Then
                  Throw New ScreenDataException(cacheItem, True)
               End If
               SCREENDATA.CacheItem = cacheItem
            Else
               SCREENDATA.CacheItem = Nothing
            End If
         End With
      End Sub

#End Region

#Region " Public Methods "
      Public Sub RefreshControls()
         With _cfg.Fields
            ' Events are suppressed while values are written and switched back on in the Finally
            ' block, even when loading throws.
            Settings.WFSV.IsSuppressEvents = True
            Try

            ' On first load every box and the key fields are cleared before ConfigID is taken from
            ' SpawnParameters, so a Nothing ConfigID leaves every box empty.
            If Not _cfg.IsInitialised Then
               .ConfigID = Nothing
               .CurrentDateTime = Nothing
               
               .CCEmailAddressTextBox.Value = Nothing
               .CompanyAddressDetailsTextBox.Value = Nothing
               .CompanyContactDetailsTextBox.Value = Nothing
               .CompanyFooterTextBox.Value = Nothing
               .DefaultSignatureTextBox.Value = Nothing
               .JobFooterTextTextBox.Value = Nothing
               .QuoteFooterTextTextBox.Value = Nothing
               .TestEmailAddressTextBox.Value = Nothing
               .ConfigID = _cfg.SpawnParameters.ConfigID
            End If

            LoadScreenData()

            ' This Return still runs the Finally block but skips the reset of IsDirty.
            If _cfg.IsAbortAndClose Then
               Return
            End If

            ' Each value is copied only when there is a ConfigID, since SCREENDATA.CacheItem is
            ' Nothing otherwise. CurrentDateTime is kept so that Main_Save can send it back with
            ' the edited values.
            If .ConfigID IsNot Nothing Then
               .CurrentDateTime = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(SILO.Config.Fields.CurrentDateTime, True)
            End If
            If .ConfigID IsNot Nothing Then
               .CCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.CCEmailAddress, True)
            End If
            If .ConfigID IsNot Nothing Then
               .CompanyAddressDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.CompanyAddressDetails, True)
            End If
            If .ConfigID IsNot Nothing Then
               .CompanyContactDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.CompanyContactDetails, True)
            End If
            If .ConfigID IsNot Nothing Then
               .CompanyFooterTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.CompanyFooter, True)
            End If
            If .ConfigID IsNot Nothing Then
               .DefaultSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.DefaultSignature, True)
            End If
            If .ConfigID IsNot Nothing Then
               .JobFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.JobFooterText, True)
            End If
            If .ConfigID IsNot Nothing Then
               .QuoteFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.QuoteFooterText, True)
            End If
            If .ConfigID IsNot Nothing Then
               .TestEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SILO.Config.Fields.TestEmailAddress, True)
            End If

            Finally
            Settings.WFSV.IsSuppressEvents = False
            End Try
            ' Sits after the Try, so an exception from LoadScreenData leaves IsDirty unchanged.
            IsDirty = False
         End With
      End Sub

      Public Sub SetControlInitialValues()
      End Sub

#End Region

#Region "Save & Validation"
      ''' <summary>
      ''' Collects error messages in a list and, when any exist, shows them in one message box
      ''' joined by new lines. It returns True only when the list is empty.
      ''' </summary>
      Public Function Main_PreSave() As Boolean

         With _cfg.Fields
            Dim errMsg As New List(Of String)

            If errMsg.Count > 0 Then
               MessageBoxHelper.ShowOK(String.Join(vbNewLine, errMsg), False)
            End If

            Return (errMsg.Count = 0)
         End With

      End Function

      Public Function Main_Save() As Boolean
         With _cfg.Fields
            Dim procResult As DAL.Framework.ProcResult
            ' Sends all eight box values, plus the loaded ConfigID and CurrentDateTime, in one
            ' call.
            procResult = RENNONOR.DataLayer.Config.Save(.CCEmailAddressTextBox.Value, .CompanyAddressDetailsTextBox.Value, .CompanyContactDetailsTextBox.Value, .CompanyFooterTextBox.Value, .ConfigID, .CurrentDateTime, .DefaultSignatureTextBox.Value, .JobFooterTextTextBox.Value, .QuoteFooterTextTextBox.Value, .TestEmailAddressTextBox.Value)

            If procResult.Success Then
               ' Taking ReturnValue as ConfigID means a record saved without an id gets one, which
               ' later saves and loads then use.
               .ConfigID = procResult.ReturnValue
               IsDirty = False
            Else
               ' Only failures that are not validation failures are logged, but the user message
               ' is shown for every failure.
               If procResult.IsNotValidation Then
                  MainForm.LogScreenProcResultError(procResult)
               End If
               MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
         End With
      End Function

#End Region

   End Class
End Namespace
