' Stand-in for Inventor's Application and its user interface API: the add-in interface and site,
' ribbons with panels and button definitions whose Execute raises OnExecute, Inventor's own commands
' by internal name (executing one only shows its name in the status bar), views, the add-ins list
' and the main window that shows all of it.
Namespace Inventor

    Public Enum CommandTypesEnum
        kShapeEditCmdType
    End Enum

    Public Enum ButtonDisplayEnum
        kDisplayTextInLearningMode
    End Enum

    Public Interface ApplicationAddInServer
        Sub Activate(ByVal AddInSiteObject As ApplicationAddInSite, ByVal FirstTime As Boolean)
        Sub Deactivate()
        ReadOnly Property Automation As Object
        Sub ExecuteCommand(ByVal CommandID As Integer)
    End Interface

    Public Class ApplicationAddInSite
        Public ReadOnly Property Application As Application

        Public Sub New(ByVal application As Application)
            Me.Application = application
        End Sub
    End Class

    Public Class Application
        ' Inventor's own commands that the add-in runs by their internal names.
        Private Shared ReadOnly BuiltInCommands() As String = {"AppParametersCmd", "CMxOpenDrawingCmd", "AppMonochromeDisplayCmd",
            "AppShadedWithEdgesDisplayCmd", "iLogic.AddForm", "SheetMetalStylesCmd", "AppSteeringWheelFitWindowCmd", "AppOpenCommandWindowCmd"}

        Private _statusBarText As String = ""
        Private ReadOnly _view As New View

        Public ReadOnly Property MainWindow As MainWindow
        Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager
        Public ReadOnly Property CommandManager As CommandManager
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property ApplicationAddIns As New ApplicationAddIns
        Public ReadOnly Property TransientGeometry As New TransientGeometry
        Public ReadOnly Property MeasureTools As New MeasureTools
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property AssemblyOptions As New AssemblyOptions
        ''' <summary>
        ''' Both flags are only stored in this stub. In Inventor, SilentOperation = True suppresses
        ''' dialog boxes and ScreenUpdating = False stops the screen from redrawing.
        ''' </summary>
        Public Property ScreenUpdating As Boolean = True
        Public Property SilentOperation As Boolean
        Public ReadOnly Property DesignProjectManager As New DesignProjectManager

        Public Sub New()
            CommandManager = New CommandManager(Me)
            Documents = New Documents(Me)
            ApplicationAddIns.Add(New ApplicationAddIn("iLogic", New iLogicAutomation(Me)))
            For Each name As String In BuiltInCommands
                Dim command As ButtonDefinition = CommandManager.ControlDefinitions.AddButtonDefinition(name, name, CommandTypesEnum.kShapeEditCmdType, "")
                AddHandler command.OnExecute, Sub(context) StatusBarText = name
            Next
            MainWindow = New MainWindow(Me)
        End Sub

        Public ReadOnly Property MainFrameHWND As Integer
            Get
                Return MainWindow.Handle.ToInt32()
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return Documents.Active
            End Get
        End Property

        Public ReadOnly Property ActiveDocumentType As DocumentTypeEnum
            Get
                If ActiveDocument Is Nothing Then Return DocumentTypeEnum.kUnknownDocumentObject
                Return ActiveDocument.DocumentType
            End Get
        End Property

        Public ReadOnly Property ActiveView As View
            Get
                Return If(ActiveDocument Is Nothing, Nothing, _view)
            End Get
        End Property

        Public Property StatusBarText As String
            Get
                Return _statusBarText
            End Get
            Set(ByVal value As String)
                _statusBarText = value
                ViewChanged()
            End Set
        End Property

        Friend Sub ViewChanged()
            If MainWindow IsNot Nothing Then MainWindow.RefreshView()
        End Sub
    End Class

    Public Class View
        Public Property Top As Integer
        Public Property Left As Integer

        ''' <summary>
        ''' This stub keeps only top and left and drops width and height. Inventor's View.Move also
        ''' resizes the view.
        ''' </summary>
        Public Sub Move(ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer)
            Me.Top = top
            Me.Left = left
        End Sub
    End Class

    Public Class DesignProjectManager
        Public ReadOnly Property ActiveDesignProject As New DesignProject
    End Class

    ' The workspace is the folder that the setting INVENTOR_WORKSPACE names, else the user's documents folder.
    Public Class DesignProject
        Public ReadOnly Property WorkspacePath As String
            Get
                Dim folder As String = Environment.GetEnvironmentVariable("INVENTOR_WORKSPACE")
                If String.IsNullOrEmpty(folder) Then folder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                Return folder
            End Get
        End Property
    End Class

    Public Class TransactionManager
        ''' <summary>
        ''' The body is empty in this stub, so nothing is cleared. Inventor's ClearAllTransactions
        ''' empties the undo and redo lists.
        ''' </summary>
        Public Sub ClearAllTransactions()
        End Sub
    End Class

    Public Class AssemblyOptions
        Public Property DeferUpdate As Boolean
    End Class

    Public Class ApplicationAddIns
        Inherits List(Of ApplicationAddIn)
    End Class

    Public Class ApplicationAddIn
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Automation As Object

        Friend Sub New(ByVal displayName As String, ByVal automation As Object)
            Me.DisplayName = displayName
            Me.Automation = automation
        End Sub

        ' The stand-in's add-ins are always loaded.
        Public Sub Activate()
        End Sub
    End Class

    Public Class NameValueMap
    End Class

    Public Class UserInterfaceManager
        Public ReadOnly Property UserInterfaceEvents As New UserInterfaceEvents
        Public ReadOnly Property Ribbons As New Ribbons

        ' The host's ribbon reset: the add-ins' panels are gone and each add-in is asked to add its own again.
        Public Sub ResetRibbonInterface()
            For Each ribbon As Ribbon In Ribbons.Values
                For Each tab As RibbonTab In ribbon.RibbonTabs.Values
                    tab.RibbonPanels.Clear()
                Next
            Next
            UserInterfaceEvents.RaiseReset()
        End Sub
    End Class

    Public Class UserInterfaceEvents
        Public Event OnResetRibbonInterface(ByVal Context As NameValueMap)

        Friend Sub RaiseReset()
            RaiseEvent OnResetRibbonInterface(New NameValueMap)
        End Sub
    End Class

    Public Class Ribbons
        Inherits Dictionary(Of String, Ribbon)

        Public Sub New()
            ' Only these three ribbons exist in this stub, and Ribbons.Item on any other name,
            ' such as "Drawing", throws KeyNotFoundException. Inventor also has a Drawing ribbon,
            ' among others.
            For Each name As String In {"ZeroDoc", "Part", "Assembly"}
                Add(name, New Ribbon)
            Next
        End Sub

        Public Function Item(ByVal name As String) As Ribbon
            Return Me(name)
        End Function
    End Class

    Public Class Ribbon
        Public ReadOnly Property RibbonTabs As New RibbonTabs
    End Class

    Public Class RibbonTabs
        Inherits Dictionary(Of String, RibbonTab)

        Public Sub New()
            ' Each ribbon here has only this one tab, and RibbonTabs.Item on any other internal
            ' name throws KeyNotFoundException. Inventor's ribbons have many tabs.
            Add("id_TabTools", New RibbonTab)
        End Sub

        Public Function Item(ByVal internalName As String) As RibbonTab
            Return Me(internalName)
        End Function
    End Class

    Public Class RibbonTab
        Public ReadOnly Property RibbonPanels As New RibbonPanels
    End Class

    Public Class RibbonPanels
        Inherits List(Of RibbonPanel)

        ''' <summary>
        ''' This stub ignores clientId, targetPanelInternalName and insertBeforeTargetPanel and
        ''' always appends the panel at the end. Inventor places it next to the target panel when
        ''' one is named.
        ''' </summary>
        Public Overloads Function Add(ByVal displayName As String, ByVal internalName As String, ByVal clientId As String, Optional ByVal targetPanelInternalName As String = "", Optional ByVal insertBeforeTargetPanel As Boolean = False) As RibbonPanel
            If Exists(Function(p) p.InternalName = internalName) Then Throw New ArgumentException("The panel " & internalName & " exists")
            Dim panel As New RibbonPanel(displayName, internalName)
            Add(panel)
            Return panel
        End Function
    End Class

    Public Class RibbonPanel
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property InternalName As String
        Public ReadOnly Property CommandControls As New CommandControls

        Friend Sub New(ByVal displayName As String, ByVal internalName As String)
            Me.DisplayName = displayName
            Me.InternalName = internalName
        End Sub
    End Class

    Public Class CommandControls
        Inherits List(Of CommandControl)

        ''' <summary>
        ''' This stub ignores useLargeIcon, showText and the target control and always appends the
        ''' button last. Inventor honours these arguments.
        ''' </summary>
        Public Function AddButton(ByVal buttonDefinition As ButtonDefinition, Optional ByVal useLargeIcon As Boolean = False, Optional ByVal showText As Boolean = True, Optional ByVal targetControlInternalName As String = "", Optional ByVal insertBeforeTargetControl As Boolean = False) As CommandControl
            Dim control As New CommandControl(buttonDefinition)
            Add(control)
            Return control
        End Function
    End Class

    Public Class CommandControl
        Public ReadOnly Property ControlDefinition As ControlDefinition

        Friend Sub New(ByVal definition As ControlDefinition)
            ControlDefinition = definition
        End Sub
    End Class

    Public Class CommandManager
        Private ReadOnly _app As Application

        Public ReadOnly Property ControlDefinitions As New ControlDefinitions
        ' The host keeps the mini toolbars it was asked for, to show them.
        Public ReadOnly Property MiniToolbars As New List(Of MiniToolbar)

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Function CreateMiniToolbar() As MiniToolbar
            Dim toolbar As New MiniToolbar(_app)
            MiniToolbars.Add(toolbar)
            Return toolbar
        End Function

        Public Function CreateInteractionEvents() As InteractionEvents
            Return New InteractionEvents(_app)
        End Function

        ' Asks the user to pick one of the active part's planar faces; Nothing when cancelled.
        Public Function Pick(ByVal filter As SelectionFilterEnum, ByVal prompt As String) As Object
            ' This stub ignores filter and offers only the active part's planar faces. Inventor's
            ' Pick selects whatever the SelectionFilterEnum allows.
            Dim window As New PickWindow(prompt, CType(_app.ActiveDocument.ComponentDefinition, PartComponentDefinition).Faces.ToArray())
            window.ShowDialog(_app.MainWindow)
            Return window.Picked
        End Function
    End Class

    Public Class ControlDefinitions
        Private ReadOnly _definitions As New Dictionary(Of String, ControlDefinition)

        ''' <summary>
        ''' This stub stores only the display and internal names. The classification, clientId,
        ''' description, tooltip, icons and display mode are dropped.
        ''' </summary>
        Public Function AddButtonDefinition(ByVal displayName As String, ByVal internalName As String, ByVal classification As CommandTypesEnum, ByVal clientId As Object, Optional ByVal descriptionText As String = "", Optional ByVal toolTipText As String = "", Optional ByVal standardIcon As Object = Nothing, Optional ByVal largeIcon As Object = Nothing, Optional ByVal buttonDisplay As ButtonDisplayEnum = ButtonDisplayEnum.kDisplayTextInLearningMode) As ButtonDefinition
            If _definitions.ContainsKey(internalName) Then Throw New ArgumentException("The definition " & internalName & " exists")
            Dim definition As New ButtonDefinition(displayName, internalName)
            _definitions.Add(internalName, definition)
            Return definition
        End Function

        Public Function Item(ByVal internalName As String) As ControlDefinition
            Return _definitions(internalName)
        End Function
    End Class

    Public Class ControlDefinition
        Public Event OnExecute(ByVal Context As NameValueMap)
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property InternalName As String

        Friend Sub New(ByVal displayName As String, ByVal internalName As String)
            Me.DisplayName = displayName
            Me.InternalName = internalName
        End Sub

        Public Sub Execute()
            RaiseEvent OnExecute(New NameValueMap)
        End Sub

        ''' <summary>
        ''' This stub ignores synchronous, so the OnExecute handlers have always run before Execute2
        ''' returns. In Inventor, False lets the call return before the command runs.
        ''' </summary>
        Public Sub Execute2(ByVal synchronous As Boolean)
            Execute()
        End Sub
    End Class

    Public Class ButtonDefinition
        Inherits ControlDefinition

        Friend Sub New(ByVal displayName As String, ByVal internalName As String)
            MyBase.New(displayName, internalName)
        End Sub
    End Class

End Namespace
