Imports System.Runtime.CompilerServices
Namespace Microsoft.Office
''' <summary>
''' Friend scope keeps this empty class visible only inside this assembly.
''' </summary>
Friend Class Interop
End Class
End Namespace
