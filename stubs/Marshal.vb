' Stand-in for System.Runtime.InteropServices.Marshal.ReleaseComObject, which throws under mono for
' anything that is not a COM object. The Excel and AutoCAD stand-ins hold no COM reference, so
' there is nothing to release and the count left is 0.
Public Class Marshal
    Public Shared Function ReleaseComObject(o As Object) As Integer
        Return 0
    End Function
End Class
