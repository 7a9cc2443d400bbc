' Plain stand-in for the AutoCAD host, which can't be had here: the editor reads its prompts from
' the console host's input, picks entities at typed points and raises the point monitor there.
Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        OK
        Cancel
        [Error]
    End Enum

    Public Enum SamplerStatus
        OK
        NoChange
        Cancel
    End Enum

    Public Enum UserInputControls
        NoZeroResponseAccepted = 2
    End Enum

    Public Class PromptOptions
        Public Property Message As String
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Property AllowSpaces As Boolean

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class JigPromptPointOptions
        Inherits PromptOptions
        Public Property UserInputControls As UserInputControls
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
        Public Property StringResult As String
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class Editor
        ' The view's scale, and the pick box: five pixels at that scale.
        Friend Const PixelsPerUnit As Double = 50
        Friend Const PickBox As Double = 5 / PixelsPerUnit
        Public ReadOnly Property Document As Document
        Public Event PointMonitor(sender As Object, e As PointMonitorEventArgs)

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub

        ''' <summary>
        ''' Does nothing, as MoveCursor reports the entities under every typed point; AutoCAD needs
        ''' this call for a point monitor to see entities under the cursor outside selection.
        ''' </summary>
        Public Sub TurnForcedPickOn()
        End Sub

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Dim line = Prompt(options.Message)
            If line Is Nothing Then Return New PromptResult With {.Status = PromptStatus.Cancel}
            If Not options.AllowSpaces AndAlso line.Contains(" ") Then line = line.Remove(line.IndexOf(" "c))
            Return New PromptResult With {.StringResult = line}
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Return ReadPoint(options.Message)
        End Function

        ''' <summary>A typed point picks the first entity there; nothing there is not OK.</summary>
        Public Function GetEntity(message As String) As PromptEntityResult
            Dim point = ReadPoint(message)
            If point.Status <> PromptStatus.OK Then Return New PromptEntityResult With {.Status = point.Status}
            Dim picked = Pick(point.Value)
            If picked.Count = 0 Then Return New PromptEntityResult With {.Status = PromptStatus.Error}
            Return New PromptEntityResult With {.ObjectId = picked(0)}
        End Function

        ''' <summary>Reads one point through the jig's sampler; a cancelled point cancels the drag.</summary>
        Public Function Drag(jig As EntityJig) As PromptResult
            Dim prompts As New JigPrompts With {.Editor = Me}
            If jig.Sampler(prompts) = SamplerStatus.OK AndAlso Not prompts.Cancelled Then jig.Update()
            Return New PromptResult With {.Status = If(prompts.Cancelled, PromptStatus.Cancel, PromptStatus.OK)}
        End Function

        ''' <summary>Prints the prompt and reads a line: Nothing where it is cancelled or input ends.</summary>
        Friend Function Prompt(message As String) As String
            Console.Write(message)
            Dim line = AcadStandIn.Host.ReadLine()
            Return If(line = "*Cancel*", Nothing, line)
        End Function

        Friend Function ReadPoint(message As String) As PromptPointResult
            Do
                Dim line = Prompt(message), point As Point3d
                If line Is Nothing Then Return New PromptPointResult With {.Status = PromptStatus.Cancel}
                If AcadStandIn.Host.TryParsePoint(line, point) Then
                    MoveCursor(point)
                    Return New PromptPointResult With {.Value = point}
                End If
                Console.WriteLine("Invalid point.")
            Loop
        End Function

        Friend Sub MoveCursor(point As Point3d)
            Dim paths = Pick(point).Select(Function(id) New FullSubentityPath(id)).ToArray
            RaiseEvent PointMonitor(Me, New PointMonitorEventArgs With {.Context = New InputPointContext With {.Picked = paths}})
        End Sub

        ''' <summary>The entities whose geometry passes within the pick box of the point, those of the
        ''' current space (model space) first, then those of paper space, which the stand-in shows beside it.</summary>
        Friend Function Pick(point As Point3d) As List(Of ObjectId)
            Dim blocks = Document.Database.BlockTableId.Obj
            Return {BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace}.
                SelectMany(Function(space) blocks.Find(space).Children).OfType(Of Entity).
                Where(Function(e) e.PickDistance(point) <= PickBox).Select(Function(e) e.ObjectId).ToList
        End Function
    End Class

    Public Class PointMonitorEventArgs
        Inherits EventArgs
        Public Property Context As InputPointContext

        ''' <summary>
        ''' Prints at once, where AutoCAD adds the text to the tooltip shown by the cursor.
        ''' </summary>
        Public Sub AppendToolTipText(value As String)
            Console.WriteLine("Tooltip: " & value)
        End Sub
    End Class

    Public Class InputPointContext
        Friend Picked As FullSubentityPath()
        Public ReadOnly Property DrawContext As New Renderer

        Public Function GetPickedEntities() As FullSubentityPath()
            Return Picked
        End Function
    End Class

    ''' <summary>The stand-in's renderer and view: it prints what it is given to draw.</summary>
    Public Class Renderer
        Public ReadOnly Property Geometry As Renderer
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Viewport As Renderer
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' A fixed scale; in AutoCAD the pixel count follows the viewport's current zoom.
        ''' </summary>
        Public Function GetNumPixelsInUnitSquare(point As Point3d) As Point2d
            Return New Point2d(Editor.PixelsPerUnit, Editor.PixelsPerUnit)
        End Function

        Public Sub Draw(drawable As Entity)
            Dim circle = TryCast(drawable, Circle), text = TryCast(drawable, DBText)
            If circle IsNot Nothing Then
                Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "Draw Circle at {0}, radius {1}", circle.Center, circle.Radius))
            Else
                Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "Draw DBText at {0}, height {1}: {2}", text.Position, text.Height, text.TextString))
            End If
        End Sub
    End Class

    Public MustInherit Class EntityJig
        Protected ReadOnly Property Entity As Entity

        Protected Sub New(entity As Entity)
            Me.Entity = entity
        End Sub

        Protected Friend MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Protected Friend MustOverride Function Update() As Boolean
    End Class

    Public Class JigPrompts
        Friend Editor As Editor
        Friend Cancelled As Boolean

        Public Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
            Dim result = Editor.ReadPoint(options.Message)
            Cancelled = result.Status <> PromptStatus.OK
            Return result
        End Function
    End Class
End Namespace
