' Holds optional values that a caller can pass to the stock movement list through
' ISpawnParameters, and records whether any value was given. Each setter stores its value and may
' then raise HasSpawnCallValue. No setter lowers that flag again, so it stays True even if a value
' is later set back to Nothing. The integer values raise the flag whenever they are not Nothing.
' IsCurrent raises it only when set to True.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Models.RENNONOR
Imports RalnoRo.WinForms.Interfaces
Namespace Stock_Movement.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False and is turned on by the setters below; no setter in this class sets it back
        ''' to False.
        ''' </summary>
        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' IsCurrent reads False until it is set, while the integer values below read Nothing until
        ''' set.
        ''' </summary>
        Private _IsCurrent As Boolean? = False
        Private _ProductID As Integer? = Nothing
        Private _ProductionListNo As Integer? = Nothing
        Private _ProductTypeID As Integer? = Nothing
        Private _PurchaseOrderNo As Integer? = Nothing
        Private _StockLocationID As Integer? = Nothing
        Private _StockTakeNo As Integer? = Nothing

        Property IsCurrent As Boolean?
            Get
                Return _IsCurrent
            End Get
            Set(ByVal value As Boolean?)
                _IsCurrent = value
                ' In an If, a nullable Boolean that is Nothing counts as False, so only True
                ' raises the flag; setting False or Nothing leaves the flag as it was.
                If value Then HasSpawnCallValue = True
            End Set
        End Property
        Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(ByVal value As Integer?)
                _ProductID = value
                ' Any non-null number raises the flag, zero included; the other integer setters
                ' follow the same rule.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Property ProductionListNo As Integer?
            Get
                Return _ProductionListNo
            End Get
            Set(ByVal value As Integer?)
                _ProductionListNo = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Property ProductTypeID As Integer?
            Get
                Return _ProductTypeID
            End Get
            Set(ByVal value As Integer?)
                _ProductTypeID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Property PurchaseOrderNo As Integer?
            Get
                Return _PurchaseOrderNo
            End Get
            Set(ByVal value As Integer?)
                _PurchaseOrderNo = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Property StockLocationID As Integer?
            Get
                Return _StockLocationID
            End Get
            Set(ByVal value As Integer?)
                _StockLocationID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Property StockTakeNo As Integer?
            Get
                Return _StockTakeNo
            End Get
            Set(ByVal value As Integer?)
                _StockTakeNo = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
