<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Types lines into the console host's own dispatch, as a user does at its prompts, and
''' reads back the drawing that the session leaves.</summary>
Public Module Session
    Public Function Run(ParamArray lines As String()) As String
        Dim output As New StringWriter
        Console.SetOut(output)
        AcadStandIn.Host.Run(GetType(Webcast_4_Demos).Assembly, New StringReader(String.Join(vbLf, lines)))
        Return output.ToString
    End Function

    Public Function Drawing() As Database
        Return AcadApp.DocumentManager.MdiActiveDocument.Database
    End Function

    Public Function Open(id As ObjectId) As DBObject
        Using tr = Drawing.TransactionManager.StartTransaction
            Return tr.GetObject(id, DatabaseServices.OpenMode.ForRead)
        End Using
    End Function

    ''' <summary>The entities of a block or space, by its name.</summary>
    Public Function EntitiesOf(name As String) As List(Of Entity)
        Dim entities As New List(Of Entity)
        For Each id As ObjectId In CType(Open(CType(Open(Drawing.BlockTableId), BlockTable)(name)), BlockTableRecord)
            entities.Add(Open(id))
        Next
        Return entities
    End Function

    Public Function DataOf(record As Xrecord) As List(Of Object)
        Dim values As New List(Of Object), value = record.Data.GetEnumerator
        While value.MoveNext
            values.Add(value.Current.Value)
        End While
        Return values
    End Function
End Module
