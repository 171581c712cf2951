' Stand-in for AutoCAD: a plain drawing with the members of its automation types that AcadOut
' calls. Each entity drawn and each rotation is written as one line to standard output, so that a
' run shows the drawing. The point pick returns the point set in the environment variable
' ACAD_PICK_POINT as "x,y" (the origin when it is unset).
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop
    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        Public Property Visible As Boolean
        Public ReadOnly Property ActiveDocument As New AcadDocument
    End Class

    Public Class AcadDocument
        Public ReadOnly Property Linetypes As New AcadLineTypes
        Public Property ActiveLinetype As AcadLineType = Linetypes.Item("ByLayer")
        Public ReadOnly Property Utility As New AcadUtility
        Public ReadOnly Property ModelSpace As AcadModelSpace

        Public Sub New()
            ModelSpace = New AcadModelSpace(Me)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Interop.Common
    Public Class AcadLineType
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class AcadLineTypes
        Private ReadOnly Loaded As New List(Of AcadLineType) From {New AcadLineType("ByLayer"), New AcadLineType("ByBlock"), New AcadLineType("Continuous")}

        ''' <summary>A loaded linetype; one that is not loaded fails.</summary>
        Public Function Item(Index As Object) As AcadLineType
            Dim found As AcadLineType = Loaded.Find(Function(lt) String.Equals(lt.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then
                Throw New ArgumentException("Linetype " & CStr(Index) & " is not loaded.")
            End If
            Return found
        End Function

        ''' <summary>
        ''' FileName is ignored and the name is simply added, so any name loads and a name can be
        ''' added twice; AutoCAD reads the definition from the file and fails on a name the file
        ''' lacks.
        ''' </summary>
        Public Sub Load(Name As String, FileName As String)
            Loaded.Add(New AcadLineType(Name))
        End Sub
    End Class

    Public Class AcadUtility
        ''' <summary>
        ''' Unlike AutoCAD, which waits for the user to pick a point, this stub returns at once with
        ''' the point from ACAD_PICK_POINT, or the origin when it is unset, and z is always 0.
        ''' </summary>
        Public Function GetPoint(Optional Point As Object = Nothing, Optional Prompt As Object = Nothing) As Object
            Dim picked(2) As Double
            Dim setting As String = Environment.GetEnvironmentVariable("ACAD_PICK_POINT")
            If Not String.IsNullOrEmpty(setting) Then
                Dim parts() As String = setting.Split(","c)
                picked(0) = Double.Parse(parts(0), CultureInfo.InvariantCulture)
                picked(1) = Double.Parse(parts(1), CultureInfo.InvariantCulture)
            End If
            Console.WriteLine("GETPOINT " & CStr(Prompt) & " -> " & Drawn.Pnt(picked))
            Return picked
        End Function
    End Class

    Public Class AcadModelSpace
        Private ReadOnly Document As Interop.AcadDocument

        Friend Sub New(document As Interop.AcadDocument)
            Me.Document = document
        End Sub

        Public Sub AddLine(StartPoint As Object, EndPoint As Object)
            Console.WriteLine("LINE " & Drawn.Pnt(StartPoint) & " " & Drawn.Pnt(EndPoint) & " linetype=" & Document.ActiveLinetype.Name)
        End Sub

        Public Function AddText(TextString As String, InsertionPoint As Object, Height As Double) As AcadText
            Console.WriteLine("TEXT """ & TextString & """ " & Drawn.Pnt(InsertionPoint) & " height=" & Drawn.Num(Height))
            Return New AcadText(TextString)
        End Function

        Public Sub AddCircle(Center As Object, Radius As Double)
            Console.WriteLine("CIRCLE " & Drawn.Pnt(Center) & " radius=" & Drawn.Num(Radius))
        End Sub
    End Class

    Public Class AcadText
        Private ReadOnly TextString As String

        Friend Sub New(textString As String)
            Me.TextString = textString
        End Sub

        Public Sub Rotate(BasePoint As Object, RotationAngle As Double)
            Console.WriteLine("ROTATE """ & TextString & """ " & Drawn.Pnt(BasePoint) & " angle=" & Drawn.Num(RotationAngle))
        End Sub
    End Class

    ''' <summary>How the stand-in writes numbers and points.</summary>
    Friend Module Drawn
        Function Num(value As Double) As String
            Return value.ToString("0.######", CultureInfo.InvariantCulture)
        End Function

        Function Pnt(point As Object) As String
            Return Num(point(0)) & "," & Num(point(1))
        End Function
    End Module
End Namespace
