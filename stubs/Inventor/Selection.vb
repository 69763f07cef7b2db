' Stand-in for Inventor's interactive selection: the host shows what can be picked (the active
' assembly's occurrences, or the active part's planar faces) in a small pick window; the choice
' selects the object and raises OnSelect; Cancel ends the interaction and raises OnTerminate.
Namespace Inventor

    Public Enum SelectionFilterEnum
        kPartFacePlanarFilter
        kAssemblyOccurrenceFilter
    End Enum

    Public Enum SelectionDeviceEnum
        kGraphicsWindowSelection
    End Enum

    Public Class ObjectsEnumerator
        Implements IEnumerable

        Private ReadOnly _items As List(Of Object)

        Friend Sub New(ByVal items As List(Of Object))
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function Item(ByVal index As Integer) As Object
            Return _items(index - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class InteractionEvents
        Private ReadOnly _app As Application
        Private _window As PickWindow
        Public Property SelectionActive As Boolean
        Public Event OnTerminate()
        Public ReadOnly Property SelectEvents As New SelectEvents

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Property StatusBarText As String
            Get
                Return _app.StatusBarText
            End Get
            Set(ByVal value As String)
                _app.StatusBarText = value
            End Set
        End Property

        Public Sub Start()
            Dim definition As Object = _app.ActiveDocument.ComponentDefinition
            Dim choices() As Object
            If TypeOf definition Is AssemblyComponentDefinition Then
                choices = CType(definition, AssemblyComponentDefinition).Occurrences.ToArray()
            Else
                choices = CType(definition, PartComponentDefinition).Faces.ToArray()
            End If
            _window = New PickWindow(StatusBarText, choices)
            AddHandler _window.FormClosed, Sub() If _window.Picked IsNot Nothing Then SelectEvents.Select(_window.Picked) Else RaiseEvent OnTerminate()
            _window.Show(_app.MainWindow)
        End Sub

        Public Sub [Stop]()
            If _window IsNot Nothing AndAlso Not _window.IsDisposed Then _window.Close()
        End Sub
    End Class

    Public Class SelectEvents
        Public Event OnSelect(ByVal JustSelectedEntities As ObjectsEnumerator, ByVal SelectionDevice As SelectionDeviceEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)

        Private ReadOnly _selected As New List(Of Object)
        Private ReadOnly _filters As New List(Of SelectionFilterEnum)

        ''' <summary>
        ''' Filters are only stored: Start offers all occurrences or all faces by document type and
        ''' never reads them, while Inventor limits picking to the added filters.
        ''' </summary>
        Public Sub AddSelectionFilter(ByVal filter As SelectionFilterEnum)
            _filters.Add(filter)
        End Sub

        Public ReadOnly Property SelectedEntities As ObjectsEnumerator
            Get
                Return New ObjectsEnumerator(_selected)
            End Get
        End Property

        Public Sub RemoveFromSelectedEntities(ByVal entity As Object)
            _selected.Remove(entity)
        End Sub

        Friend Sub [Select](ByVal entity As Object)
            _selected.Add(entity)
            ' The model position is always the origin, the view position a default Point2d and the
            ' view Nothing, whereas Inventor reports where and in which view the pick happened.
            RaiseEvent OnSelect(New ObjectsEnumerator(New List(Of Object) From {entity}), SelectionDeviceEnum.kGraphicsWindowSelection, New Point(0, 0, 0), New Point2d, Nothing)
        End Sub
    End Class

    ' The host's pick window: the prompt, the objects to choose from, OK and Cancel.
    Public Class PickWindow
        Inherits Form

        Private ReadOnly _list As New ListBox With {.Dock = DockStyle.Fill}
        Public Property Picked As Object

        Public Sub New(ByVal prompt As String, ByVal choices() As Object)
            Text = prompt
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
            _list.Items.AddRange(choices)
            Controls.Add(_list)
            Controls.Add(ok)
            Controls.Add(cancel)
            AddHandler ok.Click, Sub()
                                     Picked = _list.SelectedItem
                                     Close()
                                 End Sub
            AddHandler cancel.Click, Sub() Close()
        End Sub
    End Class

End Namespace
