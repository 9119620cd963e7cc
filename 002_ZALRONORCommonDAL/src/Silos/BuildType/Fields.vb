' Column names for reading BuildType rows, such as ISACTIVE in ApplyLinq filtering.
Namespace Silos.BuildType
  Public Module Fields

    Public BUILDTYPEID As String = "BUILDTYPEID"
    Public BUILDTYPENAME As String = "BUILDTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"

  End Module

End Namespace
