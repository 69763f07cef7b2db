Imports Inventor

Public Class AutomateTests

    ' Runs the Automate definition as Inventor would, recording the commands it executes.
    Private Shared Function Automate(ByVal session As Host, ByVal commands As List(Of String)) As List(Of String)
        ' Each display or form command that the Automate definition may execute gets a handler
        ' that records its name, so the test can check which commands ran and in what order.
        For Each name As String In {"AppMonochromeDisplayCmd", "AppShadedWithEdgesDisplayCmd", "iLogic.AddForm"}
            Dim command As String = name
            AddHandler session.App.CommandManager.ControlDefinitions.Item(name).OnExecute, Sub(context) commands.Add(command)
        Next
        ' Dialogs.Run returns the texts collected while the definition executes, and the tests
        ' compare these with the messages Automate shows.
        Return Dialogs.Run(Sub() session.App.CommandManager.ControlDefinitions.Item("Automate").Execute())
    End Function

    <Fact>
    Public Sub AutomateBuildsReferenceGeometryFromTheRangeBox()
        Dim box As String = Host.WriteDocument(Host.NewFolder(), "Box.ipt",
            <part>
                <rangebox min="0 0 0" max="10 4 2"/>
                <parameter name="d0" value="10" units="mm" model="true"/>
                <sketch name="Sketch"><line from="0 0 0" to="0 4 0"/><line from="0 0 0" to="10 0 0"/></sketch>
            </part>)
        Dim session As New Host(box)
        Dim commands As New List(Of String)
        Dim texts As List(Of String) = Automate(session, commands)

        ' The two sketch lines, one along Y and one along X, are reported as not parallel, and the
        ' d0 value of 10 appears in the parameter messages.
        Assert.Equal({"starting model parameter count, param value = 10", "I found it > 10 should be the same as 10", "for each sketch",
                      "for each Line", "Is it parallel?", "It is not Parallel", "for each Line"}, texts)
        Assert.Equal({"AppMonochromeDisplayCmd", "AppShadedWithEdgesDisplayCmd", "iLogic.AddForm"}, commands)
        Dim definition As PartComponentDefinition = session.App.ActiveDocument.ComponentDefinition
        ' The last work point, XNX, is checked at (10, 0, 2): the range box's maximum X and Z with
        ' its minimum Y, for min (0, 0, 0) and max (10, 4, 2).
        Assert.Equal({"briraRa_NNN", "briraRa_NNX", "briraRa_NXX", "briraRa_NXN", "briraRa_XXX", "briraRa_XXN", "briraRa_XNN", "briraRa_XNX"}, definition.WorkPoints.Select(Function(p) p.Name))
        Assert.Equal(New Double() {10, 0, 2}, {definition.WorkPoints.Last().Point.X, definition.WorkPoints.Last().Point.Y, definition.WorkPoints.Last().Point.Z})
        Dim planes As List(Of String) = definition.WorkPlanes.Select(Function(p) p.Name).ToList()
        For Each name As String In {"briraRa_Front", "briraRa_Right", "briraRa_Top", "briraRa_Back", "briraRa_Left", "briraRa_Bottom", "briraRa_XY_Plane", "briraRa_XZ_Plane", "briraRa_YZ_Plane", "Sketch1"}
            Assert.Contains(name, planes)
        Next
        ' Sketch1 must be among the work planes and Sketch2 must not, so only one sketch plane is
        ' expected.
        Assert.DoesNotContain("Sketch2", planes)
        Assert.Equal({"briraRa_Y_AXES_TopBottom", "briraRa_X_AXES_LeftRight", "briraRa_Z_AXES_FrontBack"}, definition.WorkAxes.Select(Function(a) a.Name))
    End Sub

    <Fact>
    Public Sub AutomateRefusesAnAssembly()
        Dim session As New Host(Host.WriteDocument(Host.NewFolder(), "Frame.iam", <assembly/>))
        Dim commands As New List(Of String)
        ' An assembly ends the definition with a single Error message and no work points.
        Assert.Equal({"Error"}, Automate(session, commands))
        Assert.Empty(CType(session.App.ActiveDocument.ComponentDefinition, ComponentDefinition).WorkPoints)
    End Sub

End Class
