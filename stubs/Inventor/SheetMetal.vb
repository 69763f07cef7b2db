' Stand-in for Inventor's sheet metal parts, read from and written to the document's XML:
' <flatpattern/>, <unfoldmethod name="..." kfactor="..." active="true"/> and the model parameter
' "Thickness" (cm). Inventor's DXF writer is not rebuilt: DataIO writes a minimal DXF with the
' part's sketch lines as its outline.
Namespace Inventor

    Public Class SheetMetalComponentDefinition
        Inherits PartComponentDefinition

        Friend Sub New(ByVal doc As Document)
            MyBase.New(doc)
            If Not Parameters.ModelParameters.Cast(Of Parameter).Any(Function(p) p.Name = "Thickness") Then
                Parameters.ModelParameters.AddByValue("Thickness", 0.0, "mm")
            End If
        End Sub

        Public Overrides ReadOnly Property Type As ObjectTypeEnum
            Get
                Return ObjectTypeEnum.kSheetMetalComponentDefinitionObject
            End Get
        End Property

        Public ReadOnly Property HasFlatPattern As Boolean
            Get
                Return Doc.Root.Element("flatpattern") IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Unfold only adds the flatpattern marker element, while Inventor computes a flat pattern
        ''' from the folded model.
        ''' </summary>
        Public Sub Unfold()
            If Not HasFlatPattern Then Doc.Root.Add(New XElement("flatpattern"))
        End Sub

        Public ReadOnly Property FlatPattern As FlatPattern
            Get
                If Not HasFlatPattern Then Return Nothing
                Return New FlatPattern
            End Get
        End Property

        Public ReadOnly Property Thickness As Parameter
            Get
                Return Parameters.ModelParameters.Item("Thickness")
            End Get
        End Property

        Public ReadOnly Property DataIO As New DataIO(Me)

        Public ReadOnly Property UnfoldMethods As New UnfoldMethods(Doc.Root)

        Public Property UnfoldMethod As UnfoldMethod
            Get
                Dim active As XElement = Doc.Root.Elements("unfoldmethod").FirstOrDefault(Function(e) e.@active = "true")
                Return If(active Is Nothing, Nothing, New UnfoldMethod(active))
            End Get
            Set(ByVal value As UnfoldMethod)
                For Each element As XElement In Doc.Root.Elements("unfoldmethod")
                    element.SetAttributeValue("active", If(element Is value.Element, "true", Nothing))
                Next
            End Set
        End Property
    End Class

    Public Class FlatPattern
        ''' <summary>
        ''' Edit and ExitEdit do nothing here, while Inventor enters and leaves the flat pattern
        ''' environment.
        ''' </summary>
        Public Sub Edit()
        End Sub

        Public Sub ExitEdit()
        End Sub
    End Class

    Public Class UnfoldMethods
        Implements IEnumerable

        Private ReadOnly _root As XElement

        Friend Sub New(ByVal root As XElement)
            _root = root
        End Sub

        Public Function Item(ByVal index As Integer) As UnfoldMethod
            Return New UnfoldMethod(_root.Elements("unfoldmethod").ElementAt(index - 1))
        End Function

        Public Function AddLinearUnfoldMethod(ByVal name As String, ByVal kFactor As Object) As UnfoldMethod
            Dim element As New XElement("unfoldmethod", New XAttribute("name", name), New XAttribute("kfactor", NumText(Num(CStr(kFactor)))))
            _root.Add(element)
            Return New UnfoldMethod(element)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _root.Elements("unfoldmethod").Select(Function(e) New UnfoldMethod(e)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class UnfoldMethod
        Friend ReadOnly Element As XElement

        Friend Sub New(ByVal element As XElement)
            Me.Element = element
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Element.@name
            End Get
        End Property

        Public ReadOnly Property KFactor As Double
            Get
                Return Num(Element.@kfactor)
            End Get
        End Property

        Public Sub Delete()
            Element.Remove()
        End Sub
    End Class

    Public Class DataIO
        Private ReadOnly _definition As PartComponentDefinition

        Friend Sub New(ByVal definition As PartComponentDefinition)
            _definition = definition
        End Sub

        ''' <summary>
        ''' The format argument is ignored and the DXF holds every sketch line of the part, while
        ''' Inventor reads its output options from the format string and writes the flat pattern.
        ''' </summary>
        Public Sub WriteDataToFile(ByVal format As String, ByVal fileName As String)
            Dim dxf As New System.Text.StringBuilder("0" & vbLf & "SECTION" & vbLf & "2" & vbLf & "ENTITIES" & vbLf)
            For Each sketch As Sketch In _definition.Sketches
                For Each line As SketchLine In sketch.SketchLines
                    dxf.Append("0" & vbLf & "LINE" & vbLf & "8" & vbLf & "0" & vbLf)
                    dxf.Append("10" & vbLf & NumText(line.StartPoint.X) & vbLf & "20" & vbLf & NumText(line.StartPoint.Y) & vbLf)
                    dxf.Append("11" & vbLf & NumText(line.EndPoint.X) & vbLf & "21" & vbLf & NumText(line.EndPoint.Y) & vbLf)
                Next
            Next
            dxf.Append("0" & vbLf & "ENDSEC" & vbLf & "0" & vbLf & "EOF" & vbLf)
            IO.File.WriteAllText(fileName, dxf.ToString())
        End Sub
    End Class

End Namespace
