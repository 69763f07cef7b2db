' Inventor's part: creates the stand-in Application with its main window, creates the add-in by
' its ProgId, activates it, opens the document files named on the command line (the last one is
' active), runs the window and deactivates the add-in when the window closes.
Public Module Program

    Public Const ProgId As String = "eltaNia.StandardAddInServer"

    ' Finds the class registered under the ProgId, as CreateObject would.
    Public Function CreateAddIn() As Inventor.ApplicationAddInServer
        Dim addInType As Type = Reflection.Assembly.Load("eltaNia").GetTypes().First(
            Function(t) t.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).
                Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) a.Value = ProgId))
        Return CType(Activator.CreateInstance(addInType), Inventor.ApplicationAddInServer)
    End Function

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim app As New Inventor.Application()
        Dim addIn As Inventor.ApplicationAddInServer = CreateAddIn()
        addIn.Activate(New Inventor.ApplicationAddInSite(app), True)
        For Each fileName As String In args
            app.Documents.Open(fileName, True)
        Next
        System.Windows.Forms.Application.Run(app.MainWindow)
        addIn.Deactivate()
    End Sub

End Module
