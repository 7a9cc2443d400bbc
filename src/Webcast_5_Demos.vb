' AutoCAD commands that attach custom data to an entity's extension dictionary and read it back,
' store a separate dictionary in the drawing's Named Objects Dictionary, report a picked entity's
' managed type, and turn model-space lines red. Each command gets the active document's editor,
' does all its database work inside one transaction, and writes any exception to the command line.
' The add and get extension-dictionary commands work as a pair. The first stores an Xrecord under
' the key CustomData holding a text value and the real 15.4, and the second reads that key back.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors

Public Class Webcast_5_Demos

    <CommandMethod("demoAddExtensionDictionary")> _
Public Sub addExtensionDictionaryDemo()
        Dim edtr As Editor
        edtr = Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptEntityResult
        ' The pick happens while the transaction is open; a cancelled pick leaves Status not OK,
        ' so nothing is changed and the transaction still commits.
        Using tr As Transaction = edtr.Document.Database.TransactionManager.StartTransaction
            res = edtr.GetEntity("Select an entity to add extension dictioanry to ")
            Try
                If res.Status = PromptStatus.OK Then
                    Dim myEnt As Entity = tr.GetObject(res.ObjectId, OpenMode.ForRead)
                    Dim idExtDict As ObjectId
                    idExtDict = myEnt.ExtensionDictionary
                    ' A dictionary is created only when the entity has none; if one already
                    ' exists, nothing is written, even when it lacks a CustomData entry.
                    If idExtDict.IsNull Then
                        ' The entity was opened for read, and CreateExtensionDictionary modifies
                        ' it, so it must be upgraded to write first.
                        myEnt.UpgradeOpen()
                        myEnt.CreateExtensionDictionary()
                        ' ExtensionDictionary now holds the id of the dictionary just created, so
                        ' it can be opened for write to receive the Xrecord.
                        Dim myExtDict As DBDictionary = tr.GetObject(myEnt.ExtensionDictionary, OpenMode.ForWrite)
                        Dim xrec As New Xrecord
                        'assign our custom data 
                        Dim custData(1) As TypedValue
                        ' The order is text first, then real; the get command prints the values in
                        ' this stored order.
                        custData(0) = New TypedValue(DxfCode.Text, "Some Custom Data")
                        custData(1) = New TypedValue(DxfCode.Real, 15.4)
                        Dim custResBuf As New ResultBuffer(custData)
                        xrec.Data = custResBuf
                        ' SetAt adds the Xrecord under the key, and AddNewlyCreatedDBObject hands
                        ' it to the transaction, so the commit keeps it and an abort discards it.
                        myExtDict.SetAt("CustomData", xrec)
                        tr.AddNewlyCreatedDBObject(xrec, True)
                    End If
                End If
                ' Commit also runs on the no-change paths; without it, disposing the transaction
                ' would abort it.
                tr.Commit()
            Catch ex As System.Exception
                edtr.WriteMessage(ex.ToString)
            End Try
        End Using
    End Sub

    <CommandMethod("demoGetExtensionDictionary")> _
Public Sub getExtensionDictionaryDemo()
        Dim edtr As Editor
        edtr = Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptEntityResult
        Using tr As Transaction = edtr.Document.Database.TransactionManager.StartTransaction
            res = edtr.GetEntity("Select an entity ")
            Try
                If res.Status = PromptStatus.OK Then
                    Dim myEnt As Entity = tr.GetObject(res.ObjectId, OpenMode.ForRead)
                    Dim idExtDict As ObjectId
                    idExtDict = myEnt.ExtensionDictionary
                    If Not idExtDict.IsNull Then
                        Dim myExtDict As DBDictionary = tr.GetObject(myEnt.ExtensionDictionary, OpenMode.ForRead)
                        ' GetAt throws if the dictionary has no CustomData key, for example one
                        ' created by other code; the catch below prints that exception.
                        Dim idXrec As ObjectId = myExtDict.GetAt("CustomData")
                        Dim myXrec As Xrecord = tr.GetObject(idXrec, OpenMode.ForRead)
                        Dim myResBuf As ResultBuffer = myXrec.Data
                        Dim myResBufEnum As ResultBufferEnumerator = myResBuf.GetEnumerator
                        ' For data written by the add command, this prints two lines: the text
                        ' value, then 15.4.
                        While myResBufEnum.MoveNext
                            'The MoveNext method of the ResultBufferEnumerator moves to the next element and when the buffer has been exhausted returns false
                            edtr.WriteMessage(vbCrLf & "Value in Xrecord is: " & myResBufEnum.Current.Value.ToString & vbCrLf)
                        End While
                    Else
                        ' This message appears for any entity never processed by the add command,
                        ' and for entities not given an extension dictionary by other code.
                        edtr.WriteMessage("Selected entity does not have an extension dictionary " & vbCrLf)
                    End If
                End If
                tr.Commit()
            Catch ex As System.Exception
                edtr.WriteMessage(ex.ToString)
            End Try

        End Using
    End Sub
    <CommandMethod("demoAddDictionaryToNOD")> _
Public Sub addExtensionDictionaryToNODDemo()
        Dim edtr As Editor
        edtr = Application.DocumentManager.MdiActiveDocument.Editor
        Using tr As Transaction = edtr.Document.Database.TransactionManager.StartTransaction
            Try
                'get the Named Objects Dictionary
                Dim NOD As DBDictionary = tr.GetObject(edtr.Document.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                ' The Contains check makes a rerun harmless: later runs only report that the
                ' dictionary already exists.
                If Not NOD.Contains("CustomDictionary") Then
                    NOD.UpgradeOpen()
                    Dim customDict As New DBDictionary
                    Dim customXrec As New Xrecord
                    'assign our custom data 
                    Dim custData(1) As TypedValue
                    custData(0) = New TypedValue(DxfCode.Text, "Some Custom Data")
                    ' The layout matches the entity data, but the real value is 35.4 so the two
                    ' stores can be told apart.
                    custData(1) = New TypedValue(DxfCode.Real, 35.4)
                    Dim custResBuf As New ResultBuffer(custData)
                    customXrec.Data = custResBuf
                    ' The new dictionary is added to the NOD and registered first, then receives
                    ' the Xrecord; both new objects are registered so the commit keeps them.
                    NOD.SetAt("CustomDictionary", customDict)
                    tr.AddNewlyCreatedDBObject(customDict, True)
                    customDict.SetAt("CustomXrecord", customXrec)
                    tr.AddNewlyCreatedDBObject(customXrec, True)
                Else
                    edtr.WriteMessage("CustomDictionary (DBDictionary) alread in Named Objects Dictionary " & vbCrLf)
                End If
                tr.Commit()
            Catch ex As System.Exception
                edtr.WriteMessage(ex.ToString)
            End Try
        End Using
    End Sub

    <CommandMethod("demoGetType")> _
Public Sub getTypeDemo()
        Dim edtr As Editor
        edtr = Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptEntityResult
        Using tr As Transaction = edtr.Document.Database.TransactionManager.StartTransaction
            res = edtr.GetEntity("Select an entity : ")
            Try
                If res.Status = PromptStatus.OK Then
                    'Notice I have not used UpgradeOpen.  DO NOT UPGRADE THE LAYER CASUALLY
                    'WITHOUT A GOOD REASON
                    Dim ent As Entity = tr.GetObject(res.ObjectId, OpenMode.ForRead)
                    ' GetType.Name gives the managed class name only, for example Line or Circle,
                    ' without the namespace.
                    edtr.WriteMessage("The type of entity you selected is " & ent.GetType.Name)
                End If
                tr.Commit()
            Catch ex As System.Exception
                edtr.WriteMessage(ex.ToString)
            End Try
        End Using
    End Sub

    <CommandMethod("demoIterateMSpace")> _
Public Sub iterateMSpaceDemo()
        Dim edtr As Editor
        edtr = Application.DocumentManager.MdiActiveDocument.Editor
        'Let's go through the model space, find all the lines in model space
        'and change their color
        Dim db As Database = edtr.Document.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Try
                'Model space is its own block table record.  Here we get it from the block table
                'with BlockTableRecord.ModelSpace as the key
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                ' Indexing the block table by the ModelSpace name returns the ObjectId of the
                ' model space record, which is then opened.
                Dim blktblrcd As BlockTableRecord = tr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                'We can now iterate the block table record
                Dim idEnt As ObjectId = ObjectId.Null
                Dim dbObject As DBObject
                ' Enumerating a BlockTableRecord yields the ObjectId of each entity it owns.
                For Each idEnt In blktblrcd
                    dbObject = tr.GetObject(idEnt, OpenMode.ForRead)
                    ' This matches the exact runtime type name, so only objects whose class is
                    ' named Line are recolored.
                    If dbObject.GetType.Name = "Line" Then
                        Dim line As Line = dbObject
                        ' Only matching lines are upgraded to write; every other entity stays open
                        ' for read.
                        line.UpgradeOpen()
                        ' Color index 1 in the AutoCAD Color Index is red.
                        line.Color = Color.FromColorIndex(ColorMethod.ByAci, 1)
                    End If
                Next
                tr.Commit()
            Catch ex As System.Exception
                edtr.WriteMessage(ex.ToString)
            End Try
        End Using
    End Sub

End Class
