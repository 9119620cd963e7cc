Imports RalnoRo.Reporting.Constants

Namespace Sections

    ''' <summary>A part of a report's body, laid out on the page below the one before it.</summary>
    Public MustInherit Class Section
        Public ReadOnly Property PageType As PageTypes
        Public ReadOnly Property Data As DataTable

        Protected Sub New(pageType As PageTypes, data As DataTable)
            Me.PageType = pageType
            Me.Data = data
        End Sub
    End Class

End Namespace
