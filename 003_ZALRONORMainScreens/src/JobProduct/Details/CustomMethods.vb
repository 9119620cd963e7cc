Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Settings
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Helpers


Namespace JobProduct.Details
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods


		Private _cfg As Configuration


		Friend Sub New(ByVal config As Configuration)

			Me._cfg = config

		End Sub

		Friend Function EditProductionListButton_PreNav( _
			ByVal sender As Object, _
			ByVal e As System.EventArgs _
		) As ICustomMethodResult

			With Me._cfg.Fields

				If Not MessageBoxHelper.ShowYesNo("This action will generate a Production List for all items available in stock. Are you sure you want to continue?", False) = Windows.Forms.DialogResult.Yes Then
					' Declining returns before the generate call, so nothing is written and
					' NewProductionListID keeps its earlier value.
					Return New CustomMethodCancel
				End If

				' The selected job is passed as is; nothing here checks that a job is selected.
				Dim procResult As DAL.Framework.ProcResult = DataLayer.ProductionList_Generate.Execute(.JobIDFilterComboBox.SelectedValue, Nothing)

				If Not procResult.Success Then
					Return New CustomMethodError(procResult)
				Else
					' The new list's ID is stored only when generation succeeds; on failure the
					' earlier value stays.
					.NewProductionListID = procResult.ReturnValue
				End If

			End With

			Return New CustomMethodSuccess

		End Function

		Friend Function JobProduct_Total_EditReturnToStockListButton_PreNav( _
			ByVal sender As Object, _
			ByVal e As System.EventArgs _
		) As ICustomMethodResult

			With Me._cfg.Fields

				If Not MessageBoxHelper.ShowYesNo("This action will generate a 'Return to Stock' List. Are you sure you want to continue?", False) = Windows.Forms.DialogResult.Yes Then
					' Declining returns before the generate call, so no return-to-stock list is
					' created.
					Return New CustomMethodCancel
				End If

				Dim procResult As DAL.Framework.ProcResult = DataLayer.ProductionList_GenerateReturnToStock.Execute(.JobIDFilterComboBox.SelectedValue, Nothing)

				If Not procResult.Success Then
					Return New CustomMethodError(procResult)
				Else
					.NewProductionListID = procResult.ReturnValue
				End If

			End With

			Return New CustomMethodSuccess

		End Function

		Friend Function ClientIDFilterComboBox_SelectedValueChanged( _
			ByVal sender As System.Object, _
			ByVal e As System.EventArgs _
		) As ZALRONOR.Common.Structures.ICustomMethodResult

			'need to ensure the 'Go To Worksheet' button is enabled or disabled
			Me._cfg.Refresh()

			Return New ZALRONOR.Common.Structures.CustomMethodSuccess

		End Function

		Friend Function JobIDFilterComboBox_SelectedValueChanged( _
			ByVal sender As System.Object, _
			ByVal e As System.EventArgs _
		) As ZALRONOR.Common.Structures.ICustomMethodResult

			'need to ensure the 'Go To Worksheet' button is enabled or disabled

			Me._cfg.Refresh()

			Return New ZALRONOR.Common.Structures.CustomMethodSuccess

		End Function

		Friend Function ViewProductionListButton_Click( _
			ByVal sender As System.Object, _
			ByVal e As System.EventArgs _
		) As ZALRONOR.Common.Structures.ICustomMethodResult

			With Me._cfg.Fields

				'Get the Open Production List ID for this Job (We don't need to be concerned about
				'the production list type, this button should have been enabled for a job with an open production list of
				'either type

				Dim cacheItem As DAL.Framework.CacheItem = DataLayer.Job.Get(.JobIDFilterComboBox.SelectedValue)

				If Not cacheItem.Success Then
					Return New CustomMethodError(cacheItem)
				ElseIf Not cacheItem.IsSingleRow Then
					Return New CustomMethodDataError(cacheItem)
				End If

				' This read is nullable, so a job with no open list passes Nothing as the list ID
				' to the opened screen.
				Dim currentOpenProdutionListID As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Job.Fields.OPENPRODUCTIONLISTID)

				'Need to check the production list type --- if it is return to stock list then we need to open that form
				Dim productionListTypeID As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.Job.Fields.OPENPRODUCTIONLISTTYPEID)

				' If the list type is Nothing, the nullable comparison gives Nothing, which If
				' treats as False, so such a job opens the return-to-stock screen.
				If (productionListTypeID = CInt(ZALRONOR.Common.DAL.Constants.Enums.ProductionListType.PickToProduction)) Then

					ZALRONOR.Main.MainForm.OpenScreen(GetType(Screens.ProductionList.Details.Configuration), _
					New ProductionList.Details.SpawnParameters() With {.ProductionListID = currentOpenProdutionListID}, False)

				Else
					ZALRONOR.Main.MainForm.OpenScreen(GetType(Screens.ReturnToStockList.Details.Configuration), _
					New ReturnToStockList.Details.SpawnParameters() With {.ProductionListID = currentOpenProdutionListID}, False)

				End If

			End With

			Return New ZALRONOR.Common.Structures.CustomMethodSuccess

		End Function


	End Class
End Namespace
