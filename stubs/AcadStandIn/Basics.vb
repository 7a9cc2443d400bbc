' Plain stand-in for the AutoCAD host, which can't be had here: the geometry, colour and runtime
' types that the plug-in calls.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ''' <summary>
        ''' Applies only the matrix's displacement, while AutoCAD applies the whole transform,
        ''' rotation and scaling included.
        ''' </summary>
        Public Function TransformBy(transform As Matrix3d) As Point3d
            Return Me + transform.Displacement
        End Function

        Public Function DistanceTo(point As Point3d) As Double
            Return (Me - point).Length
        End Function

        Public Shared Operator +(point As Point3d, vector As Vector3d) As Point3d
            Return New Point3d(point.X + vector.X, point.Y + vector.Y, point.Z + vector.Z)
        End Operator

        Public Shared Operator -(point As Point3d, other As Point3d) As Vector3d
            Return New Vector3d(point.X - other.X, point.Y - other.Y, point.Z - other.Z)
        End Operator

        Public Shared Operator =(point As Point3d, other As Point3d) As Boolean
            Return point.Equals(other)
        End Operator

        Public Shared Operator <>(point As Point3d, other As Point3d) As Boolean
            Return Not point.Equals(other)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double
        Public Shared ReadOnly ZAxis As New Vector3d(0, 0, 1)

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Shared Operator *(vector As Vector3d, factor As Double) As Vector3d
            Return New Vector3d(vector.X * factor, vector.Y * factor, vector.Z * factor)
        End Operator
    End Structure

    Public Structure Point2d
        Public ReadOnly X, Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    ''' <summary>A displacement: the only transform that the plug-in sets.</summary>
    Public Structure Matrix3d
        Friend ReadOnly Displacement As Vector3d

        Friend Sub New(displacement As Vector3d)
            Me.Displacement = displacement
        End Sub
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByAci
    End Enum

    Public Class Color
        ''' <summary>An AutoCAD colour index; 256 is ByLayer.</summary>
        Public ReadOnly Property ColorIndex As Short

        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color With {._ColorIndex = index}
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Runtime
    Public Enum CommandFlags
        Session
    End Enum

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        ''' <summary>
        ''' The flags are dropped, while AutoCAD keeps them; with Session it runs the command in the
        ''' application context instead of a document's.
        ''' </summary>
        Public Sub New(globalName As String, flags As CommandFlags)
            Me.New(globalName)
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Class RXClass
        Friend Type As Type
    End Class

    Public Class RXObject
        Public Shared Function GetClass(type As Type) As RXClass
            Return New RXClass With {.Type = type}
        End Function
    End Class
End Namespace
