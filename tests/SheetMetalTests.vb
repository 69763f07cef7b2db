Imports Inventor

Public Class SheetMetalTests

    Private Shared Function SheetMetal(ByVal stockNumber As String, ByVal flatPattern As Boolean, ParamArray methods() As XElement) As XElement
        ' The stub reads the Thickness value 0.15 as centimetres, so these parts are 1.5 mm thick;
        ' flatPattern decides whether the part starts with a flat pattern.
        Return <part subtype=<%= Document.SheetMetalSubType %>>
                   <property set="Design Tracking Properties" name="Stock Number" value=<%= stockNumber %>/>
                   <parameter name="Thickness" value="0.15" units="mm" model="true"/>
                   <material name="Steel"/>
                   <%= If(flatPattern, <flatpattern/>, Nothing) %>
                   <%= methods %>
               </part>
    End Function

    ' Frame.iam with a plain part and the given sheet metal parts, open and behind the licence check.
    Private Shared Function FrameHost(ByVal folder As String, ByVal parts As Dictionary(Of String, XElement)) As Host
        Host.WriteDocument(folder, "Plain.ipt", <part/>)
        For Each part In parts
            Host.WriteDocument(folder, part.Key, part.Value)
        Next
        Dim frame As XElement = <assembly><occurrence file="Plain.ipt"/></assembly>
        frame.Add(parts.Keys.Select(Function(name) <occurrence file=<%= name %>/>))
        Dim session As New Host(Host.WriteDocument(folder, "Frame.iam", frame))
        session.Unlock()
        session.Press("Interface")
        Return session
    End Function

    <Fact>
    Public Sub ExportDxfWritesAFileForEachFlatPattern()
        Dim folder As String = Host.NewFolder()
        Dim session As Host = FrameHost(folder, New Dictionary(Of String, XElement) From {
            {"Stocked.ipt", SheetMetal("PL-15", True)}, {"Named.ipt", SheetMetal("", True)},
            {"Declined.ipt", SheetMetal("", False)}, {"Unfolded.ipt", SheetMetal("", False)}})
        ' The answers go in turn to the two parts without a flat pattern: No declines for
        ' Declined, and Yes makes Unfolded get a flat pattern and be exported.
        Dim texts As List(Of String) = session.Tool("Export DXF", "No", "Yes")
        ' Mono's Process.Start refuses the folder's trailing backslash ("Unfinished escape"), so
        ' explorer.exe is not reached here and the add-in reports the error.
        Assert.Equal({"Do you want to create flat pattern for this component? Declined", "Do you want to create flat pattern for this component? Unfolded", "Error in procedure"}, texts)
        ' Output goes to the assembly name plus DXF, then to a subfolder named by thickness in mm
        ' and material: 0.15 cm of Steel gives 1.5 Steel.
        Dim output As String = Path.Combine(folder, "Frame DXF", "1.5 Steel")
        ' A part with a Stock Number is written under it, as PL-15.dxf, and the others under their
        ' document names; Declined gets no file.
        Assert.Equal({"Named.dxf", "PL-15.dxf", "Unfolded.dxf"}, Directory.GetFiles(output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Contains("ENTITIES", File.ReadAllText(Path.Combine(output, "PL-15.dxf")))

        session.App.Documents.Open(Path.Combine(folder, "Plain.ipt"), True)
        ' The folder is deleted first, so its absence afterwards shows that the export did nothing
        ' while a part was active.
        Directory.Delete(Path.Combine(folder, "Frame DXF"), True)
        Assert.Empty(session.Tool("Export DXF"))
        Assert.False(Directory.Exists(Path.Combine(folder, "Frame DXF")))
    End Sub

    <Fact>
    Public Sub KFactorMakesItsUnfoldMethodTheActiveOne()
        Dim session As Host = FrameHost(Host.NewFolder(), New Dictionary(Of String, XElement) From {
            {"Three.ipt", SheetMetal("", True, <unfoldmethod name="Linear" kfactor="0.44" active="true"/>, <unfoldmethod name="BendTable" kfactor="0.3"/>, <unfoldmethod name="kFactor_eltaNia" kfactor="0.3"/>)},
            {"One.ipt", SheetMetal("", True, <unfoldmethod name="Linear" kfactor="0.44" active="true"/>)}})
        ' A non-numeric value and a value above 1 both give this message and leave Three's active
        ' method on Linear.
        Dim refused As String = "briraRa MiniToolbar Error - The value must be numeric, must contain DOT instead of COMMA, and must be in range between 0.01 and 1"
        Assert.Equal({"", refused}, session.Tool("kFactor DXF", "abc"))
        Assert.Equal({"", refused}, session.Tool("kFactor DXF", "1.5"))
        ' Three is opened without being made active, so later tools still run on Frame; its folder
        ' is taken from the active document.
        Dim three As SheetMetalComponentDefinition = session.App.Documents.Open(Path.Combine(Path.GetDirectoryName(session.App.ActiveDocument.FullFileName), "Three.ipt"), False).ComponentDefinition
        Assert.Equal("Linear", three.UnfoldMethod.Name)

        ' After a valid 0.44, each sheet metal part must have exactly one kFactor_eltaNia method,
        ' active and at 0.44: Three's existing one is set from 0.3 to 0.44, and One gets one
        ' added.
        Assert.Equal({"", "briraRa MiniToolbar Error - Activating default"}, session.Tool("kFactor DXF", "0.44"))
        ' Skip(1) leaves out the first referenced document; this must be Plain.ipt, because its
        ' definition would not cast to SheetMetalComponentDefinition.
        For Each part As Document In session.App.ActiveDocument.AllReferencedDocuments.Skip(1)
            Dim definition As SheetMetalComponentDefinition = part.ComponentDefinition
            Assert.Equal("kFactor_eltaNia", definition.UnfoldMethod.Name)
            Assert.Equal(0.44, definition.UnfoldMethod.KFactor)
            Assert.Single(definition.UnfoldMethods.Cast(Of UnfoldMethod).Where(Function(m) m.Name = "kFactor_eltaNia"))
        Next
        Assert.Equal({"Linear", "BendTable", "kFactor_eltaNia"}, three.UnfoldMethods.Cast(Of UnfoldMethod).Select(Function(m) m.Name))

        ' Where the culture's decimal sign is a comma, the dot that the message asks for is taken.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal({""}, session.Tool("kFactor DXF", "0.3"))
        Finally
            ' The culture is restored in Finally so that a failing assertion does not leave de-DE
            ' in place for later number parsing.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' A KFactor of 0.3 rather than 3 shows that the dot was read as the decimal sign under
        ' de-DE.
        Assert.Equal(0.3, three.UnfoldMethod.KFactor)
    End Sub

    <Fact>
    Public Sub CsmConvertsAPartWithThePickedThicknessAndCancelStops()
        Dim folder As String = Host.NewFolder()
        ' Top lies at z 0.2 cm and Bottom at z 0, so the two picked planes are 0.2 cm apart, which
        ' is shown as 2 in mm.
        Host.WriteDocument(folder, "Bracket.ipt", <part>
                                                      <face name="Top" origin="0 0 0.2" normal="0 0 1"/>
                                                      <face name="Bottom" origin="5 3 0" normal="0 0 -1"/>
                                                  </part>)
        Host.WriteDocument(folder, "Other.ipt", <part/>)
        Dim session As New Host(Host.WriteDocument(folder, "Frame.iam", <assembly><occurrence file="Bracket.ipt"/><occurrence file="Other.ipt"/></assembly>))
        session.Unlock()
        session.Press("Interface")

        ' Yes converts Bracket, Top and Bottom answer the two plane prompts, and OK confirms the
        ' thickness text 2; Cancel declines the same question for Other.ipt and ends the command.
        Dim texts As List(Of String) = session.Tool("CSM", "Yes", "Top", "Bottom", "OK", "Cancel")
        Assert.Equal({"Do you want to convert this document into sheet metal component?", "Select Plane1", "Select Plane2", "2", "Do you want to convert this document into sheet metal component?"}, texts)
        Assert.Equal(Document.SheetMetalSubType, XElement.Load(Path.Combine(folder, "Bracket.ipt")).@subtype)
        Dim bracket As Document = session.App.Documents.Open(Path.Combine(folder, "Bracket.ipt"), False)
        ' The parameter is held in centimetres: 2 mm is 0.2.
        Assert.Equal(0.2, CType(bracket.ComponentDefinition, SheetMetalComponentDefinition).Thickness.Value, 9)
        Assert.Equal("SheetMetalStylesCmd", session.App.StatusBarText)
        ' Other.ipt is left without a subtype attribute, and Frame is the active document again
        ' afterwards.
        Assert.Null(XElement.Load(Path.Combine(folder, "Other.ipt")).@subtype)
        Assert.Equal("Frame", session.App.ActiveDocument.DisplayName)
    End Sub

End Class
