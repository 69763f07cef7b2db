Imports Inventor

Public Class ILogicTests

    Private Shared Function AssemblyHost() As Host
        Dim session As New Host(Host.WriteDocument(Host.NewFolder(), "Frame.iam", <assembly/>))
        session.Unlock()
        Return session
    End Function

    Private Shared Function Automation(ByVal session As Host) As iLogicAutomation
        Return CType(session.App.ApplicationAddIns.First(Function(a) a.DisplayName.Contains("iLogic")).Automation, iLogicAutomation)
    End Function

    Private Shared Function RuleNames(ByVal session As Host) As IEnumerable(Of String)
        Return Automation(session).Rules(session.App.ActiveDocument).Cast(Of iLogicRule).Select(Function(r) r.Name)
    End Function

    <Fact>
    Public Sub FormListRunsItsRuleAndTheNextToolbarDeletesTheLeftover()
        Dim session As Host = AssemblyHost()
        Dim texts As List(Of String) = session.Press("Interface")
        Dim run As iLogicRule = Automation(session).RunLog.Single()
        Assert.Equal("briraRa_FormList", run.Name)
        Assert.Contains("For Each onames In iLogicForm.FormNames", run.Text)
        ' Nothing runs the rule's code, so the list parameter is missing and the drop-down stays empty.
        Assert.Equal({"Unable to add rule. Please contact briraRa Services support center.", "briraRa error: Unable to compose form list"}, texts)
        Assert.Equal({"briraRa_FormList"}, RuleNames(session))

        session.Press("Interface")
        Assert.Empty(RuleNames(session))
        Assert.Single(Automation(session).RunLog)
    End Sub

    <Fact>
    Public Sub FormDropDownShowsTheChosenForm()
        Dim session As Host = AssemblyHost()
        session.Press("Interface")
        Dim forms As MiniToolbarDropdown = session.Toolbar.Controls.OfType(Of MiniToolbarDropdown).Single()
        forms.AddItem("Main ""Setup""", "iLogic User-Form")
        Dialogs.Run(Sub() forms.Select(1))
        Dim run As iLogicRule = Automation(session).RunLog.Last()
        Assert.Equal("briraRa_FormSHW", run.Name)
        Assert.Contains("iLogicForm.Show(""Main """"Setup"""""", FormMode.NonModal)", run.Text)
        Assert.DoesNotContain("briraRa_FormSHW", RuleNames(session))
    End Sub

    <Fact>
    Public Sub AllShowsEveryFormAndOnlyDeletesALeftoverRule()
        Dim session As Host = AssemblyHost()
        session.Press("Interface")
        session.Tool("All")
        Dim run As iLogicRule = Automation(session).RunLog.Last()
        Assert.Equal("briraRa_FormSHW", run.Name)
        Assert.Contains("For Each onames In iLogicForm.FormNames" & vbCrLf & "iLogicForm.Show(onames)", run.Text)
        Assert.False(run.IsActive)
        Assert.DoesNotContain("briraRa_FormSHW", RuleNames(session))

        Automation(session).AddRule(session.App.ActiveDocument, "briraRa_FormSHW", "leftover")
        Dim runs As Integer = Automation(session).RunLog.Count
        session.Tool("All")
        Assert.Equal(runs, Automation(session).RunLog.Count)
        Assert.DoesNotContain("briraRa_FormSHW", RuleNames(session))
    End Sub

    <Fact>
    Public Sub ProjectExportSavesTheDerivedPartThroughARule()
        Dim session As Host = AssemblyHost()
        session.Press("Interface")
        Globals.briraRa_Addin_Locker = True
        Assert.Equal({"Your Licence Is Not valid."}, session.Tool("Project Export"))

        session.Unlock()
        Assert.Equal({"Export completed ..."}, session.Tool("Project Export"))
        Dim run As iLogicRule = Automation(session).RunLog.Last()
        Assert.Equal("briraRa_FormSHW", run.Name)
        Assert.Contains("oPartDef.ReferenceComponents.DerivedAssemblyComponents.CreateDefinition(oDoc.FullDocumentName)", run.Text)
        Assert.Contains("oPartDoc.SaveAs(ShrinkwrapFileName, False)", run.Text)
        Assert.DoesNotContain("briraRa_FormSHW", RuleNames(session))
    End Sub

End Class
