Imports Inventor

Public Class GenerateAssemblyTests

    ''' <summary>
    ''' Builds a user parameter element in mm; key is written as true or false, and comment defaults
    ''' to empty, so only the parameters a test passes a comment to name target files.
    ''' </summary>
    Private Shared Function Parameter(ByVal name As String, ByVal value As Double, Optional ByVal key As Boolean = False, Optional ByVal comment As String = "") As XElement
        Return <parameter name=<%= name %> value=<%= value %> units="mm" key=<%= If(key, "true", "false") %> comment=<%= comment %>/>
    End Function

    ' Frame.iam (Width key, Height not, and the given parameters) over Sub.iam, Plain.ipt and Plate.ipt (Width = 1 cm).
    Private Shared Function FrameHost(ByVal folder As String, ByVal plateAuthority As String, ParamArray parameters() As XElement) As Host
        Host.WriteDocument(folder, "Sub.iam", <assembly/>)
        Host.WriteDocument(folder, "Plain.ipt", <part/>)
        Host.WriteDocument(folder, "Plate.ipt", <part>
                                                    <property set="Design Tracking Properties" name="Authority" value=<%= plateAuthority %>/>
                                                    <%= Parameter("Width", 1) %>
                                                </part>)
        Dim frame As XElement = <assembly>
                                    <%= Parameter("Width", 5, True) %>
                                    <%= Parameter("Height", 2) %>
                                    <%= parameters %>
                                    <occurrence file="Sub.iam"/><occurrence file="Plain.ipt"/><occurrence file="Plate.ipt"/>
                                </assembly>
        Dim session As New Host(Host.WriteDocument(folder, "Frame.iam", frame))
        ' Unlock passes the licence check and Interface is pressed before returning, because each
        ' test then calls Tool directly on the returned session.
        session.Unlock()
        session.Press("Interface")
        Return session
    End Function

    Private Shared Function UserParameters(ByVal session As Host, ByVal name As String) As Dictionary(Of String, Parameter)
        ' Documents are matched by DisplayName, which here is the file name without its extension;
        ' First throws when no document matches, and ToDictionary throws on duplicate parameter
        ' names.
        Dim doc As Document = session.App.Documents.Cast(Of Document).First(Function(d) d.DisplayName = name)
        Return CType(doc.ComponentDefinition, ComponentDefinition).Parameters.UserParameters.Cast(Of Parameter).ToDictionary(Function(p) p.Name)
    End Function

    <Fact>
    Public Sub GenerateCopiesTheKeyParametersIntoEveryReferencedDocument()
        Dim session As Host = FrameHost(Host.NewFolder(), "")
        ' An empty result means Generate Assembly showed no message; the key Width of 5 must then
        ' reach all three documents as a key parameter, while the non-key Height reaches none.
        Assert.Empty(session.Tool("GENERATE ASSEMBLY"))
        For Each name As String In {"Sub", "Plain", "Plate"}
            Dim parameters As Dictionary(Of String, Parameter) = UserParameters(session, name)
            Assert.Equal(5.0, parameters("Width").Value)
            Assert.True(parameters("Width").IsKey)
            Assert.False(parameters.ContainsKey("Height"))
        Next
        Assert.Equal("AppSteeringWheelFitWindowCmd", session.App.StatusBarText)
    End Sub

    <Fact>
    Public Sub PassiveDocumentKeepsItsParameters()
        ' Plate's Authority is Passive, so Plate keeps its own Width of 1, while Plain still
        ' receives the frame's 5.
        Dim session As Host = FrameHost(Host.NewFolder(), "Passive")
        session.Tool("GENERATE ASSEMBLY")
        Assert.Equal(1.0, UserParameters(session, "Plate")("Width").Value)
        Assert.Equal(5.0, UserParameters(session, "Plain")("Width").Value)
    End Sub

    <Fact>
    Public Sub CommentNamesTheFilesAParameterIsCopiedInto()
        ' Offset is not a key, so only the files named in its semicolon-separated comment receive
        ' it, and they receive it as a non-key parameter; Plain is not named and gets none.
        Dim session As Host = FrameHost(Host.NewFolder(), "", Parameter("Offset", 0.5, comment:="Sub.iam;Plate.ipt"))
        session.Tool("GENERATE ASSEMBLY")
        For Each name As String In {"Sub", "Plate"}
            Assert.Equal(0.5, UserParameters(session, name)("Offset").Value)
            Assert.False(UserParameters(session, name)("Offset").IsKey)
        Next
        Assert.False(UserParameters(session, "Plain").ContainsKey("Offset"))
    End Sub

    <Fact>
    Public Sub GenerateRefusesAPart()
        Dim folder As String = Host.NewFolder()
        Dim session As Host = FrameHost(folder, "")
        ' Opening Plain.ipt with True makes it the active document, so the tool runs on a part and
        ' must refuse without touching that part's parameters.
        session.App.Documents.Open(Path.Combine(folder, "Plain.ipt"), True)
        Assert.Equal({"The Assembly file is required for this operation."}, session.Tool("GENERATE ASSEMBLY"))
        Assert.False(UserParameters(session, "Plain").ContainsKey("Width"))
    End Sub

End Class
