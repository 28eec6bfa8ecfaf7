''' <summary>
''' Project-wide values that the web methods set before they call the data layer: constringmap names
''' the Web.config connection string that GenericDA opens, and globalDB, where a method set it, the
''' company database that GenericDA opens on it.
''' </summary>
Public Module modGlobal
    Public constringmap As String
    Public globalDB As String
End Module
