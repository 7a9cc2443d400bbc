Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Public Class Webcast_6_Demos
    Public m_UserCtrl As UserControl1
    <CommandMethod("DemoPointmonitor")> _
Public Sub pointMonitorDemo()

        Dim theEditor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        'If System.RollOver Tips are ON, tooltip goes away with moving mouse
        Application.SetSystemVariable("ROLLOVERTIPS", 0)
        ' The list box belongs to the palette that DemoPalette creates, so that command must
        ' run first.
        If Webcast_4_Demos.m_PaletteSet Is Nothing Then
            theEditor.WriteMessage(vbCr & "Run the DemoPalette command first")
            Return
        End If
        'Assign the user control created by the DemoPalette command to m_UserCtrl
        m_UserCtrl = Webcast_4_Demos.m_UserCtrl
        ' Removed first, so running the command again does not attach the monitor twice.
        RemoveHandler theEditor.PointMonitor, AddressOf thePointMonitor
        AddHandler theEditor.PointMonitor, AddressOf thePointMonitor
    End Sub
    ' Event handler for tracking user's mouse movements
    Public Sub thePointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)

        Dim selection As Autodesk.AutoCAD.DatabaseServices.FullSubentityPath() = e.Context.GetPickedEntities()
        If selection.Length <> 0 Then 'New Entities selected ...
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' Uses only the first picked path and the first id in that path.
                    Dim ent As Entity = tr.GetObject(selection(0).GetObjectIds()(0), OpenMode.ForRead)
                    e.AppendToolTipText("The Entity is a " & ent.GetType.ToString)
                    'Add it to list box in User Control 
                    Dim found As Boolean = False
                    'Check whether already in the List
                    For Each line As String In m_UserCtrl.ListBox1.Items
                        ' Must match the text added below exactly, including the two spaces,
                        ' or duplicates are added.
                        If line = "ObjectId of Entity =  " & ent.ObjectId.ToString Then
                            found = True
                            ' On a repeat hover, the text color of the whole list switches
                            ' between black and aqua to show the entity is already listed.
                            If m_UserCtrl.ListBox1.ForeColor = Color.Black Then
                                m_UserCtrl.ListBox1.ForeColor = Color.Aqua
                            Else
                                m_UserCtrl.ListBox1.ForeColor = Color.Black
                            End If
                            Exit For
                        End If
                    Next
                    'Not in ListBox1, ok add it to the listbox
                    If Not found Then
                        m_UserCtrl.ListBox1.Items.Add("ObjectId of Entity =  " & ent.ObjectId.ToString)
                    End If
                    tr.Commit()
                Catch ex As System.Exception
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(ex.Message)
                End Try
            End Using
        End If
    End Sub

    <CommandMethod("DemoMonitorWith_A_getPoint")> _
Public Sub monitorWithGetPointDemo()
        Dim theEditor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        AddHandler theEditor.PointMonitor, AddressOf thePointMonitor_2
        ' Forced pick lets entities under the cursor be picked during GetPoint, so
        ' GetPickedEntities has something to return.
        theEditor.TurnForcedPickOn()
        Dim options As New PromptPointOptions("Pick A Point : ")
        theEditor.GetPoint(options)
        'This is a modal command so need to remove the handler before return result
        RemoveHandler theEditor.PointMonitor, AddressOf thePointMonitor_2
    End Sub
    Public Sub thePointMonitor_2(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        Dim Selection As Autodesk.AutoCAD.DatabaseServices.FullSubentityPath() = e.Context.GetPickedEntities()
        If Selection.Length <> 0 Then 'New Entities selected ...
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' Only curves have a point at a distance; any other entity is passed over.
                    Dim cEnt As Curve = TryCast(tr.GetObject(Selection(0).GetObjectIds()(0), OpenMode.ForRead), Curve)
                    Dim idExtDict As ObjectId = If(cEnt Is Nothing, ObjectId.Null, cEnt.ExtensionDictionary)
                    ' IsValid is false for the null id of an entity without an extension
                    ' dictionary. A dictionary without a CustomData key, for example one
                    ' created by other code, has nothing to draw either.
                    Dim extDict As DBDictionary = If(idExtDict.IsValid, tr.GetObject(idExtDict, OpenMode.ForRead), Nothing)
                    If extDict IsNot Nothing AndAlso extDict.Contains("CustomData") Then 'Extension Dictionary has been created, so check for specific Xrecords
                        Dim idXrec As ObjectId = extDict.GetAt("CustomData") 'Xrecord is to hold some data that we can use
                        Dim xRec As Xrecord = tr.GetObject(idXrec, OpenMode.ForRead)
                        Dim resBufEnum As ResultBufferEnumerator = xRec.Data.GetEnumerator
                        While resBufEnum.MoveNext
                            Dim typeVal As TypedValue = resBufEnum.Current
                            If typeVal.TypeCode = DxfCode.Real Then
                                'the Xrecord has a 40 value
                                'Get the point of the curve whose distance came from the Xrecord
                                Dim pt As Point3d = cEnt.GetPointAtDist(typeVal.Value)
                                'Draw a small circle at that point
                                Dim pt2d As Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(pt)
                                ' Gives a size in drawing units that appears as about 10
                                ' pixels at any zoom. At 50 pixels per unit the radius is 10 /
                                ' 50 = 0.2 units.
                                Dim circleRadius As Double = 10 / pt2d.X
                                Dim textHeight As Double = 10 / pt2d.Y
                                ' The circle and text are drawn only for this pass of the
                                ' monitor and are never added to the database.
                                Dim myCircle As New Circle(pt, Vector3d.ZAxis, circleRadius)
                                e.Context.DrawContext.Geometry.Draw(myCircle)
                                'Draw some text at that point, with the value
                                Dim dbText As New DBText
                                dbText.SetDatabaseDefaults()
                                ' Moves the text right by one radius and up by one text
                                ' height, so it sits clear of the circle.
                                dbText.Position = (pt + New Vector3d(circleRadius, textHeight, 0))
                                dbText.TextString = typeVal.Value.ToString
                                dbText.Height = textHeight
                                dbText.ColorIndex = 4
                                e.Context.DrawContext.Geometry.Draw(dbText)
                            End If
                        End While
                    End If
                    tr.Commit()
                Catch ex As System.Exception
                    Dim theEdtr As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    theEdtr.WriteMessage(ex.ToString)
                End Try
            End Using
        End If
    End Sub
  
End Class
