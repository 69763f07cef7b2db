Imports Inventor

Public Class LoadTests

    <Fact>
    Public Sub LoadBuildsDefinitionsAndPanels()
        Dim host As New Host()
        For Each name As String In {"briraRa_CopyDesign", "Automate", "briraRa_Selection", "briraRa_FDistribution", "briraRa_PDistribution"}
            Assert.NotNull(host.App.CommandManager.ControlDefinitions.Item(name))
        Next
        Assert.Equal({"Interface", "Licensing", "Help"}, host.Panel("Assembly", "briraRa Services").CommandControls.Select(Function(c) c.ControlDefinition.DisplayName))
        Assert.Equal({"Copy Design", "Licensing", "Help"}, host.Panel("ZeroDoc", "briraRa Services CD").CommandControls.Select(Function(c) c.ControlDefinition.DisplayName))
        Assert.Empty(host.Panel("Part", "briraRa Serv PT").CommandControls)
    End Sub

    <Fact>
    Public Sub LoadWithoutKeyFileStaysLocked()
        Dim host As New Host()
        Assert.Equal({"The LicKEY Has NOT been found"}, host.LoadTexts)
        Assert.True(Globals.briraRa_Addin_Locker)
        Assert.Equal({"Your Licence is not valid."}, host.Press("Copy Design"))
    End Sub

    <Fact>
    Public Sub RibbonResetBuildsPanelsAgain()
        Dim host As New Host()
        host.App.UserInterfaceManager.ResetRibbonInterface()
        Assert.Equal(3, host.Panel("ZeroDoc", "briraRa Services CD").CommandControls.Count)
        Assert.Equal(3, host.Panel("Assembly", "briraRa Services").CommandControls.Count)
    End Sub

    <Fact>
    Public Sub AfterDeactivateResetBuildsNothing()
        Dim host As New Host()
        host.AddIn.Deactivate()
        Assert.Null(Globals.g_inventorApplication)
        host.App.UserInterfaceManager.ResetRibbonInterface()
        Assert.Null(host.Panel("ZeroDoc", "briraRa Services CD"))
    End Sub

End Class
