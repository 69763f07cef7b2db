Imports Inventor

' Answers the modal dialogs that the add-in and the host open while an action runs: a Windows
' Forms timer on the test's thread ticks inside their modal loops, records each box's text and
' gives it the next answer (a button's text, the text for an input box, or the item to pick);
' a modal iLogic form is closed and its caption recorded.
' Visual Basic's InputBox is the one form with a text box.
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly _answers As Queue(Of String)
    Private ReadOnly _seen As New HashSet(Of Form)
    Private WithEvents _timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As String)
        _answers = New Queue(Of String)(answers)
        _timer.Start()
    End Sub

    Private Function NextAnswer(ByVal fallback As String) As String
        Return If(_answers.Count > 0, _answers.Dequeue(), fallback)
    End Function

    Private Shared Function Find(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is T, {CType(c, T)}, Find(Of T)(c)))
    End Function

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each form As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            If Not form.Visible OrElse _seen.Contains(form) Then Continue For
            Dim answer As String
            If form.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm" Then
                Texts.Add(CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))
                answer = NextAnswer("OK")
            ElseIf TypeOf form Is PickWindow Then
                Dim list As ListBox = Find(Of ListBox)(form).First()
                Texts.Add(form.Text)
                list.SelectedIndex = list.FindStringExact(NextAnswer(""))
                answer = If(list.SelectedIndex < 0, "Cancel", "OK")
            ElseIf Find(Of TextBox)(form).Any() Then
                Dim box As TextBox = Find(Of TextBox)(form).First()
                Texts.Add(box.Text)
                box.Text = NextAnswer(box.Text)
                answer = "OK"
            ElseIf form.Modal AndAlso form.GetType() Is GetType(Form) Then
                ' A modal iLogic form, a plain window: its caption is recorded and it is closed.
                Texts.Add(form.Text)
                _seen.Add(form)
                form.Close()
                Continue For
            Else
                Continue For
            End If
            _seen.Add(form)
            Find(Of Button)(form).First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
    End Sub

    ' Runs the action, answers its dialogs in turn (OK where no answer is left) and returns their texts.
    Public Shared Function Run(ByVal action As Action, ParamArray answers() As String) As List(Of String)
        Using dialogs As New Dialogs(answers)
            action()
            Return dialogs.Texts
        End Using
    End Function
End Class

' Inventor's part, as the example plays it: the stand-in Application, the add-in created by its
' ProgId and activated, and the documents a test opens.
Public Class Host
    Public ReadOnly App As New Inventor.Application
    Public ReadOnly AddIn As ApplicationAddInServer = Example.Program.CreateAddIn()
    Public ReadOnly LoadTexts As List(Of String)

    Public Sub New(ParamArray files() As String)
        Me.New(False, files)
    End Sub

    ' Mono's finalizer of a form left open with an owner lays out the disposed owner and ends the
    ' process, so the windows the tests leave open are disposed before it exits.
    Shared Sub New()
        AddHandler AppDomain.CurrentDomain.ProcessExit,
            Sub()
                For Each form As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                    form.Dispose()
                Next
            End Sub
    End Sub

    Public Sub New(ByVal keepKeyFile As Boolean, ParamArray files() As String)
        ' Activate cuts "file:///" from the add-in's code base; under Mono that leaves the path
        ' without its leading "/", which names the add-in's folder from "/" only. The console
        ' runner starts in the tests' folder, so the host moves to "/" as the README's commands do.
        Directory.SetCurrentDirectory("/")
        Environment.SetEnvironmentVariable("PROCESSOR_ID", "BFEB")
        If Not keepKeyFile Then File.Delete(KeyFile)
        Globals.briraRa_Addin_Locker = True
        Globals.briraRa_Lic_validation = False
        LoadTexts = Dialogs.Run(Sub() AddIn.Activate(New ApplicationAddInSite(App), True))
        For Each name As String In files
            App.Documents.Open(name, True)
        Next
    End Sub

    Public Shared ReadOnly Property KeyFile As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(Globals).Assembly.Location), "briraRa_LicKEY.txt")
        End Get
    End Property

    ' Tests of what lies behind the licence check begin behind it by their own call.
    Public Sub Unlock()
        Globals.briraRa_Addin_Locker = False
    End Sub

    Public Function Panel(ByVal ribbon As String, ByVal name As String) As RibbonPanel
        Return App.UserInterfaceManager.Ribbons.Item(ribbon).RibbonTabs.Item("id_TabTools").RibbonPanels.Find(Function(p) p.DisplayName = name)
    End Function

    ' Clicks a ribbon button of the active document's ribbon, as the main window does.
    Public Function Press(ByVal button As String, ParamArray answers() As String) As List(Of String)
        Dim ribbon As String = If(App.ActiveDocument Is Nothing, "ZeroDoc", If(App.ActiveDocumentType = DocumentTypeEnum.kAssemblyDocumentObject, "Assembly", "Part"))
        Dim definition As ControlDefinition = App.UserInterfaceManager.Ribbons.Item(ribbon).RibbonTabs.Item("id_TabTools").RibbonPanels.
            SelectMany(Function(p) p.CommandControls).First(Function(c) c.ControlDefinition.DisplayName = button).ControlDefinition
        Return Dialogs.Run(Sub() definition.Execute(), answers)
    End Function

    Public ReadOnly Property Toolbar As MiniToolbar
        Get
            Return App.CommandManager.MiniToolbars.LastOrDefault()
        End Get
    End Property

    ' Clicks a button of the mini toolbar.
    Public Function Tool(ByVal name As String, ParamArray answers() As String) As List(Of String)
        Dim button As MiniToolbarButton = Toolbar.Controls.OfType(Of MiniToolbarButton).First(Function(b) b.DisplayName = name)
        Return Dialogs.Run(Sub() button.Click(), answers)
    End Function

    ' Writes a stand-in document file.
    Public Shared Function WriteDocument(ByVal folder As String, ByVal name As String, ByVal content As XElement) As String
        Directory.CreateDirectory(folder)
        Dim fileName As String = Path.Combine(folder, name)
        content.Save(fileName)
        Return fileName
    End Function

    Public Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "eltaNia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Class
