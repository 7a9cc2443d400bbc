Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Text

Public Class Webcast_7_Demos
    <CommandMethod("DemoBlockRefJig")> _
    Public Shared Sub BlockRefJigDemo()
        ' The block name prompt does not allow spaces, so pressing space ends the entry.
        Dim acStrOpt As PromptStringOptions = New PromptStringOptions(vbLf & "Enter Block Name")
        Dim acPromptResult As PromptResult = _
          Application.DocumentManager.MdiActiveDocument.Editor.GetString(acStrOpt)

        ' If Name of block entered
        If acPromptResult.Status <> PromptStatus.OK Then
            Return
        End If

        Dim acPromptValue As PromptResult
        ' Reuses the same options object. AllowSpaces is set after the name prompt, so only
        ' the value may contain spaces.
        acStrOpt.Message = "Enter Value for the Attributes"

        acStrOpt.AllowSpaces = True
        acPromptValue = Application.DocumentManager.MdiActiveDocument.Editor.GetString(acStrOpt)
        If acPromptValue.Status <> PromptStatus.OK Then
            Return
        End If

        Using acTrans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()

            ' Open the Block table
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(HostApplicationServices.WorkingDatabase.BlockTableId, _
                                         OpenMode.ForRead)

            ' Open the current space for write
            Dim acCurSpaceID As ObjectId = Application.DocumentManager.MdiActiveDocument.Database.CurrentSpaceId()
            Dim acBlkTblRec As BlockTableRecord
            ' The current space is opened for write because the new reference is appended to
            ' it.
            acBlkTblRec = acCurSpaceID.GetObject(OpenMode.ForWrite)

            ' Check if the name entered exists as a Block
            If Not acBlkTbl.Has(acPromptResult.StringResult) Then

                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "Block """ & acPromptResult.StringResult & """ does NOT exist..." & vbLf)

                ' Leaving without Commit lets the Using block abort the transaction, so
                ' nothing is written.
                Exit Sub
            End If

            ' Open the Block table record of the block for write
            Dim acBlkTblRecIns As BlockTableRecord
            acBlkTblRecIns = acTrans.GetObject(acBlkTbl( _
                                               acPromptResult.StringResult), OpenMode.ForWrite)
            ' Create the new block reference
            Dim insertionPoint As Point3d = New Point3d
            ' Inserted at the origin. The reference is placed by dragging it with the jig.
            Dim acBlkRef As BlockReference = New BlockReference(insertionPoint, _
                                                                acBlkTblRecIns.ObjectId)

            ' Add the new block reference to the current space
            acBlkTblRec.AppendEntity(acBlkRef)
            ' The reference must be in the database before attributes are appended to it and
            ' before it is dragged.
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            ' Add any attributes associated with the block
            If acBlkTblRecIns.HasAttributeDefinitions = True Then

                Dim AttDefId As ObjectId
                Dim intAttribCount As Integer = 0
                ' Loop through and add each non-constant attribute
                ' in the entity table
                For Each AttDefId In acBlkTblRecIns
                    Dim attributeDefinition As AttributeDefinition
                    attributeDefinition = TryCast(acTrans.GetObject(AttDefId, _
                                                                    OpenMode.ForRead), _
                                                                    AttributeDefinition)
                    ' Only attribute definitions that are not constant get references. Other
                    ' entities in the block definition return Nothing from TryCast.
                    If attributeDefinition Is Nothing OrElse _
                    attributeDefinition.Constant Then
                        'Do nothing
                    Else
                        intAttribCount += 1
                        'Create a new attribute reference
                        Dim attributeReference As AttributeReference = New AttributeReference

                        'Set the value from the attribute definition
                        attributeReference.SetAttributeFromBlock(attributeDefinition, _
                                                                 acBlkRef.BlockTransform)

                        'Specify the position
                        attributeReference.Position = attributeDefinition.Position.TransformBy(acBlkRef.BlockTransform)

                        'Set the attribute value
                        attributeReference.TextString = acPromptValue.StringResult + _
                                                        intAttribCount.ToString

                        'Add the attribute reference to the insert entity
                        acBlkRef.AttributeCollection.AppendAttribute(attributeReference)
                        acTrans.AddNewlyCreatedDBObject(attributeReference, True)
                    End If
                    
                Next
            End If
            'Now call the Jig with the block reference we just created
            Dim acMyJig As CBlockJig
            acMyJig = New CBlockJig(acBlkRef)
            ' The jig works on the reference already added to the current space.
            Dim jigRes As PromptResult = Application.DocumentManager.MdiActiveDocument.Editor.Drag(acMyJig)
            If Not jigRes.Status = PromptStatus.OK Then
                ' If the drag is cancelled, no Commit runs. The reference and its attributes
                ' are discarded when the transaction is disposed.
                Return
            End If

            acTrans.Commit()
        End Using

    End Sub
End Class
