' Stand-in for Microsoft.VisualBasic's GetObject, which fails under mono ("Cannot create ActiveX
' component."). A running program cannot be attached to here, so the stand-in application that the
' class argument names is made as CreateObject makes it.
Public Module RunningObjects
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Return CreateObject([Class])
    End Function
End Module
