' Stand-in for Inventor's iLogic add-in: the Automation object keeps each document's rules and runs
' a rule's Visual Basic code as iLogic does, compiled by the served package
' Microsoft.CodeAnalysis.VisualBasic against this stand-in's Inventor types, with the objects that
' iLogic hands a rule (ThisApplication, ThisDoc, Parameter, iProperties, iLogicForm). A document's
' iLogic forms are its <form name="..."/> elements, shown as plain windows captioned with their names.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

Namespace Inventor

    Public Enum FormMode
        Modal
        NonModal
    End Enum

    Public Class iLogicRule
        Public Property Name As String
        Public Property Text As String
        Public Property IsActive As Boolean = True
    End Class

    Public Class iLogicAutomation
        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Function Rules(ByVal doc As Object) As IEnumerable
            Return CType(doc, Document).Rules.ToList()
        End Function

        Public Function GetRule(ByVal doc As Object, ByVal ruleName As String) As iLogicRule
            Return CType(doc, Document).Rules.Find(Function(r) r.Name = ruleName)
        End Function

        Public Function AddRule(ByVal doc As Object, ByVal ruleName As String, ByVal ruleText As String) As iLogicRule
            If GetRule(doc, ruleName) IsNot Nothing Then Throw New ArgumentException("The rule " & ruleName & " exists")
            Dim rule As New iLogicRule With {.Name = ruleName, .Text = ruleText}
            CType(doc, Document).Rules.Add(rule)
            Return rule
        End Function

        ' Runs the rule once, whether it is active or not. A rule that fails to compile or throws
        ' makes RunRule throw.
        Public Sub RunRule(ByVal doc As Object, ByVal ruleName As String)
            Dim rule As iLogicRule = GetRule(doc, ruleName)
            If rule Is Nothing Then Throw New ArgumentException("No rule " & ruleName)
            Dim instance As iLogicRuleObjects = CType(Activator.CreateInstance(Compile(rule.Text)), iLogicRuleObjects)
            instance.Start(_app, CType(doc, Document))
            Try
                instance.GetType().GetMethod("Main").Invoke(instance, Nothing)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Sub

        Public Sub DeleteRule(ByVal doc As Object, ByVal ruleName As String)
            If Not CType(doc, Document).Rules.Remove(GetRule(doc, ruleName)) Then Throw New ArgumentException("No rule " & ruleName)
        End Sub

        ' As in iLogic: the rule's Imports lines go to the top, the Inventor types need no prefix,
        ' a rule without Sub Main is the body of Sub Main, Option Explicit and Option Strict are off.
        Private Shared Function Compile(ByVal text As String) As Type
            Dim lines() As String = text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Dim isImports As Func(Of String, Boolean) = Function(line) line.TrimStart().StartsWith("Imports ", StringComparison.OrdinalIgnoreCase)
            Dim body As String = String.Join(vbLf, lines.Where(Function(line) Not isImports(line)))
            If Not Regex.IsMatch(body, "^\s*Sub\s+Main\s*\(", RegexOptions.Multiline Or RegexOptions.IgnoreCase) Then
                body = "Sub Main()" & vbLf & body & vbLf & "End Sub"
            End If
            Dim source As String = "Imports System" & vbLf & "Imports Microsoft.VisualBasic" & vbLf & "Imports Inventor" & vbLf &
                String.Join(vbLf, lines.Where(isImports)) & vbLf &
                "Public Class ThisRule" & vbLf & "Inherits Inventor.iLogicRuleObjects" & vbLf & body & vbLf & "End Class"
            Dim references As IEnumerable(Of MetadataReference) = {GetType(Object), GetType(Constants), GetType(Application)}.
                Select(Function(t) CType(MetadataReference.CreateFromFile(t.Assembly.Location), MetadataReference))
            Dim options As New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, optionStrict:=OptionStrict.Off, optionExplicit:=False, optionInfer:=True)
            Dim compilation As VisualBasicCompilation = VisualBasicCompilation.Create("iLogicRule" & Guid.NewGuid().ToString("N"),
                {VisualBasicSyntaxTree.ParseText(source)}, references, options)
            Using image As New MemoryStream
                Dim result As Emit.EmitResult = compilation.Emit(image)
                If Not result.Success Then
                    Throw New InvalidOperationException(String.Join(vbLf, result.Diagnostics.Where(Function(d) d.Severity = DiagnosticSeverity.Error)))
                End If
                Return Assembly.Load(image.ToArray()).GetType("ThisRule")
            End Using
        End Function
    End Class

    ' What iLogic hands a rule: the compiled rule inherits these members.
    Public Class iLogicRuleObjects
        Public ReadOnly Property ThisApplication As Application
        Public ReadOnly Property ThisDoc As iLogicThisDoc
        Public ReadOnly Property Parameter As iLogicParameters
        Public ReadOnly Property iProperties As iLogicProperties
        Public ReadOnly Property iLogicForm As iLogicForms

        Friend Sub Start(ByVal app As Application, ByVal doc As Document)
            _ThisApplication = app
            _ThisDoc = New iLogicThisDoc With {.Document = doc}
            _Parameter = New iLogicParameters(doc)
            _iProperties = New iLogicProperties(doc)
            _iLogicForm = New iLogicForms(app, doc)
        End Sub
    End Class

    Public Class iLogicThisDoc
        Public Property Document As Document
    End Class

    ' Parameter(name) is the value of the document's user parameter, read and written.
    Public Class iLogicParameters
        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        Default Public Property Item(ByVal name As String) As Object
            Get
                Return Param(name).Value
            End Get
            Set(ByVal value As Object)
                Param(name).Value = value
            End Set
        End Property

        Public Function Param(ByVal name As String) As Parameter
            Return CType(_doc.ComponentDefinition, ComponentDefinition).Parameters.UserParameters.Item(name)
        End Function
    End Class

    ' The rules read the Project tab, whose properties are the Design Tracking set.
    Public Class iLogicProperties
        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        Public Function Value(ByVal tab As String, ByVal name As String) As Object
            Return _doc.PropertySets.Item("Design Tracking Properties").Item(name).Value
        End Function
    End Class

    Public Class iLogicForms
        Private ReadOnly _app As Application
        Private ReadOnly _doc As Document

        Friend Sub New(ByVal app As Application, ByVal doc As Document)
            _app = app
            _doc = doc
        End Sub

        Public ReadOnly Property FormNames As List(Of String)
            Get
                Return _doc.Root.Elements("form").Select(Function(e) e.@name).ToList()
            End Get
        End Property

        ' The form is a plain window captioned with its name, owned by the main window.
        Public Sub Show(ByVal formName As String, Optional ByVal mode As FormMode = FormMode.Modal)
            If Not FormNames.Contains(formName) Then Throw New ArgumentException("No form " & formName)
            Dim window As New Form With {.Text = formName}
            If mode = FormMode.NonModal Then
                window.Show(_app.MainWindow)
            Else
                window.ShowDialog(_app.MainWindow)
                window.Dispose()
            End If
        End Sub
    End Class

End Namespace
