Imports Inventor

Public Class PickTests

    Private Shared Function Part(ByVal partNumber As String, ByVal stockNumber As String) As XElement
        Return <part>
                   <property set="Design Tracking Properties" name="Part Number" value=<%= partNumber %>/>
                   <property set="Design Tracking Properties" name="Stock Number" value=<%= stockNumber %>/>
               </part>
    End Function

    <Fact>
    Public Sub PickReturnsTheChosenOccurrenceAndShowsItsFile()
        Dim folder As String = Host.NewFolder()
        Host.WriteDocument(folder, "Leg.ipt", Part("PN-LEG", "SN-LEG"))
        Dim plate As String = Host.WriteDocument(folder, "Plate.ipt", Part("PN-PLATE", "SN-PLATE"))
        Dim session As New Host(Host.WriteDocument(folder, "Table.iam", <assembly><occurrence file="Leg.ipt"/><occurrence file="Plate.ipt"/></assembly>))
        session.Unlock()
        session.Press("Interface")

        Dim addIn As Global.eltaNia.eltaNia.StandardAddInServer = session.AddIn
        Dim picked As Object = Nothing
        ' Plate:2 is the answer given to the pick window, and the only text shown is the selection
        ' prompt.
        Dim texts As List(Of String) = Dialogs.Run(Sub() picked = addIn.Pick(SelectionFilterEnum.kAssemblyOccurrenceFilter, session.App), "Plate:2")
        Assert.Equal({"briraRa Select an Object"}, texts)
        Assert.Equal("Plate:2", CType(picked, ComponentOccurrence).Name)
        ' After the pick, the status bar holds the chosen occurrence's file path, and the
        ' MyButton8 tooltip adds that path and the part's Part and Stock Numbers.
        Assert.Equal(plate, session.App.StatusBarText)
        Dim tip As String = session.Toolbar.Controls.Item("MyButton8").ToolTipText
        Assert.Contains(plate, tip)
        Assert.Contains("Part Number: PN-PLATE", tip)
        Assert.Contains("Stock Number: SN-PLATE", tip)

        ' Cancelling the pick ends the selection with nothing picked, and repeated picking with it.
        picked = session.App
        ' picked was preset to a non-null object, so the Null check shows that Pick itself
        ' returned Nothing; ifxhunterloop is set so that cancelling can be seen to clear it.
        addIn.ifxhunterloop = True
        Assert.Equal({"briraRa Select an Object"}, Dialogs.Run(Sub() picked = addIn.Pick(SelectionFilterEnum.kAssemblyOccurrenceFilter, session.App), ""))
        Assert.Null(picked)
        Assert.False(addIn.ifxhunterloop)
        ' After a cancel, the status bar shows the prompt, two spaces and the word Nothing.
        Assert.Equal("briraRa Select an Object  Nothing", session.App.StatusBarText)
    End Sub

End Class
