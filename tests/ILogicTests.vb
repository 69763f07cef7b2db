Imports Inventor

Public Class ILogicTests

    ' An assembly Rack.iam (Part Number RACK-1) with the given iLogic forms, open and active, behind the licence check.
    Private Shared Function RackHost(ByVal folder As String, ParamArray forms() As String) As Host
        ' The Part Number RACK-1 later names the exported file, and each given name becomes a form
        ' element of the assembly.
        Dim rack As XElement = <assembly><property set="Design Tracking Properties" name="Part Number" value="RACK-1"/></assembly>
        For Each name As String In forms
            rack.Add(<form name=<%= name %>/>)
        Next
        Dim session As New Host(Host.WriteDocument(folder, "Rack.iam", rack))
        session.Unlock()
        Return session
    End Function

    Private Shared Function Automation(ByVal session As Host) As iLogicAutomation
        ' The iLogic add-in is the first whose DisplayName contains iLogic; First throws if no
        ' add-in matches.
        Return CType(session.App.ApplicationAddIns.First(Function(a) a.DisplayName.Contains("iLogic")).Automation, iLogicAutomation)
    End Function

    Private Shared Function RuleNames(ByVal session As Host) As IEnumerable(Of String)
        Return Automation(session).Rules(session.App.ActiveDocument).Cast(Of iLogicRule).Select(Function(r) r.Name)
    End Function

    Private Shared Function FormList(ByVal session As Host) As MiniToolbarDropdown
        ' Single requires exactly one drop-down among the toolbar controls and throws otherwise.
        Return session.Toolbar.Controls.OfType(Of MiniToolbarDropdown).Single()
    End Function

    ' The drop-down's items, read through its 1-based indexer as the add-in reads them.
    Private Shared Function Items(ByVal forms As MiniToolbarDropdown) As List(Of String)
        Dim found As New List(Of String)
        Try
            ' The loop ends only when the indexer throws ArgumentOutOfRangeException: with the
            ' items blank, Setup and Sizes, indexes 1 to 3 succeed and index 4 ends the loop; any
            ' other exception fails the test.
            Do
                found.Add(forms(found.Count + 1).Text)
            Loop
        Catch ex As ArgumentOutOfRangeException
        End Try
        Return found
    End Function

    <Fact>
    Public Sub InterfaceListsTheFormsAndLeavesNoRuleOrParameter()
        Dim session As Host = RackHost(Host.NewFolder(), "Setup", "Sizes")
        Assert.Empty(session.Press("Interface"))
        ' The list starts with a blank item and then the forms in document order; with no forms,
        ' only the blank item remains.
        Assert.Equal({"", "Setup", "Sizes"}, Items(FormList(session)))
        Assert.Empty(RuleNames(session))
        Assert.Empty(session.App.ActiveDocument.ComponentDefinition.Parameters.UserParameters)

        session = RackHost(Host.NewFolder())
        Assert.Empty(session.Press("Interface"))
        Assert.Equal({""}, Items(FormList(session)))
    End Sub

    <Fact>
    Public Sub FormDropDownShowsTheChosenFormNonModal()
        Dim session As Host = RackHost(Host.NewFolder(), "Setup", "Sizes")
        session.Press("Interface")
        ' Item 3 is Sizes because the blank item takes index 1; the chosen form must open
        ' non-modal, be owned by the main window and leave no rule.
        Assert.Empty(Dialogs.Run(Sub() FormList(session).Select(3)))
        Dim shown As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Sizes")
        Assert.False(shown.Modal)
        Assert.Same(session.App.MainWindow, shown.Owner)
        Assert.Empty(RuleNames(session))
        shown.Close()
    End Sub

    <Fact>
    Public Sub AllShowsEveryFormModalAndOnlyDeletesALeftoverRule()
        Dim session As Host = RackHost(Host.NewFolder(), "Setup", "Sizes")
        session.Press("Interface")
        ' All returns one text per form, each form's name. A leftover rule with the add-in's rule
        ' name makes the next run show nothing and only delete that rule.
        Assert.Equal({"Setup", "Sizes"}, session.Tool("All"))
        Assert.Empty(RuleNames(session))

        Automation(session).AddRule(session.App.ActiveDocument, "briraRa_FormSHW", "leftover")
        Assert.Empty(session.Tool("All"))
        Assert.Empty(RuleNames(session))
    End Sub

    <Fact>
    Public Sub ProjectExportSavesTheDerivedPartInTheWorkspace()
        Dim folder As String = Host.NewFolder()
        Dim workspace As String = Host.NewFolder()
        Environment.SetEnvironmentVariable("INVENTOR_WORKSPACE", workspace)
        Dim session As Host = RackHost(folder)
        session.Press("Interface")
        ' Setting the locker global by hand relocks the add-in, so the export is refused and the
        ' workspace stays empty until Unlock.
        Globals.briraRa_Addin_Locker = True
        Assert.Equal({"Your Licence Is Not valid."}, session.Tool("Project Export"))
        Assert.Empty(Directory.GetFiles(workspace))

        session.Unlock()
        Assert.Equal({"Export completed ..."}, session.Tool("Project Export"))
        ' The derived part is named after the Part Number RACK-1 and saved in the
        ' INVENTOR_WORKSPACE folder, and it records the source assembly with its link broken.
        Dim derived As XElement = XElement.Load(Path.Combine(workspace, "RACK-1.ipt")).Element("derived")
        Assert.Equal(Path.Combine(folder, "Rack.iam"), derived.@assembly)
        Assert.Equal("true", derived.@linkbroken)
        Assert.Empty(RuleNames(session))
    End Sub

End Class
