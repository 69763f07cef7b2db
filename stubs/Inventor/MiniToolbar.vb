' Stand-in for Inventor's mini toolbar: its controls in rows, shown by the host as a small tool
' window over the main window while Visible. A click raises OnClick, a choice in the drop-down
' raises OnSelect, closing the window raises OnCancel.
Namespace Inventor

    Public Class MiniToolbar
        Public Event OnCancel()
        ''' <summary>
        ''' Never raised here because no Apply or OK button is shown, while Inventor's mini toolbar
        ''' offers them and raises OnApply and OnOK.
        ''' </summary>
        Public Event OnApply()

        Private ReadOnly _app As Application
        Private _window As Form
        Private _visible As Boolean
        Public ReadOnly Property Controls As MiniToolbarControls

        Friend Sub New(ByVal app As Application)
            _app = app
            Controls = New MiniToolbarControls(Me)
        End Sub

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If value Then Layout() Else CloseWindow()
            End Set
        End Property

        Public Sub Delete()
            _visible = False
            CloseWindow()
            _app.CommandManager.MiniToolbars.Remove(Me)
        End Sub

        ' Lays the controls out in their rows; a new control while visible lays them out again.
        Friend Sub Layout()
            If Not _visible Then Return
            If _window Is Nothing Then
                _window = New Form With {.Text = "Mini toolbar", .FormBorderStyle = FormBorderStyle.SizableToolWindow, .AutoSize = True, .StartPosition = FormStartPosition.Manual}
                _window.Controls.Add(New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True})
                AddHandler _window.FormClosed, AddressOf WindowClosed
                _window.Show(_app.MainWindow)
            End If
            Dim rows As FlowLayoutPanel = CType(_window.Controls(0), FlowLayoutPanel)
            rows.Controls.Clear()
            Dim last As Control = Nothing
            For Each item As MiniToolbarControl In Controls
                If item.NewLine Then
                    If last IsNot Nothing Then rows.SetFlowBreak(last, True)
                Else
                    last = item.View()
                    rows.Controls.Add(last)
                End If
            Next
        End Sub

        Private Sub CloseWindow()
            Dim window As Form = _window
            _window = Nothing
            If window IsNot Nothing Then window.Close()
        End Sub

        Private Sub WindowClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            If _window Is Nothing Then Return
            _window = Nothing
            _visible = False
            RaiseEvent OnCancel()
        End Sub
    End Class

    Public Class MiniToolbarControls
        Inherits List(Of MiniToolbarControl)

        Private ReadOnly _toolbar As MiniToolbar

        Friend Sub New(ByVal toolbar As MiniToolbar)
            _toolbar = toolbar
        End Sub

        Public Overloads Function Item(ByVal internalName As String) As MiniToolbarControl
            Return Find(Function(c) c.InternalName = internalName)
        End Function

        Private Function Added(Of T As MiniToolbarControl)(ByVal control As T, ByVal internalName As String, ByVal displayName As String, ByVal toolTipText As String) As T
            control.InternalName = internalName
            control.DisplayName = displayName
            control.ToolTipText = toolTipText
            Add(control)
            _toolbar.Layout()
            Return control
        End Function

        Public Function AddLabel(ByVal internalName As String, ByVal displayName As String, ByVal toolTipText As String, Optional ByVal standardIcon As Object = Nothing, Optional ByVal largeIcon As Object = Nothing) As MiniToolbarControl
            ' The icons are ignored here, whereas Inventor shows them on the control.
            Return Added(New MiniToolbarControl, internalName, displayName, toolTipText)
        End Function

        Public Function AddButton(ByVal internalName As String, ByVal displayName As String, ByVal toolTipText As String, Optional ByVal standardIcon As Object = Nothing, Optional ByVal largeIcon As Object = Nothing) As MiniToolbarButton
            Return Added(New MiniToolbarButton, internalName, displayName, toolTipText)
        End Function

        Public Function AddDropdown(ByVal internalName As String, ByVal showItemIcons As Boolean, ByVal showItemText As Boolean, ByVal autoSelect As Boolean, ByVal fixedWidth As Boolean) As MiniToolbarDropdown
            ' The four flags are ignored here, whereas Inventor uses them for item icons, item
            ' text, automatic selection and width.
            Return Added(New MiniToolbarDropdown, internalName, "", "")
        End Function

        Public Sub AddSeparator()
            Added(New MiniToolbarControl, "", "|", "")
        End Sub

        Public Sub AddNewLine()
            Added(New MiniToolbarControl With {.NewLine = True}, "", "", "")
        End Sub
    End Class

    Public Class MiniToolbarControl
        Private _enabled As Boolean = True
        Private _toolTipText As String = ""
        Private _view As Control
        Private Shared ReadOnly Tips As New ToolTip

        Public Property InternalName As String
        Public Property DisplayName As String
        Public Property AutoHide As Boolean
        Friend Property NewLine As Boolean

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                _enabled = value
                If _view IsNot Nothing Then _view.Enabled = value
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(ByVal value As String)
                _toolTipText = value
                If _view IsNot Nothing Then Tips.SetToolTip(_view, value)
            End Set
        End Property

        Friend Function View() As Control
            If _view Is Nothing Then
                _view = CreateView()
                _view.Enabled = _enabled
                Tips.SetToolTip(_view, _toolTipText)
            End If
            Return _view
        End Function

        Protected Overridable Function CreateView() As Control
            Return New Label With {.Text = DisplayName, .AutoSize = True}
        End Function
    End Class

    Public Class MiniToolbarButton
        Inherits MiniToolbarControl

        Public Event OnClick()

        Protected Overrides Function CreateView() As Control
            Dim button As New Button With {.Text = DisplayName, .AutoSize = True}
            AddHandler button.Click, Sub() Click()
            Return button
        End Function

        ' What a click on the button does in the host.
        Public Sub Click()
            RaiseEvent OnClick()
        End Sub
    End Class

    ''' <summary>
    ''' Empty here, unlike Inventor's combo box, which holds items and editable text.
    ''' </summary>
    Public Class MiniToolbarComboBox
        Inherits MiniToolbarControl
    End Class

    Public Class MiniToolbarListItem
        Public Property Text As String
        Public Property ToolTipText As String

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class MiniToolbarDropdown
        Inherits MiniToolbarControl

        Public Event OnSelect()
        Private ReadOnly _items As New List(Of MiniToolbarListItem)
        Private _list As ComboBox

        Public Property SelectedItem As MiniToolbarListItem

        Default Public ReadOnly Property Item(ByVal index As Integer) As MiniToolbarListItem
            Get
                Return _items(index - 1)
            End Get
        End Property

        Public Sub Clear()
            _items.Clear()
            If _list IsNot Nothing Then _list.Items.Clear()
        End Sub

        Public Function AddItem(ByVal displayName As String, ByVal toolTipText As String, Optional ByVal internalName As String = "", Optional ByVal standardIcon As Object = Nothing, Optional ByVal largeIcon As Object = Nothing) As MiniToolbarListItem
            Dim added As New MiniToolbarListItem With {.Text = displayName, .ToolTipText = toolTipText}
            _items.Add(added)
            If _list IsNot Nothing Then _list.Items.Add(added)
            Return added
        End Function

        ' What choosing an item in the host does.
        Public Sub [Select](ByVal index As Integer)
            SelectedItem = Me(index)
            RaiseEvent OnSelect()
        End Sub

        Protected Overrides Function CreateView() As Control
            _list = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            _list.Items.AddRange(_items.ToArray())
            AddHandler _list.SelectionChangeCommitted, Sub() [Select](_list.SelectedIndex + 1)
            Return _list
        End Function
    End Class

End Namespace
