' Stand-in for Inventor's documents: a document is a file in a plain XML format of this stand-in's
' own (<part> or <assembly>), holding only what the add-in reads: sub type, iProperties, user and
' model parameters, occurrences (the referenced files), range box, sketches, planar faces,
' material, flat pattern, unfold methods, iLogic forms and derived assemblies. The objects read
' and write that XML; Save writes it back.
Imports System.Globalization

Namespace Inventor

    Public Enum DocumentTypeEnum
        kUnknownDocumentObject
        kPartDocumentObject
        kAssemblyDocumentObject
    End Enum

    Public Enum UnitsTypeEnum
        kTextUnits
    End Enum

    Public Enum DerivedComponentStyleEnum
        kDeriveAsSingleBodyNoSeams
    End Enum

    Public Enum DerivedComponentOptionEnum
        kDerivedIncludeAll
        kDerivedExcludeAll
    End Enum

    Public Enum DerivedHolePatchEnum
        kDerivedPatchNone
    End Enum

    Public Enum ObjectTypeEnum
        kPartComponentDefinitionObject
        kSheetMetalComponentDefinitionObject
        kAssemblyComponentDefinitionObject
    End Enum

    Friend Module XmlValues
        Friend Function Num(ByVal text As String) As Double
            If String.IsNullOrEmpty(text) Then Return 0
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function

        Friend Function NumText(ByVal value As Double) As String
            Return value.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Function Vec(ByVal text As String) As Point
            Dim parts() As String = text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Return New Point(Num(parts(0)), Num(parts(1)), Num(parts(2)))
        End Function
    End Module

    Public Class Documents
        Implements IEnumerable

        Private ReadOnly _app As Application
        Private ReadOnly _all As New List(Of Document)
        ' The visible documents; the last one is the active document.
        Private ReadOnly _shown As New List(Of Document)
        Private _newCount As Integer

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _all.Count
            End Get
        End Property

        Friend ReadOnly Property Active As Document
            Get
                Return _shown.LastOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' This stub ignores templateFileName and starts from an empty root element that has no
        ''' file name. Inventor builds the new document from the template.
        ''' </summary>
        Public Function Add(ByVal documentType As DocumentTypeEnum, Optional ByVal templateFileName As String = "", Optional ByVal createVisible As Boolean = True) As Document
            _newCount += 1
            Dim kind As String = If(documentType = DocumentTypeEnum.kAssemblyDocumentObject, "assembly", "part")
            Dim doc As Document = Document.Create(_app, New XElement(kind), "", If(kind = "part", "Part", "Assembly") & _newCount)
            _all.Add(doc)
            If createVisible Then Show(doc)
            Return doc
        End Function

        Public Function Open(ByVal fullDocumentName As String, Optional ByVal openVisible As Boolean = True) As Document
            Dim path As String = IO.Path.GetFullPath(fullDocumentName)
            Dim doc As Document = _all.FirstOrDefault(Function(d) d.FullFileName = path)
            If doc Is Nothing Then
                doc = Document.Create(_app, XElement.Load(path), path, IO.Path.GetFileNameWithoutExtension(path))
                _all.Add(doc)
                For Each occurrence As XElement In doc.Root.Elements("occurrence")
                    doc.References.Add(Open(IO.Path.Combine(IO.Path.GetDirectoryName(path), occurrence.@file), False))
                Next
            End If
            If openVisible Then Show(doc)
            Return doc
        End Function

        Friend Sub Show(ByVal doc As Document)
            _shown.Remove(doc)
            _shown.Add(doc)
            _app.ViewChanged()
        End Sub

        ' A closed document stays loaded while another loaded document references it.
        Friend Sub Close(ByVal doc As Document)
            _shown.Remove(doc)
            If Not _all.Any(Function(d) d.References.Contains(doc)) Then _all.Remove(doc)
            _app.ViewChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _all.ToList().GetEnumerator()
        End Function
    End Class

    Public Interface _Document
        Sub Save()
        Sub Close(Optional ByVal SkipSave As Boolean = False)
    End Interface

    Public Class Document
        Implements _Document

        Public Const SheetMetalSubType As String = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"

        Friend ReadOnly App As Application
        Friend ReadOnly Root As XElement
        Friend ReadOnly References As New List(Of Document)
        Friend ReadOnly Rules As New List(Of iLogicRule)
        Private _fullFileName As String
        Private ReadOnly _displayName As String
        Private _definition As ComponentDefinition
        Private ReadOnly _browserPanes As New BrowserPanes

        Friend Shared Function Create(ByVal app As Application, ByVal root As XElement, ByVal fullFileName As String, ByVal displayName As String) As Document
            If root.Name = "assembly" Then Return New AssemblyDocument(app, root, fullFileName, displayName)
            Return New PartDocument(app, root, fullFileName, displayName)
        End Function

        Protected Sub New(ByVal app As Application, ByVal root As XElement, ByVal fullFileName As String, ByVal displayName As String)
            Me.App = app
            Me.Root = root
            _fullFileName = fullFileName
            _displayName = displayName
        End Sub

        Public ReadOnly Property DocumentType As DocumentTypeEnum
            Get
                Return If(Root.Name = "assembly", DocumentTypeEnum.kAssemblyDocumentObject, DocumentTypeEnum.kPartDocumentObject)
            End Get
        End Property

        Public ReadOnly Property FullFileName As String
            Get
                Return _fullFileName
            End Get
        End Property

        Public ReadOnly Property FullDocumentName As String
            Get
                Return FullFileName
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return _displayName
            End Get
        End Property

        ' Setting the sheet metal sub type turns the part's definition into a sheet metal one.
        Public Property SubType As String
            Get
                Return If(Root.@subtype, "")
            End Get
            Set(ByVal value As String)
                Root.@subtype = value
                _definition = Nothing
            End Set
        End Property

        Public ReadOnly Property ComponentDefinition As Object
            Get
                If _definition Is Nothing Then
                    If DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                        _definition = New AssemblyComponentDefinition(Me)
                    ElseIf SubType = SheetMetalSubType Then
                        _definition = New SheetMetalComponentDefinition(Me)
                    Else
                        _definition = New PartComponentDefinition(Me)
                    End If
                End If
                Return _definition
            End Get
        End Property

        Public ReadOnly Property PropertySets As PropertySets
            Get
                Return New PropertySets(Root)
            End Get
        End Property

        ' Every document referenced at any depth, each once.
        Public ReadOnly Property AllReferencedDocuments As List(Of Document)
            Get
                Dim found As New List(Of Document)
                Dim pending As New Queue(Of Document)(References)
                While pending.Count > 0
                    Dim doc As Document = pending.Dequeue()
                    If Not found.Contains(doc) Then
                        found.Add(doc)
                        For Each child As Document In doc.References
                            pending.Enqueue(child)
                        Next
                    End If
                End While
                Return found
            End Get
        End Property

        Public ReadOnly Property BrowserPanes As BrowserPanes
            Get
                Return _browserPanes
            End Get
        End Property

        Public Sub Activate()
            App.Documents.Show(Me)
        End Sub

        ''' <summary>
        ''' This stub ignores SkipSave, and closing never saves or asks to save. In Inventor, False
        ''' lets a changed document be saved.
        ''' </summary>
        Public Sub Close(Optional ByVal SkipSave As Boolean = False) Implements _Document.Close
            App.Documents.Close(Me)
        End Sub

        Public Sub Save() Implements _Document.Save
            Root.Save(_fullFileName)
        End Sub

        ' Unless it saves a copy, the document takes the new file name.
        Public Sub SaveAs(ByVal fileName As String, ByVal saveCopyAs As Boolean)
            Root.Save(fileName)
            If Not saveCopyAs Then _fullFileName = IO.Path.GetFullPath(fileName)
        End Sub

        ' Lets go of a document that the program created invisibly.
        Public Sub ReleaseReference()
            App.Documents.Close(Me)
        End Sub

        ' No modelling kernel: an update or rebuild changes nothing here.
        Public Sub Update()
        End Sub

        Public Sub Update2(Optional ByVal AcceptErrorsAndContinue As Boolean = False)
        End Sub

        Public Sub Rebuild()
        End Sub
    End Class

    Public Class PartDocument
        Inherits Document

        Friend Sub New(ByVal app As Application, ByVal root As XElement, ByVal fullFileName As String, ByVal displayName As String)
            MyBase.New(app, root, fullFileName, displayName)
        End Sub
    End Class

    Public Class AssemblyDocument
        Inherits Document

        Friend Sub New(ByVal app As Application, ByVal root As XElement, ByVal fullFileName As String, ByVal displayName As String)
            MyBase.New(app, root, fullFileName, displayName)
        End Sub
    End Class

    Public Class BrowserPanes
        Public ReadOnly Property ActivePane As New BrowserPane
    End Class

    Public Class BrowserPane
        Public ReadOnly Property TopNode As New BrowserNode
    End Class

    Public Class BrowserNode
        Public Property Selected As Boolean

        Public Sub DoSelect()
            Selected = True
        End Sub
    End Class

    ' iProperties: <property set="..." name="..." value="..."/>. A property that a set lacks reads as "".
    Public Class PropertySets
        Private ReadOnly _root As XElement

        Friend Sub New(ByVal root As XElement)
            _root = root
        End Sub

        ''' <summary>
        ''' This stub returns a set for any name, even an unknown one. Inventor raises an error for
        ''' a property set that does not exist.
        ''' </summary>
        Public Function Item(ByVal name As String) As PropertySet
            Return New PropertySet(_root, name)
        End Function
    End Class

    Public Class PropertySet
        Private ReadOnly _root As XElement
        Private ReadOnly _name As String

        Friend Sub New(ByVal root As XElement, ByVal name As String)
            _root = root
            _name = name
        End Sub

        ''' <summary>
        ''' In this stub, asking for a missing property adds a new empty property element to the
        ''' XML, so a later Save writes it. Inventor raises an error for an unknown property name.
        ''' </summary>
        Public Function Item(ByVal name As String) As [Property]
            Dim element As XElement = _root.Elements("property").FirstOrDefault(Function(e) e.@set = _name AndAlso e.@name = name)
            If element Is Nothing Then
                element = New XElement("property", New XAttribute("set", _name), New XAttribute("name", name), New XAttribute("value", ""))
                _root.Add(element)
            End If
            Return New [Property](element)
        End Function
    End Class

    Public Class [Property]
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public Property Value As Object
            Get
                Return _element.@value
            End Get
            Set(ByVal value As Object)
                ' This stub stores every value as text, so the getter returns a String even after
                ' a number or date was set. Inventor keeps typed values such as dates and numbers.
                _element.@value = CStr(value)
            End Set
        End Property
    End Class

    Public Class ComponentDefinition
        Friend ReadOnly Doc As Document
        Public ReadOnly Property WorkPoints As New WorkPoints
        Public ReadOnly Property WorkPlanes As WorkPlanes
        Public ReadOnly Property WorkAxes As New WorkAxes

        Friend Sub New(ByVal doc As Document)
            Me.Doc = doc
            WorkPlanes = New WorkPlanes(Me)
        End Sub

        Public Overridable ReadOnly Property Type As ObjectTypeEnum
            Get
                Return ObjectTypeEnum.kPartComponentDefinitionObject
            End Get
        End Property

        Public ReadOnly Property Document As Object
            Get
                Return Doc
            End Get
        End Property

        Public ReadOnly Property Parameters As Parameters
            Get
                Return New Parameters(Doc.Root)
            End Get
        End Property

        ' <rangebox min="x y z" max="x y z"/>, in centimetres.
        Public ReadOnly Property RangeBox As Box
            Get
                Dim element As XElement = Doc.Root.Element("rangebox")
                If element Is Nothing Then Return New Box(New Point(0, 0, 0), New Point(0, 0, 0))
                Return New Box(Vec(element.@min), Vec(element.@max))
            End Get
        End Property
    End Class

    Public Class AssemblyComponentDefinition
        Inherits ComponentDefinition

        Friend Sub New(ByVal doc As Document)
            MyBase.New(doc)
        End Sub

        Public Overrides ReadOnly Property Type As ObjectTypeEnum
            Get
                Return ObjectTypeEnum.kAssemblyComponentDefinitionObject
            End Get
        End Property

        Public ReadOnly Property Occurrences As List(Of ComponentOccurrence)
            Get
                Dim found As New List(Of ComponentOccurrence)
                For Each referenced As Document In Doc.References
                    ' In this stub, the number after the colon is the position among all
                    ' occurrences. With references A, B, A the names are A:1, B:2, A:3, whereas
                    ' Inventor counts per component and gives A:1, B:1, A:2.
                    found.Add(New ComponentOccurrence(referenced.DisplayName & ":" & (found.Count + 1), referenced))
                Next
                Return found
            End Get
        End Property
    End Class

    Public Class ComponentOccurrence
        Public ReadOnly Property Name As String
        Private ReadOnly _doc As Document

        Friend Sub New(ByVal name As String, ByVal doc As Document)
            Me.Name = name
            _doc = doc
        End Sub

        Public ReadOnly Property Definition As ComponentDefinition
            Get
                Return _doc.ComponentDefinition
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class PartComponentDefinition
        Inherits ComponentDefinition

        Friend Sub New(ByVal doc As Document)
            MyBase.New(doc)
        End Sub

        Public ReadOnly Property ReferenceComponents As ReferenceComponents
            Get
                Return New ReferenceComponents(Doc)
            End Get
        End Property

        Public ReadOnly Property Material As Material
            Get
                Return New Material With {.Name = If(Doc.Root.Element("material")?.@name, "")}
            End Get
        End Property

        ' <sketch name="..."><line from="x y z" to="x y z"/></sketch>
        Public ReadOnly Property Sketches As List(Of Sketch)
            Get
                Return Doc.Root.Elements("sketch").Select(Function(e) New Sketch(e)).ToList()
            End Get
        End Property

        ' <face name="..." origin="x y z" normal="x y z"/>: the planar faces a user can pick.
        Friend ReadOnly Property Faces As List(Of Face)
            Get
                Return Doc.Root.Elements("face").Select(Function(e) New Face(e.@name, New Plane(Vec(e.@origin), Vec(e.@normal)))).ToList()
            End Get
        End Property
    End Class

    Public Class ReferenceComponents
        Public ReadOnly Property DerivedAssemblyComponents As DerivedAssemblyComponents

        Friend Sub New(ByVal doc As Document)
            DerivedAssemblyComponents = New DerivedAssemblyComponents(doc)
        End Sub
    End Class

    ' No modelling kernel: a derived assembly is a <derived assembly="..." style="..."/> element of the
    ' part, which records the assembly file, the derive style and, once broken, linkbroken="true".
    Public Class DerivedAssemblyComponents
        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        Public Function CreateDefinition(ByVal fullDocumentName As String) As DerivedAssemblyDefinition
            Return New DerivedAssemblyDefinition With {.FullDocumentName = fullDocumentName}
        End Function

        ''' <summary>
        ''' This stub records only the assembly file and the derive style. The include options,
        ''' ReducedMemoryMode and hole patching set on the definition are lost.
        ''' </summary>
        Public Function Add(ByVal definition As DerivedAssemblyDefinition) As DerivedAssemblyComponent
            Dim element As New XElement("derived", New XAttribute("assembly", definition.FullDocumentName), New XAttribute("style", definition.DeriveStyle.ToString()))
            _doc.Root.Add(element)
            Return New DerivedAssemblyComponent(element)
        End Function
    End Class

    Public Class DerivedAssemblyDefinition
        Friend Property FullDocumentName As String
        Public Property DeriveStyle As DerivedComponentStyleEnum
        Public Property IncludeAllTopLevelWorkFeatures As DerivedComponentOptionEnum
        Public Property IncludeAllTopLevelSketches As DerivedComponentOptionEnum
        Public Property IncludeAllTopLeveliMateDefinitions As DerivedComponentOptionEnum
        Public Property IncludeAllTopLevelParameters As DerivedComponentOptionEnum
        Public Property ReducedMemoryMode As Boolean

        ' No modelling kernel: there are no holes to patch.
        Public Sub SetHolePatchingOptions(ByVal holePatching As DerivedHolePatchEnum)
        End Sub
    End Class

    Public Class DerivedAssemblyComponent
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public Sub BreakLinkToFile()
            _element.@linkbroken = "true"
        End Sub
    End Class

    Public Class Material
        Public Property Name As String
    End Class

    Public Class Parameters
        Private ReadOnly _root As XElement

        Friend Sub New(ByVal root As XElement)
            _root = root
        End Sub

        Public ReadOnly Property UserParameters As UserParameters
            Get
                Return New UserParameters(_root, False)
            End Get
        End Property

        Public ReadOnly Property ModelParameters As UserParameters
            Get
                Return New UserParameters(_root, True)
            End Get
        End Property
    End Class

    ' <parameter name="..." value="..." units="..." expression="..." key="true" comment="..." model="true"/>;
    ' values are in database units (cm for lengths), a text parameter's (units "Text") is its text.
    ' Serves the user and the model parameters alike.
    Public Class UserParameters
        Implements IEnumerable

        Private ReadOnly _root As XElement
        Private ReadOnly _model As Boolean

        Friend Sub New(ByVal root As XElement, ByVal model As Boolean)
            _root = root
            _model = model
        End Sub

        Private Function Elements() As List(Of XElement)
            Return _root.Elements("parameter").Where(Function(e) (e.@model = "true") = _model).ToList()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Parameter
            Get
                Dim element As XElement = Elements().FirstOrDefault(Function(e) e.@name = name)
                If element Is Nothing Then Throw New ArgumentException("No parameter " & name)
                Return New Parameter(element)
            End Get
        End Property

        Public Function AddByValue(ByVal name As String, ByVal value As Object, ByVal units As Object) As Parameter
            If _root.Elements("parameter").Any(Function(e) e.@name = name) Then Throw New ArgumentException("The name " & name & " is taken")
            Dim element As New XElement("parameter", New XAttribute("name", name), New XAttribute("units", If(TypeOf units Is UnitsTypeEnum, "Text", CStr(units))))
            If _model Then element.@model = "true"
            _root.Add(element)
            Dim added As New Parameter(element)
            added.Value = value
            Return added
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Elements().Select(Function(e) New Parameter(e)).GetEnumerator()
        End Function
    End Class

    Public Class Parameter
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _element.@name
            End Get
        End Property

        ' A text parameter's value is its text.
        Public Property Value As Object
            Get
                If Units = "Text" Then Return If(_element.@value, "")
                Return Num(_element.@value)
            End Get
            Set(ByVal value As Object)
                ' In this stub, setting Value leaves Expression as it was. Inventor rewrites the
                ' expression to match the new value.
                _element.@value = If(TypeOf value Is String, CStr(value), NumText(CDbl(value)))
            End Set
        End Property

        Public ReadOnly Property ModelValue As Object
            Get
                ' In this stub, ModelValue is always the same as Value. In Inventor, ModelValue is
                ' the value used in the model, which can differ from Value when a tolerance
                ' applies.
                Return Value
            End Get
        End Property

        Public ReadOnly Property Units As String
            Get
                Return If(_element.@units, "")
            End Get
        End Property

        Public Property Expression As String
            Get
                Return If(_element.@expression, "")
            End Get
            Set(ByVal value As String)
                ' This stub stores the expression without evaluating it, so Value does not change.
                ' Inventor evaluates the expression and updates the value.
                _element.@expression = value
            End Set
        End Property

        Public Property IsKey As Boolean
            Get
                Return _element.@key = "true"
            End Get
            Set(ByVal value As Boolean)
                _element.@key = If(value, "true", "false")
            End Set
        End Property

        Public Property Comment As String
            Get
                Return If(_element.@comment, "")
            End Get
            Set(ByVal value As String)
                _element.@comment = value
            End Set
        End Property

        Public Sub Delete()
            _element.Remove()
        End Sub
    End Class

End Namespace
