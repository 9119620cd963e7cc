' Holds a fixed set of ten Boolean flags for a quote: add or edit mode, missing file location or
' total, sent, no job, and one flag per quote status. Every value is set once through the
' constructor and exposed only as a read-only property, so each State is an immutable snapshot.
Namespace Quote.Details

Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property HasNoFileLocation As Boolean
	Public ReadOnly Property HasNoTotalExcVAT As Boolean
	Public ReadOnly Property IsSent As Boolean
	Public ReadOnly Property NotHasJob As Boolean
	Public ReadOnly Property QuoteStatusID_Accepted As Boolean
	Public ReadOnly Property QuoteStatusID_Cancelled As Boolean
	Public ReadOnly Property QuoteStatusID_New As Boolean
	Public ReadOnly Property QuoteStatusID_Rejected As Boolean

	''' <summary>
	''' Every argument is copied to the property of the same name; there are no checks, so several
	''' status flags can be True together if the caller passes them that way.
	''' </summary>
	Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoFileLocation As Boolean, ByVal HasNoTotalExcVAT As Boolean, ByVal IsSent As Boolean, ByVal NotHasJob As Boolean, ByVal QuoteStatusID_Accepted As Boolean, ByVal QuoteStatusID_Cancelled As Boolean, ByVal QuoteStatusID_New As Boolean, ByVal QuoteStatusID_Rejected As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.HasNoFileLocation = HasNoFileLocation
		Me.HasNoTotalExcVAT = HasNoTotalExcVAT
		Me.IsSent = IsSent
		Me.NotHasJob = NotHasJob
		Me.QuoteStatusID_Accepted = QuoteStatusID_Accepted
		Me.QuoteStatusID_Cancelled = QuoteStatusID_Cancelled
		Me.QuoteStatusID_New = QuoteStatusID_New
		Me.QuoteStatusID_Rejected = QuoteStatusID_Rejected
	End Sub
End Structure


End Namespace
