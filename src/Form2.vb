''' <summary>
''' The Copy Design window. No copy logic is known, so the window holds none.
''' </summary>
Public Class Form2
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Copy Design"
    End Sub

End Class
