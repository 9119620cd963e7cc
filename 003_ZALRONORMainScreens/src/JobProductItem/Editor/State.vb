' Holds the editor's add and edit mode flags and two record status flags in an immutable value set
' only through its constructor.
Namespace JobProductItem.Editor

    Public Structure State

#Region "Members"

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Add and Edit are stored independently, with no check between them.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasOpenProductionList As Boolean, ByVal IsNotCurrent As Boolean)
            _Add = Add
            _Edit = Edit
            _HasOpenProductionList = HasOpenProductionList
            _IsNotCurrent = IsNotCurrent
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasOpenProductionList As Boolean
        Public ReadOnly Property IsNotCurrent As Boolean
#End Region

#Region "Methods"

#End Region

    End Structure

End Namespace
