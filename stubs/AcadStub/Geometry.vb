' Stand-in for AutoCAD's Autodesk.AutoCAD.Geometry namespace (AutoCAD cannot run here):
' only the points, vectors, matrices and tolerance that TORTERIO and the stand-in use.
Namespace Autodesk.AutoCAD.Geometry

    Public Class Tolerance
        ''' <summary>
        ''' The equal-point tolerance set here is the one that Point2d.IsEqualTo, Point3d.IsEqualTo
        ''' and the Point3d = and &lt;&gt; operators all read.
        ''' </summary>
        Public Shared ReadOnly Property [Global] As New Tolerance(0.000000000001, 0.0000000001)
        Public Sub New(equalVector As Double, equalPoint As Double)
            Me.EqualVector = equalVector
            Me.EqualPoint = equalPoint
        End Sub
        Public ReadOnly Property EqualVector As Double
        Public ReadOnly Property EqualPoint As Double
    End Class

    Public Structure Point2d
        Public ReadOnly X As Double, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
        Public Shared ReadOnly Property Origin As Point2d = New Point2d(0, 0)
        Public Function IsEqualTo(other As Point2d) As Boolean
            Return Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2) <= Tolerance.Global.EqualPoint
        End Function
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property ZAxis As Vector3d = New Vector3d(0, 0, 1)
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property
        ''' <summary>Turns the vector by angle (radians, counter-clockwise) about axis.</summary>
        Public Function RotateBy(angle As Double, axis As Vector3d) As Vector3d
            Return TransformBy(Matrix3d.Rotation(angle, axis, Point3d.Origin))
        End Function
        Public Function TransformBy(m As Matrix3d) As Vector3d
            Return New Vector3d(m(0, 0) * X + m(0, 1) * Y + m(0, 2) * Z, m(1, 0) * X + m(1, 1) * Y + m(1, 2) * Z, m(2, 0) * X + m(2, 1) * Y + m(2, 2) * Z)
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property Origin As Point3d = New Point3d(0, 0, 0)
        Public Function IsEqualTo(other As Point3d) As Boolean
            Return (Me - other).Length <= Tolerance.Global.EqualPoint
        End Function
        Public Function GetVectorTo(other As Point3d) As Vector3d
            Return other - Me
        End Function
        Public Function TransformBy(m As Matrix3d) As Point3d
            Return New Point3d(m(0, 0) * X + m(0, 1) * Y + m(0, 2) * Z + m(0, 3), m(1, 0) * X + m(1, 1) * Y + m(1, 2) * Z + m(1, 3), m(2, 0) * X + m(2, 1) * Y + m(2, 2) * Z + m(2, 3))
        End Function
        ''' <summary>The point in the plane's coordinates; the stand-in knows only the XY plane.</summary>
        Public Function Convert2d(plane As Plane) As Point2d
            ' The plane argument is never read and Z is dropped. This matches AutoCAD only for the
            ' XY plane through the origin; AutoCAD gives the point in the axes of whatever plane
            ' is passed.
            Return New Point2d(X, Y)
        End Function
        Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator +(a As Point3d, v As Vector3d) As Point3d
            Return New Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z)
        End Operator
        ''' <summary>Like AutoCAD, = compares within the global tolerance.</summary>
        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.IsEqualTo(b)
        End Operator
        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a.IsEqualTo(b)
        End Operator
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    ''' <summary>The XY plane through the origin.</summary>
    Public Class Plane
    End Class

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    ''' <summary>A 4 x 4 affine matrix acting on column vectors.</summary>
    Public Structure Matrix3d
        Private ReadOnly m As Double(,)
        Private Sub New(values As Double(,))
            m = values
        End Sub
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Double
            Get
                If m Is Nothing Then Return If(row = column, 1.0, 0.0)
                Return m(row, column)
            End Get
        End Property
        Public Shared Function Displacement(v As Vector3d) As Matrix3d
            Return New Matrix3d(New Double(,) {{1, 0, 0, v.X}, {0, 1, 0, v.Y}, {0, 0, 1, v.Z}, {0, 0, 0, 1}})
        End Function
        Public Shared Function Scaling(s As Scale3d, center As Point3d) As Matrix3d
            Dim sc As New Matrix3d(New Double(,) {{s.X, 0, 0, 0}, {0, s.Y, 0, 0}, {0, 0, s.Z, 0}, {0, 0, 0, 1}})
            Return Displacement(center - Point3d.Origin) * sc * Displacement(Point3d.Origin - center)
        End Function
        ''' <summary>Rotation by angle about axis through center (Rodrigues' formula).</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim l = axis.Length, x = axis.X / l, y = axis.Y / l, z = axis.Z / l
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim r As New Matrix3d(New Double(,) {
                {t * x * x + c, t * x * y - s * z, t * x * z + s * y, 0},
                {t * x * y + s * z, t * y * y + c, t * y * z - s * x, 0},
                {t * x * z - s * y, t * y * z + s * x, t * z * z + c, 0},
                {0, 0, 0, 1}})
            Return Displacement(center - Point3d.Origin) * r * Displacement(Point3d.Origin - center)
        End Function
        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim r(3, 3) As Double
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i, j) += a(i, k) * b(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator
    End Structure

    Public Structure Extents3d
        Public ReadOnly MinPoint As Point3d, MaxPoint As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min : MaxPoint = max
        End Sub
        ''' <summary>The smallest box that holds all the points; AutoCAD's eInvalidExtents when there are none.</summary>
        Friend Shared Function FromPoints(points As IEnumerable(Of Point3d)) As Extents3d
            ' Throws InvalidOperationException with the status name as its message, unlike
            ' AutoCAD, where empty extents surface as an Autodesk.AutoCAD.Runtime.Exception whose
            ' ErrorStatus is InvalidExtents. A Catch for that AutoCAD type alone will not catch
            ' this one.
            If Not points.Any Then Throw New InvalidOperationException("eInvalidExtents")
            Return New Extents3d(New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z)),
                                 New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z)))
        End Function
    End Structure
End Namespace
