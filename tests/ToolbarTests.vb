Imports Inventor

''' <summary>
''' Tests the mini toolbar that the "Interface" ribbon button builds on an open assembly, each test
''' starting from a fresh host so that no toolbar, view position or environment setting carries over
''' between them. Press and Tool run their clicks inside Dialogs, so each returns the texts of the
''' message boxes shown, and an empty list means none appeared. The host's status bar text shows
''' which command a button started.
''' </summary>
Public Class ToolbarTests

    ' An assembly Frame.iam with one part, open and active, behind the licence check.
    Private Shared Function FrameHost() As Host
        Dim folder As String = Host.NewFolder()
        Host.WriteDocument(folder, "Plate.ipt", <part/>)
        ' The Host constructor opens Frame.iam, which makes it the active document. The part is
        ' written first into the same folder, since the occurrence names it by file name alone.
        Dim session As New Host(Host.WriteDocument(folder, "Frame.iam", <assembly><occurrence file="Plate.ipt"/></assembly>))
        Return session
    End Function

    Private Shared Function OpenToolbar(ByVal session As Host) As List(Of String)
        ' Unlock has to come before the press; on a locked host the button only reports the
        ' licence message.
        session.Unlock()
        Return session.Press("Interface")
    End Function

    <Fact>
    Public Sub InterfaceBuildsTheToolbarMovesTheViewAndClosesTheScratchPart()
        Dim session As Host = FrameHost()
        ' The host is still locked here, so the button shows just the licence message and builds
        ' no toolbar.
        Assert.Equal({"Your Licence is not valid."}, session.Press("Interface"))
        Assert.Null(session.Toolbar)

        ' Counted before the toolbar is built so the test can check that the count is unchanged
        ' afterwards and Frame is still active.
        Dim documents As Integer = session.App.Documents.Count
        Assert.Empty(OpenToolbar(session))
        Assert.True(session.Toolbar.Visible)
        Assert.Equal({"LT", "RT", "Project Export", "fx", "?", "LB", "RB", "Export DXF", "kFactor DXF", "CSM", "All", "GENERATE ASSEMBLY", "DRW", "DIR"},
                     session.Toolbar.Controls.OfType(Of MiniToolbarButton).Select(Function(b) b.DisplayName))
        Assert.Single(session.Toolbar.Controls.OfType(Of MiniToolbarDropdown))
        Assert.Equal({-10000, 10000}, {session.App.ActiveView.Top, session.App.ActiveView.Left})
        Assert.Equal(documents, session.App.Documents.Count)
        Assert.Equal("Frame", session.App.ActiveDocument.DisplayName)

        Dim first As MiniToolbar = session.Toolbar
        ' Opening the toolbar a second time hides the earlier one and leaves a single toolbar in
        ' the collection.
        OpenToolbar(session)
        Assert.False(first.Visible)
        Assert.Single(session.App.CommandManager.MiniToolbars)
    End Sub

    <Fact>
    Public Sub CornerButtonsMoveTheViewAndNeedADocument()
        Dim session As Host = FrameHost()
        OpenToolbar(session)
        Assert.Empty(session.Tool("LT"))
        Assert.Equal({-10000, -10000}, {session.App.ActiveView.Top, session.App.ActiveView.Left})
        Assert.True(session.Toolbar.Controls.Item("MyButton1").Enabled)

        ' With no document left, the corner button reports error TB001 instead of moving the view.
        session.App.ActiveDocument.Close()
        Assert.Equal({"briraRa MiniToolbar Error - TB001"}, session.Tool("LT"))
    End Sub

    <Fact>
    Public Sub FxRunsTheParametersCommand()
        Dim session As Host = FrameHost()
        OpenToolbar(session)
        session.Tool("fx")
        Assert.Equal("AppParametersCmd", session.App.StatusBarText)
    End Sub

    <Fact>
    Public Sub DrwSelectsTheTopNodeAndOpensTheDrawing()
        Dim session As Host = FrameHost()
        OpenToolbar(session)
        session.Tool("DRW")
        Assert.True(session.App.ActiveDocument.BrowserPanes.ActivePane.TopNode.Selected)
        Assert.Equal("CMxOpenDrawingCmd", session.App.StatusBarText)
    End Sub

    <Fact>
    Public Sub DirHandsTheDocumentsFolderToExplorer()
        Dim session As Host = FrameHost()
        OpenToolbar(session)
        Dim log As String = Path.Combine(Host.NewFolder(), "explorer.log")
        Environment.SetEnvironmentVariable("EXPLORER_LOG", log)
        session.Tool("DIR")
        ' Waits half a second so the log from the explorer launch exists before it is read.
        Threading.Thread.Sleep(500)
        Assert.Equal("explorer.exe " & Path.GetDirectoryName(session.App.ActiveDocument.FullFileName), File.ReadAllText(log).Trim())
    End Sub

End Class
