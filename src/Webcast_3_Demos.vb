Imports System.Data.OleDb

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.Colors

Imports Autodesk.AutoCAD.Geometry
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
''' <summary>
''' Holds the training commands. addLinesDemo is Shared while the other command methods are instance
''' methods.
''' </summary>
Class Webcast_3_Demos
    'This command will draw lines in Modelspace and Paperspace
    <CommandMethod("demoAddLines")> Public Shared Sub addLinesDemo()
        'Get a reference to the current document adn database
        Dim acEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        ' Every command works on the drawing that is active when it runs, reached through its
        ' editor's document.
        Dim acdb As Database = acEd.Document.Database

        'Start a transaction within the database
        Using tx As Transaction = acdb.TransactionManager.StartTransaction
            ' If anything throws, Commit is skipped and the Using block disposes the transaction
            ' without committing, so no partial changes remain. The error text is printed to the
            ' command line instead of propagating.
            Try
                'Create 2 lines to write to the Layout spaces
                Dim acLine3dSeg1 As Line = New Line(New Point3d(0, 0, 0), New Point3d(10, 10, 0))
                ' These lines are not in any drawing until AppendEntity below.
                Dim acLine3dSeg2 As Line = New Line(New Point3d(0, 0, 0), New Point3d(14, 7, 0))

                'Get a read only version of the block table
                Dim bt As BlockTable = tx.GetObject(acdb.BlockTableId, OpenMode.ForRead)

                'Get writable versions of the Layout spaces - we'll write to these and they'll automatically get updated in the database
                Dim btrMS As BlockTableRecord = tx.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' Both records are opened for write because an entity can only be appended to a
                ' record opened ForWrite.
                Dim btrPS As BlockTableRecord = tx.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForWrite)

                'Add a line to Modelspace and Paperspace
                btrMS.AppendEntity(acLine3dSeg1)
                ' Each line is appended to its space first, then registered with the transaction.
                ' Both steps are needed for the new object to be committed with the transaction.
                btrPS.AppendEntity(acLine3dSeg2)

                'We still need to tell the transaction about the new line
                tx.AddNewlyCreatedDBObject(acLine3dSeg1, True)
                tx.AddNewlyCreatedDBObject(acLine3dSeg2, True)

                ' Save the new object to the database
                tx.Commit()
            Catch acEx As System.Exception
                acEd.WriteMessage(acEx.ToString)
            End Try
        End Using

    End Sub


    'This command will add a new layer and some text
    <CommandMethod("demoAddLayer")> Public Sub addLayerAndTextDemo()
        'Get a reference to the current document adn database
        Dim acEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim acdb As Database = acEd.Document.Database

        'Add a Layer
        Using tx As Transaction = acdb.TransactionManager.StartTransaction
            Try
                ' The table is opened for read and upgraded only when a layer must be added.
                Dim acLyrTbl As LayerTable = tx.GetObject(acdb.LayerTableId, OpenMode.ForRead)

                Dim acLyrTblRec As LayerTableRecord

                ' An existing testLayer is reused as it is. Its colour is not reset, and only its
                ' Id is used below.
                If acLyrTbl.Has("testLayer") Then
                    acEd.WriteMessage("testLayer already exists" & vbCrLf)
                    acLyrTblRec = tx.GetObject(acLyrTbl("testLayer"), OpenMode.ForWrite)
                Else
                    ' Adding a record needs the table open for write.
                    acLyrTbl.UpgradeOpen()
                    'Add a new layer
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = "testLayer"
                    ' ACI index 1 is applied only to a newly created layer.
                    acLyrTblRec.Color = Color.FromColorIndex(ColorMethod.ByAci, 1)
                    acLyrTbl.Add(acLyrTblRec)
                    ' The record is added to the table before the transaction is told about it,
                    ' mirroring the entity order above.
                    tx.AddNewlyCreatedDBObject(acLyrTblRec, True)
                End If

                'Add some text
                Dim acTextObj As DBText = New DBText()
                ' Defaults come first: they put the text on the current layer, and the layer below
                ' must not be reset by them.
                acTextObj.SetDatabaseDefaults()
                acTextObj.TextString = "Some New Text"

                'Add the new object to the layer by ID
                acTextObj.LayerId = acLyrTblRec.Id

                'Setup a few other properties, note this will not override the properties set by the layer
                acTextObj.Position = New Point3d(7, 7, 0)

                'Write the new text entry to Modelspace
                Dim bt As BlockTable = tx.GetObject(acdb.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = tx.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' The text always goes to Model Space, whatever space is current.
                btr.AppendEntity(acTextObj)

                'Let the transaction know about the new text object
                tx.AddNewlyCreatedDBObject(acTextObj, True)

                'Save all our work
                tx.Commit()

            Catch acEx As System.Exception
                acEd.WriteMessage(acEx.ToString)
            End Try
        End Using
    End Sub

    'This command will add a block to the database
    <CommandMethod("demoAddBlock")> Public Sub addBlockDemo()
        'Get a reference to the current document adn database
        Dim acEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim acdb As Database = acEd.Document.Database

        'Start a transaction on the database
        Using tx As Transaction = acdb.TransactionManager.StartTransaction
            Try
                Dim bt As BlockTable

                'Open our Blocktable for Read or Write
                bt = tx.GetObject(acdb.BlockTableId, OpenMode.ForRead)

                ' If the block exists, its contents are never changed and Commit is not reached.
                ' The transaction then aborts on dispose with nothing altered.
                If bt.Has("testBlock") Then
                    acEd.WriteMessage("testBlock already exists" & vbCrLf)
                Else
                    'Add a new block record
                    bt.UpgradeOpen()
                    Dim btr As New BlockTableRecord
                    btr.Name = "testBlock"
                    bt.Add(btr)
                    ' The block record is added to the table and transaction before any entity is
                    ' appended to it.
                    tx.AddNewlyCreatedDBObject(btr, True)

                    'Add a Shape to our new Block
                    'Create an ellipse (elliptical arc really)
                    Dim acEllipse As Ellipse = _
                      New Ellipse(New Point3d(5, 5, 0), _
                                  New Vector3d(0, 0, 1), _
                                  New Vector3d(20, 0, 0), _
                                  0.5, _
                                  0.0, 2 * Math.PI)

                    'Just like AutoCAD, add in our new Ellipse to our Block using database defaults
                    acEllipse.SetDatabaseDefaults()
                    ' Centre (5,5,0), major axis (20,0,0) gives a major radius of 20, and ratio
                    ' 0.5 gives a minor radius of 10. The arc runs 0 to 2π, a closed ellipse.
                    btr.AppendEntity(acEllipse)
                    tx.AddNewlyCreatedDBObject(acEllipse, True)

                    'Save our work
                    tx.Commit()
                End If
            Catch acEx As System.Exception
                acEd.WriteMessage(acEx.ToString)
            End Try
        End Using
    End Sub

    'This command will insert a block reference in the drawing
    <CommandMethod("demoAddBlockRef")> Public Sub addBlockReferenceDemo()
        'Get a reference to the current document adn database
        Dim acEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim acdb As Database = acEd.Document.Database

        Using tx As Transaction = acdb.TransactionManager.StartTransaction
            Try
                Dim bt As BlockTable

                'Open our Blocktable for Read or Write
                bt = tx.GetObject(acdb.BlockTableId, OpenMode.ForRead)

                ' Commit runs in both branches. When testBlock is missing, nothing has changed, so
                ' the commit is empty.
                If bt.Has("testBlock") Then
                    'Get a copy of the testBlock
                    Dim myBlockObjId As ObjectId = bt("testBlock")

                    'Create a new reference
                    Dim myBlockReference As BlockReference = New BlockReference(New Point3d(0, 0, 0), myBlockObjId)

                    'Add the block reference to Modelspace
                    Dim btrModelSpace As BlockTableRecord = tx.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' The reference is placed at the origin in Model Space with default scale and
                    ' rotation.
                    btrModelSpace.AppendEntity(myBlockReference)

                    'Add the new block refernce to the transaction
                    tx.AddNewlyCreatedDBObject(myBlockReference, True)
                Else
                    acEd.WriteMessage("testBlock does NOT exists" & vbCrLf)
                End If

                'Save our work
                tx.Commit()

            Catch acEx As System.Exception
                acEd.WriteMessage(acEx.ToString)
            End Try
        End Using
    End Sub

    'This command will create a dwg without ever openeing AutoCAD
    <CommandMethod("demoCreateNewDwg", CommandFlags.Session)> Public Sub createNewDwgDemo()
        'Get a reference to the current document adn database
        Dim acEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor

        ' Session flag runs the command in application context. The new Database is built with
        ' default contents and is not tied to any open document. If c:\temp does not exist, SaveAs
        ' throws and only the message is shown.
        Try
            'Create a new database
            Using acDb As Database = New Database(True, True)

                ' Save the new DWG
                acDb.SaveAs("c:\temp\a_demoInWebcast.dwg", DwgVersion.AC1024)

                ' Release the file
                acDb.CloseInput(True)
            End Using

        Catch acEx As System.Exception
            acEd.WriteMessage(acEx.Message)
        End Try
    End Sub
End Class
