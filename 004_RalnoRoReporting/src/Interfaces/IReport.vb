Imports RalnoRo.Reporting.Rendering

Namespace Interfaces

    ''' <summary>A report: builds its document from the data it loaded, and names its file.</summary>
    Public Interface IReport
        ReadOnly Property DocumentFileName As String
        Function GenerateReport() As RalnoRoReport
    End Interface

End Namespace
