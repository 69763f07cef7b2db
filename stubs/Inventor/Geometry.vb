' Stand-in for Inventor's geometry: no modelling kernel is rebuilt. Points, planes and lines are
' plain records, with real arithmetic only where the add-in reads a result (a distance, parallel
' planes, the plane of three points, the line where two planes meet, an offset by a parameter).
Namespace Inventor

    Public Class Point
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(ByVal other As Point) As Double
            Return Minus(other).Length
        End Function

        Friend Function Minus(ByVal other As Point) As Point
            Return New Point(X - other.X, Y - other.Y, Z - other.Z)
        End Function

        Friend Function Plus(ByVal other As Point, Optional ByVal factor As Double = 1) As Point
            Return New Point(X + factor * other.X, Y + factor * other.Y, Z + factor * other.Z)
        End Function

        Friend Function Dot(ByVal other As Point) As Double
            Return X * other.X + Y * other.Y + Z * other.Z
        End Function

        Friend Function Cross(ByVal other As Point) As Point
            Return New Point(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X)
        End Function

        Friend ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(Dot(Me))
            End Get
        End Property

        ' The unit vector; a zero vector has no direction and throws.
        Friend Function Unit() As Point
            If Length < 0.000000001 Then Throw New ArgumentException("The geometry gives no direction.")
            Return New Point(X / Length, Y / Length, Z / Length)
        End Function
    End Class

    ''' <summary>
    ''' Empty here, unlike Inventor's Point2d, which has X and Y coordinates and methods such as
    ''' DistanceTo.
    ''' </summary>
    Public Class Point2d
    End Class

    Public Class Box
        Public ReadOnly Property MinPoint As Point
        Public ReadOnly Property MaxPoint As Point

        Friend Sub New(ByVal minPoint As Point, ByVal maxPoint As Point)
            Me.MinPoint = minPoint
            Me.MaxPoint = maxPoint
        End Sub
    End Class

    Public Class Plane
        Public ReadOnly Property RootPoint As Point
        Public ReadOnly Property Normal As Point

        Friend Sub New(ByVal rootPoint As Point, ByVal normal As Point)
            Me.RootPoint = rootPoint
            Me.Normal = normal.Unit()
        End Sub

        Public Function IsParallelTo(ByVal other As Plane, Optional ByVal tolerance As Double = 0.000001) As Boolean
            Return Normal.Cross(other.Normal).Length < tolerance
        End Function
    End Class

    Public Class Line
        Public ReadOnly Property RootPoint As Point
        Public ReadOnly Property Direction As Point

        Friend Sub New(ByVal rootPoint As Point, ByVal direction As Point)
            Me.RootPoint = rootPoint
            Me.Direction = direction.Unit()
        End Sub
    End Class

    Public Class TransientGeometry
        Public Function CreatePoint(Optional ByVal x As Double = 0, Optional ByVal y As Double = 0, Optional ByVal z As Double = 0) As Point
            Return New Point(x, y, z)
        End Function
    End Class

    Public Class Face
        Public ReadOnly Property Name As String
        Public ReadOnly Property Plane As Plane

        Friend Sub New(ByVal name As String, ByVal plane As Plane)
            Me.Name = name
            Me.Plane = plane
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class MeasureTools
        ' Two parallel planar faces are their planes' distance apart; other planes meet.
        Public Function GetMinimumDistance(ByVal entityOne As Object, ByVal entityTwo As Object) As Double
            ' Only Face arguments work here, and each face counts as its unbounded plane, so
            ' non-parallel faces give 0 and parallel ones the gap between their planes; Inventor
            ' measures the bounded entities themselves and also accepts points, edges and bodies.
            Dim one As Plane = CType(entityOne, Face).Plane
            Dim two As Plane = CType(entityTwo, Face).Plane
            If Not one.IsParallelTo(two) Then Return 0
            Return Math.Abs(two.RootPoint.Minus(one.RootPoint).Dot(one.Normal))
        End Function
    End Class

    Public Class Sketch
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _element.@name
            End Get
        End Property

        Public ReadOnly Property SketchLines As List(Of SketchLine)
            Get
                ' Each read builds a new list of new SketchLine objects indexed from 0, whereas
                ' Inventor's SketchLines collection is indexed from 1.
                Return _element.Elements("line").Select(Function(e) New SketchLine(Vec(e.@from), Vec(e.@to))).ToList()
            End Get
        End Property
    End Class

    Public Class SketchLine
        Public ReadOnly Property StartPoint As Point
        Public ReadOnly Property EndPoint As Point

        Friend Sub New(ByVal startPoint As Point, ByVal endPoint As Point)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class WorkPoint
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property Point As Point

        Friend Sub New(ByVal point As Point)
            Me.Point = point
        End Sub
    End Class

    Public Class WorkPoints
        Inherits List(Of WorkPoint)

        ''' <summary>
        ''' Construction is ignored here, whereas Inventor uses it to make a construction work
        ''' point.
        ''' </summary>
        Public Function AddFixed(ByVal point As Point, Optional ByVal construction As Boolean = False) As WorkPoint
            Dim added As New WorkPoint(point)
            Add(added)
            Return added
        End Function
    End Class

    Public Class WorkAxis
        Public Property Name As String
        Public ReadOnly Property Line As Line

        Friend Sub New(ByVal line As Line)
            Me.Line = line
        End Sub
    End Class

    Public Class WorkAxes
        Inherits List(Of WorkAxis)

        ' The line where the two planes meet; parallel planes throw.
        Public Function AddByTwoPlanes(ByVal planeOne As WorkPlane, ByVal planeTwo As WorkPlane, Optional ByVal construction As Boolean = False) As WorkAxis
            Dim n1 As Point = planeOne.Plane.Normal
            Dim n2 As Point = planeTwo.Plane.Normal
            Dim direction As Point = n1.Cross(n2).Unit()
            Dim d1 As Double = n1.Dot(planeOne.Plane.RootPoint)
            Dim d2 As Double = n2.Dot(planeTwo.Plane.RootPoint)
            ' The point of the line nearest the origin: a combination of the two normals.
            Dim n12 As Double = n1.Dot(n2)
            Dim det As Double = 1 - n12 * n12
            Dim root As Point = New Point(0, 0, 0).Plus(n1, (d1 - d2 * n12) / det).Plus(n2, (d2 - d1 * n12) / det)
            Dim added As New WorkAxis(New Line(root, direction))
            Add(added)
            Return added
        End Function
    End Class

    Public Class WorkPlane
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property Plane As Plane
        Private ReadOnly _owner As WorkPlanes

        Friend Sub New(ByVal plane As Plane, ByVal owner As WorkPlanes)
            Me.Plane = plane
            _owner = owner
        End Sub

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class WorkPlanes
        Inherits List(Of WorkPlane)

        Private ReadOnly _definition As ComponentDefinition

        Friend Sub New(ByVal definition As ComponentDefinition)
            _definition = definition
        End Sub

        Private Function Added(ByVal rootPoint As Point, ByVal normal As Point) As WorkPlane
            Dim plane As New WorkPlane(New Plane(rootPoint, normal), Me)
            Add(plane)
            Return plane
        End Function

        Public Overloads Function Item(ByVal index As Object) As Object
            Return Me(CInt(index) - 1)
        End Function

        Public Function AddByThreePoints(ByVal pointOne As WorkPoint, ByVal pointTwo As WorkPoint, ByVal pointThree As WorkPoint, Optional ByVal construction As Boolean = False) As WorkPlane
            Dim a As Point = pointOne.Point
            Return Added(a, pointTwo.Point.Minus(a).Cross(pointThree.Point.Minus(a)))
        End Function

        Public Function AddByTwoLines(ByVal lineOne As WorkAxis, ByVal lineTwo As WorkAxis, Optional ByVal construction As Boolean = False) As WorkPlane
            ' Parallel lines give a zero normal and throw here, while Inventor builds the plane
            ' through two parallel coplanar lines; lines that do not meet are not rejected here
            ' either.
            Return Added(lineOne.Line.RootPoint, lineOne.Line.Direction.Cross(lineTwo.Line.Direction))
        End Function

        ' The plane through the sketch line whose normal makes the given angle (degrees) with the
        ' plane's normal; a line square to the plane gives no such plane and throws.
        Public Function AddByLinePlaneAndAngle(ByVal line As Object, ByVal plane As WorkPlane, ByVal angle As Object, Optional ByVal construction As Boolean = False) As WorkPlane
            Dim sketchLine As SketchLine = CType(line, SketchLine)
            Dim direction As Point = sketchLine.EndPoint.Minus(sketchLine.StartPoint).Unit()
            Dim side As Point = direction.Cross(plane.Plane.Normal).Unit()
            Dim across As Point = side.Cross(direction)
            Dim radians As Double = Num(CStr(angle)) * Math.PI / 180
            Return Added(sketchLine.StartPoint, New Point(0, 0, 0).Plus(across, Math.Cos(radians)).Plus(side, Math.Sin(radians)))
        End Function

        ' The offset is an expression: a user parameter's name, optionally divided by a number,
        ' as in "d0/ 2" or "d0/(-2)".
        Public Function AddByPlaneAndOffset(ByVal plane As WorkPlane, ByVal offset As Object, Optional ByVal construction As Boolean = False) As WorkPlane
            ' The parameter's current value is read once, so the plane does not follow later
            ' changes to it as an Inventor offset plane does, and only the forms above are parsed.
            Dim parts() As String = CStr(offset).Split("/"c)
            Dim distance As Double = CDbl(_definition.Parameters.UserParameters.Item(parts(0).Trim()).Value)
            If parts.Length > 1 Then distance /= Num(parts(1).Trim().Trim("("c, ")"c))
            Return Added(plane.Plane.RootPoint.Plus(plane.Plane.Normal, distance), plane.Plane.Normal)
        End Function
    End Class

End Namespace
