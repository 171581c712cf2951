Namespace My
    Partial Friend Class MyApplication
        ' The CAD host passes the exchange file's path as the first argument; without one the
        ' file is JWC_TEMP.TXT in the working folder, the name under which the host writes it.
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            If e.CommandLine.Count > 0 Then
                Hairetsu.sFilePathJ = e.CommandLine(0)
            Else
                Hairetsu.sFilePathJ = "JWC_TEMP.TXT"
            End If
        End Sub
    End Class
End Namespace
