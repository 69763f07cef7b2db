' Stand-in for Inventor's main window: the ribbon of the active document type ("ZeroDoc" with no
' document, "Part", "Assembly") with each panel that an add-in added and a button for each of its
' command controls, the active document's name and the status bar.
Namespace Inventor

    Public Class MainWindow
        Inherits Form

        Private ReadOnly _app As Application
        Private ReadOnly _ribbon As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly _document As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}
        Private ReadOnly _status As New Label With {.Dock = DockStyle.Bottom}

        Friend Sub New(ByVal app As Application)
            _app = app
            Text = "Inventor stand-in"
            Size = New Drawing.Size(800, 500)
            Controls.Add(_document)
            Controls.Add(_ribbon)
            Controls.Add(_status)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            RefreshView()
        End Sub

        ''' <summary>
        ''' The ribbon and labels are rebuilt only when this is called, so new panels, controls or a
        ''' document switch appear only after the next call, unlike Inventor's live window.
        ''' </summary>
        Public Sub RefreshView()
            Dim ribbonName As String = "ZeroDoc"
            If _app.ActiveDocumentType = DocumentTypeEnum.kPartDocumentObject Then ribbonName = "Part"
            If _app.ActiveDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then ribbonName = "Assembly"
            _ribbon.Controls.Clear()
            For Each tab As RibbonTab In _app.UserInterfaceManager.Ribbons.Item(ribbonName).RibbonTabs.Values
                For Each panel As RibbonPanel In tab.RibbonPanels
                    Dim group As New GroupBox With {.Text = panel.DisplayName, .AutoSize = True}
                    Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True}
                    For Each control As CommandControl In panel.CommandControls
                        Dim definition As ControlDefinition = control.ControlDefinition
                        Dim button As New Button With {.Text = definition.DisplayName, .AutoSize = True}
                        AddHandler button.Click, Sub() definition.Execute()
                        buttons.Controls.Add(button)
                    Next
                    group.Controls.Add(buttons)
                    _ribbon.Controls.Add(group)
                Next
            Next
            _document.Text = If(_app.ActiveDocument Is Nothing, "(no document)", _app.ActiveDocument.DisplayName)
            _status.Text = _app.StatusBarText
        End Sub
    End Class

End Namespace
