''' <summary>The drawing commands of Webcast_3 and Webcast_5, typed at the console host.</summary>
Public Class DrawingCommandsTests
    ''' <summary>
    ''' Names of the two space records, which EntitiesOf looks up in the block table.
    ''' </summary>
    Private Const ModelSpace = BlockTableRecord.ModelSpace, PaperSpace = BlockTableRecord.PaperSpace

    <Fact>
    Public Sub DemoAddLinesDrawsALineInEachSpace()
        ' Each Run starts a fresh session, so the drawing read below holds only what this one
        ' command made.
        Run("demoAddLines")
        Dim inModel As Line = Assert.Single(EntitiesOf(ModelSpace)), inPaper As Line = Assert.Single(EntitiesOf(PaperSpace))
        Assert.Equal((New Point3d(0, 0, 0), New Point3d(10, 10, 0)), (inModel.StartPoint, inModel.EndPoint))
        Assert.Equal((New Point3d(0, 0, 0), New Point3d(14, 7, 0)), (inPaper.StartPoint, inPaper.EndPoint))
    End Sub

    <Fact>
    Public Sub DemoAddLayerMakesTheLayerOnceAndAddsTextOnItEachRun()
        ' Both runs share one session, so the second finds the layer made by the first and reports
        ' it, yet still adds its own text.
        Assert.Contains("testLayer already exists", Run("demoAddLayer", "demoAddLayer"))
        Dim texts = EntitiesOf(ModelSpace).Cast(Of DBText).ToList
        Assert.Equal(2, texts.Count)
        ' Checking each text's layer against the first text's layer proves both texts sit on one
        ' layer, which is then opened below.
        Assert.All(texts, Sub(t) Assert.Equal(("Some New Text", New Point3d(7, 7, 0), texts(0).LayerId), (t.TextString, t.Position, t.LayerId)))
        Dim layer As LayerTableRecord = Open(texts(0).LayerId)
        ' 1S is the Short colour index that the layer must carry.
        Assert.Equal(("testLayer", 1S), (layer.Name, layer.Color.ColorIndex))
    End Sub

    <Fact>
    Public Sub DemoAddBlockMakesTestBlockWithAClosedEllipseOnce()
        Assert.Contains("testBlock already exists", Run("demoAddBlock", "demoAddBlock"))
        ' The second run reports the existing block and adds no second ellipse, so testBlock keeps
        ' a single entity.
        Dim ellipse As Ellipse = Assert.Single(EntitiesOf("testBlock"))
        Assert.Equal((New Point3d(5, 5, 0), New Vector3d(20, 0, 0), 0.5), (ellipse.Center, ellipse.MajorAxis, ellipse.RadiusRatio))
        ' An end angle minus start angle of 2π, checked to nine decimal places, means the ellipse
        ' is closed rather than an arc.
        Assert.Equal(2 * Math.PI, ellipse.EndAngle - ellipse.StartAngle, 9)
    End Sub

    <Fact>
    Public Sub DemoAddBlockRefInsertsTestBlockAtTheOriginOnlyWhereItExists()
        ' A fresh session has no testBlock, so the command only reports this and model space stays
        ' empty.
        Assert.Contains("testBlock does NOT exists", Run("demoAddBlockRef"))
        Assert.Empty(EntitiesOf(ModelSpace))
        ' The block must be made in the same session as the insert, because the next Run starts
        ' over.
        Run("demoAddBlock", "demoAddBlockRef")
        Dim reference As BlockReference = Assert.Single(EntitiesOf(ModelSpace))
        Assert.Equal(New Point3d(0, 0, 0), reference.Position)
        Assert.Equal("testBlock", CType(Open(reference.BlockTableRecord), BlockTableRecord).Name)
    End Sub

    <Fact>
    Public Sub DemoCreateNewDwgSavesANewDrawingInCTemp()
        Dim previous = Environment.CurrentDirectory
        ' The working directory moves into a new random folder, so a c:/temp that resolves against
        ' it does not exist yet and the first run fails; Finally restores the old directory for
        ' later tests.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName
        Try
            ' The host prints the caught exception's message after the prompt, and the next prompt
            ' follows at once with nothing saved.
            Assert.Matches("Command: Could not find a part of the path .*a_demoInWebcast.dwg""\.\nCommand: $", Run("demoCreateNewDwg"))
            Directory.CreateDirectory("c:/temp")
            Run("demoCreateNewDwg")
            Dim saved = File.ReadAllLines("c:/temp/a_demoInWebcast.dwg")
            ' The saved drawing is read back as lines of text; the check needs only its first line
            ' and a model space record.
            Assert.Equal("AC1024", saved(0))
            Assert.Contains(saved, Function(line) line.EndsWith(" BlockTableRecord *Model_Space"))
        Finally
            Environment.CurrentDirectory = previous
        End Try
    End Sub

    <Fact>
    Public Sub DemoAddExtensionDictionaryGivesThePickedEntityCustomData()
        ' The point 7,3.5 lies on the paper-space line from (0,0) to (14,7), where y = x/2, but
        ' not on the model line y = x, so only the paper line is picked.
        Run("demoAddLines", "demoAddExtensionDictionary", "7,3.5")
        Dim dictionary As DBDictionary = Open(EntitiesOf(PaperSpace)(0).ExtensionDictionary)
        Assert.Equal(New Object() {"Some Custom Data", 15.4}, DataOf(Open(dictionary.GetAt("CustomData"))))
        ' The model line was not picked, so it must gain no extension dictionary.
        Assert.True(EntitiesOf(ModelSpace)(0).ExtensionDictionary.IsNull)
    End Sub

    <Fact>
    Public Sub DemoGetExtensionDictionaryPrintsTheValuesOrThatThereIsNone()
        ' The point 5,5 lies on the model line only; the first query comes before any dictionary
        ' exists, and the second comes after one is added at the same point.
        Dim output = Run("demoAddLines", "demoGetExtensionDictionary", "5,5",
                         "demoAddExtensionDictionary", "5,5", "demoGetExtensionDictionary", "5,5")
        Assert.Contains("Selected entity does not have an extension dictionary", output)
        Assert.Contains("Value in Xrecord is: Some Custom Data", output)
        Assert.Contains("Value in Xrecord is: 15.4", output)
    End Sub

    <Fact>
    Public Sub DemoAddDictionaryToNODAddsCustomDictionaryOnce()
        ' The second run in the same session finds the dictionary already there and reports it
        ' instead of adding it again.
        Assert.Contains("alread in Named Objects Dictionary", Run("demoAddDictionaryToNOD", "demoAddDictionaryToNOD"))
        Dim custom As DBDictionary = Open(CType(Open(Drawing.NamedObjectsDictionaryId), DBDictionary).GetAt("CustomDictionary"))
        Assert.Equal(New Object() {"Some Custom Data", 35.4}, DataOf(Open(custom.GetAt("CustomXrecord"))))
    End Sub

    <Fact>
    Public Sub DemoGetTypePrintsThePickedEntitysClass()
        Assert.Contains("The type of entity you selected is Line", Run("demoAddLines", "demoGetType", "5,5"))
    End Sub

    <Fact>
    Public Sub DemoIterateMSpaceTurnsOnlyModelSpaceLinesRed()
        Run("demoAddLines", "demoAddLayer", "demoIterateMSpace")
        ' Only the model-space Line, added first, turns to index 1; the text from demoAddLayer
        ' keeps 256, and so does the paper line below.
        Assert.Equal({("Line", 1), ("DBText", 256)}, EntitiesOf(ModelSpace).Select(Function(e) (e.GetType.Name, e.ColorIndex)))
        Assert.Equal(256, EntitiesOf(PaperSpace)(0).ColorIndex)
    End Sub
End Class
