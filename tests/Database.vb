' Reads the database behind the service where no job reads a value back, through the mysql client.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Module Database
    Public Function Scalar(query As String) As String
        Dim start As New Diagnostics.ProcessStartInfo("mysql", "-N -B -e """ & query & """") With {.RedirectStandardOutput = True}
        Using mysql As Diagnostics.Process = Diagnostics.Process.Start(start)
            Dim output As String = mysql.StandardOutput.ReadToEnd().Trim()
            mysql.WaitForExit()
            Return output
        End Using
    End Function
End Module
