Imports Inventor

Public Class LoadTests

    <Fact>
    Public Sub LoadBuildsDefinitionsAndPanels()
        Dim session As New Host()
        ' Each of these control definitions must exist right after loading, before any button is
        ' pressed.
        For Each name As String In {"briraRa_CopyDesign", "Automate", "briraRa_Selection", "briraRa_FDistribution", "briraRa_PDistribution"}
            Assert.NotNull(session.App.CommandManager.ControlDefinitions.Item(name))
        Next
        ' The assembly and zero-document panels list their buttons in this order, and the part
        ' panel exists but holds no buttons.
        Assert.Equal({"Interface", "Licensing", "Help"}, session.Panel("Assembly", "briraRa Services").CommandControls.Select(Function(c) c.ControlDefinition.DisplayName))
        Assert.Equal({"Copy Design", "Licensing", "Help"}, session.Panel("ZeroDoc", "briraRa Services CD").CommandControls.Select(Function(c) c.ControlDefinition.DisplayName))
        Assert.Empty(session.Panel("Part", "briraRa Serv PT").CommandControls)
    End Sub

    <Fact>
    Public Sub LoadWithoutKeyFileStaysLocked()
        Dim session As New Host()
        ' Without a key file, loading reports that no key was found and keeps the locker set, so
        ' Copy Design refuses to run.
        Assert.Equal({"The LicKEY Has NOT been found"}, session.LoadTexts)
        Assert.True(Globals.briraRa_Addin_Locker)
        Assert.Equal({"Your Licence is not valid."}, session.Press("Copy Design"))
    End Sub

    <Fact>
    Public Sub RibbonResetBuildsPanelsAgain()
        Dim session As New Host()
        session.App.UserInterfaceManager.ResetRibbonInterface()
        ' Each panel ends a reset with three buttons, not six, so rebuilding does not add a second
        ' set on top of those built at load.
        Assert.Equal(3, session.Panel("ZeroDoc", "briraRa Services CD").CommandControls.Count)
        Assert.Equal(3, session.Panel("Assembly", "briraRa Services").CommandControls.Count)
    End Sub

    <Fact>
    Public Sub AfterDeactivateResetBuildsNothing()
        Dim session As New Host()
        ' Deactivate clears the global application reference, after which a ribbon reset leaves
        ' the zero-document panel absent.
        session.AddIn.Deactivate()
        Assert.Null(Globals.g_inventorApplication)
        session.App.UserInterfaceManager.ResetRibbonInterface()
        Assert.Null(session.Panel("ZeroDoc", "briraRa Services CD"))
    End Sub

End Class
