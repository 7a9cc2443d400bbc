' Drags a block reference and its attributes to a point the user picks, as an AutoCAD entity jig.
' The constructor records each attribute definition's position by tag from the block definition.
' On each cursor move, Sampler stores the point in mPosition. Update then moves the reference
' there and re-places each attribute by transforming its stored definition position with the
' reference's current block transform.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Class CBlockJig
    Inherits Autodesk.AutoCAD.EditorInput.EntityJig

    Private mPosition As Autodesk.AutoCAD.Geometry.Point3d
    ''' <summary>
    ''' Keyed by attribute tag; positions are in block-definition coordinates, not world
    ''' coordinates, so they must be transformed before use.
    ''' </summary>
    Private mAttributePosDictionary As System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)

    Sub New(ByVal blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        MyBase.New(blkRef)

        mPosition = blkRef.Position

        mAttributePosDictionary = New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()


        Dim br As BlockTableRecord = _
            blkRef.BlockTableRecord.GetObject(OpenMode.ForRead)

        If br.HasAttributeDefinitions Then

            Dim attdef As AttributeDefinition
            For Each id As ObjectId In br
                attdef = TryCast(id.GetObject(OpenMode.ForRead), AttributeDefinition)

                If attdef IsNot Nothing Then
                    ' Dictionary.Add throws on a repeated key, so each tag in the block definition
                    ' is expected to appear once.
                    mAttributePosDictionary.Add( _
                        attdef.Tag, attdef.Position)
                End If
            Next
        End If

    End Sub


    Protected Overloads Overrides Function Update() As Boolean

        Dim br As BlockReference = TryCast(MyBase.Entity, BlockReference)
        ' Setting the position first matters: BlockTransform below is read after this change, so
        ' attributes follow the new insertion point.
        br.Position = mPosition

        If br.AttributeCollection.Count = 0 Then
            Return True
        End If

        Dim attId As ObjectId
        Dim attref As AttributeReference
        For Each attId In br.AttributeCollection
            attref = _
                TryCast(attId.GetObject(OpenMode.ForWrite), AttributeReference)

            Dim newPos As Autodesk.AutoCAD.Geometry.Point3d = _
                mAttributePosDictionary(attref.Tag)

            ' With no scale or rotation, a definition point (1,0,0) in a block moved to (10,5,0)
            ' lands at (11,5,0).
            attref.Position = newPos.TransformBy(br.BlockTransform)
        Next

        Return True

    End Function

    Protected Overrides Function Sampler(ByVal prompts As Autodesk.AutoCAD.EditorInput.JigPrompts) As Autodesk.AutoCAD.EditorInput.SamplerStatus
        Dim jigPromptOpts As Autodesk.AutoCAD.EditorInput.JigPromptPointOptions = New Autodesk.AutoCAD.EditorInput.JigPromptPointOptions()
        jigPromptOpts.UserInputControls = Autodesk.AutoCAD.EditorInput.UserInputControls.NoZeroResponseAccepted

        Dim res As Autodesk.AutoCAD.EditorInput.PromptPointResult = _
            prompts.AcquirePoint(jigPromptOpts)

        ' Returning NoChange for an unchanged point tells the jig to skip Update and the redraw.
        If mPosition = res.Value Then
            Return Autodesk.AutoCAD.EditorInput.SamplerStatus.NoChange
        Else
            mPosition = res.Value
            Return Autodesk.AutoCAD.EditorInput.SamplerStatus.OK
        End If

    End Function

End Class
