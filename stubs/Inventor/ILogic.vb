' Stand-in for Inventor's iLogic add-in: no iLogic interpreter is rebuilt, so a rule's code is not
' run. The Automation object keeps each document's rules and records each run with the text the
' rule held then.
Namespace Inventor

    Public Class iLogicRule
        Public Property Name As String
        Public Property Text As String
        Public Property IsActive As Boolean = True
    End Class

    Public Class iLogicAutomation
        Public ReadOnly Property RunLog As New List(Of iLogicRule)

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

        Public Sub RunRule(ByVal doc As Object, ByVal ruleName As String)
            Dim rule As iLogicRule = GetRule(doc, ruleName)
            If rule Is Nothing Then Throw New ArgumentException("No rule " & ruleName)
            RunLog.Add(New iLogicRule With {.Name = rule.Name, .Text = rule.Text, .IsActive = rule.IsActive})
        End Sub

        Public Sub DeleteRule(ByVal doc As Object, ByVal ruleName As String)
            If Not CType(doc, Document).Rules.Remove(GetRule(doc, ruleName)) Then Throw New ArgumentException("No rule " & ruleName)
        End Sub
    End Class

End Namespace
