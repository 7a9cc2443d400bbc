''' <summary>The palette, database events and point monitors of Webcast_4 and Webcast_6.</summary>
Public Class PaletteAndMonitorTests
    ' Each test starts before demoPalette has run.
    Public Sub New()
        ' Clearing the shared palette field and closing the open forms keeps a palette from an
        ' earlier test out of OpenForms.
        Webcast_4_Demos.m_PaletteSet = Nothing
        For Each window In Application.OpenForms.Cast(Of Form).ToList
            window.Close()
        Next
    End Sub

    Private Shared Function List() As ListBox
        ' The list box is the first control of the palette's user control.
        Return Webcast_4_Demos.m_UserCtrl.Controls(0)
    End Function

    Private Shared Function Listed() As String()
        Return List.Items.Cast(Of String).ToArray
    End Function

    <Fact>
    Public Sub DemoPaletteShowsOnePaletteHoldingTheListBox()
        ' Running the command twice must still leave exactly one visible palette.
        Run("demoPalette", "demoPalette")
        Dim palette = Assert.Single(Application.OpenForms.Cast(Of Form), Function(f) f.Text = "Demo Palette" AndAlso f.Visible)
        Assert.Same(Webcast_4_Demos.m_UserCtrl, Assert.Single(palette.Controls.Cast(Of Control)))
        Assert.Equal("ListBox1", List.Name)
    End Sub

    <Fact>
    Public Sub DemoEventsListsAppendedObjectsAndEndedCommandsUntilRemoved()
        Assert.Contains("Run the DemoPalette command first", Run("DemoEvents"))
        ' Adding the handlers twice still yields one entry per appended line, two from
        ' demoAddLines; after DemoRemoveEvents, the second demoAddLines adds nothing.
        Dim output = Run("demoPalette", "DemoEvents", "DemoEvents", "demoAddLines", "DemoRemoveEvents", "demoAddLines")
        Assert.Equal({"Autodesk.AutoCAD.DatabaseServices.Line", "Autodesk.AutoCAD.DatabaseServices.Line"}, Listed)
        Assert.Contains("You ran the command DEMOADDLINES", output)
        ' The end of the removal command itself is not reported, because its handler is already
        ' gone by then.
        Assert.DoesNotContain("You ran the command DEMOREMOVEEVENTS", output)
    End Sub

    <Fact>
    Public Sub AnErasedObjectTakesOneEntryOfItsTypeAway()
        ' ERASE at 5,5 removes the model line, so one of the two Line entries goes while the
        ' Circle stays.
        Run("demoPalette", "DemoEvents", "demoAddLines", "CIRCLE", "30,30", "2", "ERASE", "5,5")
        Assert.Equal({"Autodesk.AutoCAD.DatabaseServices.Line", "Autodesk.AutoCAD.DatabaseServices.Circle"}, Listed)
    End Sub

    <Fact>
    Public Sub DemoPointmonitorListsAHoveredEntityOnceAndSwitchesTheColour()
        Assert.Contains("Run the DemoPalette command first", Run("DemoPointmonitor"))
        ' Two cursor moves to the same point list the line only once; the list colour is Aqua
        ' after two moves and Black after three.
        Dim output = Run("demoPalette", "demoAddLines", "DemoPointmonitor", "5,5", "5,5")
        Assert.Contains("Tooltip: The Entity is a Autodesk.AutoCAD.DatabaseServices.Line", output)
        Assert.Equal("ObjectId of Entity =  " & EntitiesOf(BlockTableRecord.ModelSpace)(0).ObjectId.ToString, Assert.Single(Listed))
        Assert.Equal(System.Drawing.Color.Aqua, List.ForeColor)
        Run("demoPalette", "demoAddLines", "DemoPointmonitor", "5,5", "5,5", "5,5")
        Assert.Equal(System.Drawing.Color.Black, List.ForeColor)
    End Sub

    <Fact>
    Public Sub DemoMonitorWith_A_getPointDrawsAtTheStoredDistanceAlongTheCurve()
        ' Both lines store the distance 15.4; the paper line is √245 ≈ 15.65 long, so the point
        ' 15.4 along it is about (13.77,6.89), while the model line at 5,5 is only √200 ≈ 14.14
        ' long and draws nothing.
        Dim output = Run("demoAddLines", "demoAddExtensionDictionary", "7,3.5", "demoAddExtensionDictionary", "5,5",
                         "DemoMonitorWith_A_getPoint", "7,3.5", "DemoMonitorWith_A_getPoint", "5,5")
        Assert.Matches("Pick A Point : Draw Circle at \(13\.77\d*,6\.88\d*,0\), radius 0\.2\n" &
                       "Draw DBText at \(13\.97\d*,7\.08\d*,0\), height 0\.2: 15\.4\n\nCommand: ", output)
        Assert.Single(Regex.Matches(output, "Draw Circle").Cast(Of Match))
        Assert.Contains("The curve is only 14.14", output)
    End Sub
End Class
