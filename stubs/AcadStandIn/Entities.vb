' Plain stand-in for the AutoCAD host, which can't be had here: the entities that the plug-in
' draws, with the geometry that picking and the point monitors need.
Namespace Autodesk.AutoCAD.DatabaseServices
    Public Class Entity
        Inherits DBObject
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 256)
        Public Property LayerId As ObjectId

        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(value As Integer)
                Color = Color.FromColorIndex(ColorMethod.ByAci, value)
            End Set
        End Property

        ''' <summary>Puts the entity on the current layer, which is always "0" here; the colour stays ByLayer.</summary>
        Public Sub SetDatabaseDefaults()
            LayerId = HostApplicationServices.WorkingDatabase.LayerTableId.Obj.Entry("0")
        End Sub

        ''' <summary>How far the point lies from what a pick box catches of the entity.</summary>
        Friend Overridable Function PickDistance(point As Point3d) As Double
            Return Double.MaxValue
        End Function
    End Class

    Public MustInherit Class Curve
        Inherits Entity

        Friend MustOverride ReadOnly Property Length As Double
        Friend MustOverride Function PointAt(distance As Double) As Point3d

        Public Function GetPointAtDist(distance As Double) As Point3d
            If distance < 0 OrElse distance > Length Then
                Throw New ArgumentOutOfRangeException(NameOf(distance), distance, "The curve is only " & Length & " long")
            End If
            Return PointAt(distance)
        End Function
    End Class

    Public Class Line
        Inherits Curve
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        Friend Overrides ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property

        Friend Overrides Function PointAt(distance As Double) As Point3d
            Return StartPoint + (EndPoint - StartPoint) * (distance / Length)
        End Function

        Friend Overrides Function PickDistance(point As Point3d) As Double
            Dim along = EndPoint - StartPoint, toPoint = point - StartPoint
            Dim t = (along.X * toPoint.X + along.Y * toPoint.Y + along.Z * toPoint.Z) / (Length * Length)
            Return point.DistanceTo(PointAt(Math.Max(0, Math.Min(1, t)) * Length))
        End Function
    End Class

    Public Class Circle
        Inherits Curve
        Public Property Center As Point3d
        Public Property Radius As Double

        ''' <summary>
        ''' Ignores the normal, so each circle stays parallel to the XY plane; AutoCAD sets its
        ''' plane by the normal.
        ''' </summary>
        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            Me.Center = center
            Me.Radius = radius
        End Sub

        Friend Overrides ReadOnly Property Length As Double
            Get
                Return 2 * Math.PI * Radius
            End Get
        End Property

        Friend Overrides Function PointAt(distance As Double) As Point3d
            Return Center + New Vector3d(Math.Cos(distance / Radius), Math.Sin(distance / Radius), 0) * Radius
        End Function

        Friend Overrides Function PickDistance(point As Point3d) As Double
            Return Math.Abs(point.DistanceTo(Center) - Radius)
        End Function
    End Class

    Public Class Ellipse
        Inherits Entity
        Public ReadOnly Property Center As Point3d
        Public ReadOnly Property MajorAxis As Vector3d
        Public ReadOnly Property RadiusRatio As Double
        Public ReadOnly Property StartAngle As Double
        Public ReadOnly Property EndAngle As Double

        ''' <summary>
        ''' unitNormal is ignored, and lacking its own PickDistance the ellipse is never picked,
        ''' while AutoCAD picks it along its outline.
        ''' </summary>
        Public Sub New(center As Point3d, unitNormal As Vector3d, majorAxis As Vector3d, radiusRatio As Double, startAngle As Double, endAngle As Double)
            Me.Center = center
            Me.MajorAxis = majorAxis
            Me.RadiusRatio = radiusRatio
            Me.StartAngle = startAngle
            Me.EndAngle = endAngle
        End Sub
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property TextString As String
        Public Property Height As Double

        ''' <summary>
        ''' Picks only near the insertion point, while AutoCAD picks anywhere over the text.
        ''' </summary>
        Friend Overrides Function PickDistance(point As Point3d) As Double
            Return point.DistanceTo(Position)
        End Function
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String
        Public Property Constant As Boolean
    End Class

    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String

        ''' <summary>
        ''' Copies only tag, position and text; AutoCAD also takes height, rotation, style and other
        ''' text settings from the definition.
        ''' </summary>
        Public Sub SetAttributeFromBlock(definition As AttributeDefinition, blockTransform As Matrix3d)
            Tag = definition.Tag
            Position = definition.Position.TransformBy(blockTransform)
            TextString = definition.TextString
        End Sub
    End Class

    Public Class BlockReference
        Inherits Entity
        Public Property Position As Point3d
        Public ReadOnly Property BlockTableRecord As ObjectId

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position
            Me.BlockTableRecord = blockTableRecord
        End Sub

        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return New Matrix3d(Position - New Point3d)
            End Get
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection With {.Reference = Me}
            End Get
        End Property

        Friend Overrides Function PickDistance(point As Point3d) As Double
            Return point.DistanceTo(Position)
        End Function
    End Class

    Public Class AttributeCollection
        Friend Reference As BlockReference

        Public ReadOnly Property Count As Integer
            Get
                Return Reference.Children.Count
            End Get
        End Property

        Public Function AppendAttribute(attribute As AttributeReference) As ObjectId
            Return Reference.Adopt(attribute)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId)
            Return Reference.ChildIds()
        End Function
    End Class
End Namespace
