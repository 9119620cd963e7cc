' Adds a Clear extension that empties a BlockingCollection by taking and discarding items until
' its count is zero.
Imports System.Collections.Concurrent

Namespace Helpers
Module Extensions

    <System.Runtime.CompilerServices.Extension>
    Public Sub Clear(Of T)(blockingCollection As BlockingCollection(Of T))
        If blockingCollection Is Nothing Then Throw New ArgumentNullException(NameOf(blockingCollection))
        ' Count is read again on each pass, and the result of TryTake is ignored.
        While blockingCollection.Count > 0
            Dim item As T
            blockingCollection.TryTake(item)
        End While
    End Sub

End Module
End Namespace
