' Carries the optional values given when the stocktake details screen is opened, and uses
' HasSpawnCallValue to flag whether any of them was supplied. Each setter stores its value and
' raises the flag for a non-Nothing value, or for True in the case of IsMainTab. No setter ever
' lowers the flag again.
Imports RalnoRo.WinForms.Interfaces

Namespace Stocktake.Details

    Public Class SpawnParameters : Implements ISpawnParameters

        ''' <summary>
        ''' Starts False and becomes True once any property below is given a value; clearing that
        ''' property later leaves it True.
        ''' </summary>
        Public Property HasSpawnCallValue() As Boolean = False _
        Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Defaults to False rather than Nothing, but the default does not raise HasSpawnCallValue,
        ''' because only the setter does that.
        ''' </summary>
        Private _IsMainTab As Boolean? = False
        Public Property IsMainTab As Boolean?
            Get
                Return Me._IsMainTab
            End Get
            Set
                Me._IsMainTab = Value

                ' A Nullable Boolean that is Nothing or False counts as not true here, so only
                ' assigning True raises the flag.
                If Value Then
                    Me.HasSpawnCallValue = True
                End If

            End Set
        End Property

        Private _ProductID As Integer? = Nothing
        Public Property ProductID As Integer?
            Get
                Return Me._ProductID
            End Get
            Set
                Me._ProductID = Value

                ' Any non-Nothing ID counts as supplied, zero included.
                If Value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If

            End Set
        End Property

        Private _ProductTypeID As Integer? = Nothing
        Public Property ProductTypeID As Integer?
            Get
                Return Me._ProductTypeID
            End Get
            Set
                Me._ProductTypeID = Value

                If Value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If

            End Set
        End Property


        Private _StocktakeID As Integer? = Nothing
        Public Property StocktakeID As Integer?
            Get
                Return Me._StocktakeID
            End Get
            Set
                Me._StocktakeID = Value

                If Value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If

            End Set
        End Property

    End Class

End Namespace
