''' <summary>The block reference jig, the context menus and the Drafting Settings tab of Webcast_7
''' and Webcast_8.</summary>
Public Class JigMenuAndSettingsTests
    ''' <summary>
    ''' These ATTDEF answers build the block tag2 with tag A at (1,0) and tag B at (0,2); the block
    ''' name tag2 is then typed at the jig's prompt.
    ''' </summary>
    Private Shared ReadOnly BlockWithTwoAttributes As String() = {"ATTDEF", "tag2", "A", "1,0", "ATTDEF", "tag2", "B", "0,2"}

    Private Shared Function ModelSpace() As List(Of Entity)
        Return EntitiesOf(BlockTableRecord.ModelSpace)
    End Function

    <Fact>
    Public Sub DemoBlockRefJigPlacesTheReferenceWithNumberedAttributesAtTheirOffsets()
        ' The answers are a block name and an attribute value; a missing block ends the command
        ' before any point is asked, so nothing is inserted.
        Assert.Contains("Block ""nope"" does NOT exist...", Run("DemoBlockRefJig", "nope", "v"))
        Assert.Empty(ModelSpace)
        Run(BlockWithTwoAttributes.Concat({"DemoBlockRefJig", "tag2", "v", "10,5"}).ToArray)
        Dim reference As BlockReference = Assert.Single(ModelSpace)
        Assert.Equal(New Point3d(10, 5, 0), reference.Position)
        Dim attributes As New List(Of (String, String, Point3d))
        For Each id As ObjectId In reference.AttributeCollection
            Dim attribute As AttributeReference = Open(id)
            attributes.Add((attribute.Tag, attribute.TextString, attribute.Position))
        Next
        ' Each attribute sits at its definition's offset plus the insertion point: (1,0)+(10,5) =
        ' (11,5) and (0,2)+(10,5) = (10,7), and the typed value v is numbered 1 and 2 in
        ' definition order.
        Assert.Equal({("A", "v1", New Point3d(11, 5, 0)), ("B", "v2", New Point3d(10, 7, 0))}, attributes)
    End Sub

    ' The rule that an uncommitted transaction leaves nothing behind: the reference and its attributes
    ' joined the drawing before the drag was cancelled.
    <Fact>
    Public Sub ACancelledDragLeavesNothingBehind()
        ' *Cancel* is typed where the drop point is asked.
        Run(BlockWithTwoAttributes.Concat({"DemoBlockRefJig", "tag2", "v", "*Cancel*"}).ToArray)
        Assert.Empty(ModelSpace)
        ' No attribute reference may survive anywhere in the database, not just in model space.
        Assert.Empty(Drawing.Objects.OfType(Of AttributeReference))
    End Sub

    <Fact>
    Public Sub ContextMenuItemsRunTheJigAndAddLines()
        ' 50,50 is empty space, so item 1 of the default menu runs the jig with tag2, v and 10,5;
        ' 32,30 lies on the circle of radius 2 about 30,30, so the object menu appears and its
        ' item 1 adds lines.
        Dim output = Run(BlockWithTwoAttributes.Concat({"RIGHTCLICK", "50,50", "1", "tag2", "v", "10,5",
                         "CIRCLE", "30,30", "2", "RIGHTCLICK", "32,30", "1"}).ToArray)
        ' The jig's two prompts print with no line break between them.
        Assert.Contains("Point: A Custom Menu" & vbLf & "  1. Run DemoBlockRefJig" & vbLf & "Item number: " & vbLf &
                        "Enter Block NameEnter Value for the Attributes" & vbLf & "Command: ", output)
        Assert.Contains("Point: An Object Menu" & vbLf & "  1. Run addLinesDemo" & vbLf, output)
        ' Model space keeps insertion order, and the added lines put one more entity into paper
        ' space.
        Assert.Equal({"BlockReference", "Circle", "Line"}, ModelSpace.Select(Function(e) e.GetType.Name))
        Assert.Single(EntitiesOf(BlockTableRecord.PaperSpace))
    End Sub

    <Fact>
    Public Sub TheCustomSettingsTabStoresItsTextOnOk()
        ' The setting is shared state, so it is reset to a known default before the session
        ' starts.
        Webcast_8_Demos.m_DraftingSetting = "Some Default Value"
        Dim tabName As String = Nothing
        ' Runs at each idle moment until the modal dialog is open, then removes itself so it acts
        ' only once, fills the tab's text box and presses OK.
        Dim typeAndOk As EventHandler =
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Drafting Settings")
                If dialog Is Nothing Then Return
                RemoveHandler Application.Idle, typeAndOk
                ' Controls(0) is the TabControl because the host adds it first.
                tabName = CType(dialog.Controls(0), TabControl).TabPages(0).Text
                dialog.Controls.Find("TextBox1", True)(0).Text = "Typed value"
                CType(dialog.AcceptButton, Button).PerformClick()
            End Sub
        AddHandler Application.Idle, typeAndOk
        ' DSETTINGS prints nothing, so an empty prompt lies between the value shown before OK and
        ' the value shown after it.
        Dim output = Run("DemoDisplayCustomDraftingSetting", "DSETTINGS", "DemoDisplayCustomDraftingSetting")
        Assert.Equal("Custom settings", tabName)
        Assert.Contains("Command: Some Default Value" & vbLf & "Command: " & vbLf & "Command: Typed value", output)
    End Sub

    <Fact>
    Public Sub LoadingRegistersTheMenusAndQuitRemovesThem()
        ' The empty line answers the item prompt with no choice; QUIT then ends the session and
        ' terminates the plug-in, so the last RIGHTCLICK never runs.
        Assert.Contains("A Custom Menu", Run("RIGHTCLICK", "50,50", "", "QUIT", "RIGHTCLICK"))
        Assert.Empty(AcadApp.Menus)
    End Sub
End Class
