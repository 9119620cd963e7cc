' Builds and holds the controls and key values for the purchase order delivery confirmation
' screen, along with a shared cache slot and the spawn parameters used to open it. The Fields
' constructor creates the title and subtitle labels, the Close and Save buttons, and two read-only
' text boxes with their captions. It tags the Save button and the main controls with the "Stock"
' security group. View later places these same instances into its layout. SCREENDATA keeps one
' CacheItem in module-level state, so every caller sees and clears the same item, and
' SpawnParameters records a purchase order ID and flags that one was supplied.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Views
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Layout.Panels


Namespace PurchaseOrder_Delivery.Editor
    Public Class Fields
        Implements IFields

        ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Fixed default screen identifier exposed through IFields; it is nullable to match the
        ''' interface.
        ''' </summary>
        Public Property AppScreenID As Integer? = 2346 _
            Implements IFields.AppScreenID


        ''' <summary>
        ''' Save control which shows the Save button below the main screen panel. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button _
            Implements IFields.MainSaveButton

        ''' <summary>
        ''' Cancel control which shows the Close button below the main screen panel. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button _
            Implements IFields.MainCancelButton


        ''' <summary>
        ''' These are nullable so that an unset key stays Nothing rather than looking like a real
        ''' zero ID.
        ''' </summary>
        Public Property DeliveryLocationID As Integer? = Nothing

        Public Property PurchaseOrderID As Integer? = Nothing
        Public Property PurchaseOrderNo As Integer? = Nothing
        Public Property SupplierID As Integer? = Nothing

        Public Property PurchaseOrderNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PurchaseOrderNoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property SupplierNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SupplierNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Each control is created once here, and View places these same instances, so settings
        ''' made here or later on these properties are what the screen shows.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            'HEADER PANEL CONTROLS
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Confirm Order Delivery"
            }

            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' Both buttons are 29 high with DefaultTabStop False; only Save is marked IsDataAction
            ' and put in the Stock security group.
            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock"


            '******************************************************************
            ' MAIN UI CONTROLS
            '******************************************************************
            Me.PurchaseOrderNoTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "PurchaseOrderNoTextTextBox",
                .Height = 23
            }
            ' The order number is display-only: DesignPermissionType ReadOnly is set alongside the
            ' Stock group, and SupplierNameTextBox repeats the same pair of settings.
            Me.PurchaseOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Stock"
            Me.PurchaseOrderNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Me.PurchaseOrderNoTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Order No:"
            }
            ' Labels carry the security group but no design permission type, unlike their text
            ' boxes.
            Me.PurchaseOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            Me.SupplierNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "SupplierNameTextBox",
                .Height = 23
            }
            Me.SupplierNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            Me.SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Me.SupplierNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Supplier:"
            }
            Me.SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

        End Sub

    End Class
    ''' <summary>
    ''' Utility Class Used To Store Current Cache Items.
    ''' </summary>
    Friend Module SCREENDATA

        ''' <summary>
        ''' Module-level, so one CacheItem is shared by every user of SCREENDATA, and IsValid may
        ''' reset it to Nothing for all of them.
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns true if record exists in cache and has not expired.
        ''' If expired, object is reset to avoid null object errors.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsValid() As Boolean
            'NICE WAY TO SIMPLIFY LOADING CURRENT OBJECT AND CLEARING CACHE IF IT HAS EXPIRED AND PASSING TO CONSUMER CODE
            If CacheItem Is Nothing Then Return Nothing

            ' A missing CacheItem has already returned Nothing, which a Boolean function turns
            ' into False, so missing and expired items both read as False.
            Dim blnCacheExists As Boolean = RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID)
            ' Or evaluates both sides. If the data layer check returns False, or ExpiryDateTime is
            ' at or before now, the slot is cleared so later reads see Nothing. For example, an
            ' item expiring exactly at the current time counts as expired.
            If blnCacheExists = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return Nothing
            End If
            Return True
        End Function

    End Module


    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Stays False until a non-Nothing PurchaseOrderID is assigned; setting Nothing afterwards
        ''' does not turn it back to False.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False _
            Implements ISpawnParameters.HasSpawnCallValue
        Private _PurchaseOrderID As Integer? = Nothing
        Public Property PurchaseOrderID As Integer?
            Get
                Return _PurchaseOrderID
            End Get
            Set(ByVal Value As Integer?)
                _PurchaseOrderID = Value
                If Value Is Nothing = False Then Me.HasSpawnCallValue = True
            End Set
        End Property
    End Class


End Namespace
