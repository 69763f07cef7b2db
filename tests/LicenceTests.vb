''' <summary>
''' Checks the licensing commands and the lock they guard. Licensing shows the machine ID and writes
''' the entered key to the session's key file. Later sessions built with True report an invalid key
''' for the four-character key and a validation error for 32 zeros, and both keep
''' Globals.briraRa_Addin_Locker set. Once unlocked, Licensing shows the version and the expiry
''' taken from the globals. Copy Design then opens a Form2 titled Copy Design and owned by the main
''' window.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub LicensingWritesTheEnteredKeyThatTheNextLoadRejects()
        Dim session As New Host()
        Dim texts As List(Of String) = session.Press("Licensing", "1234")
        Assert.Equal("your ID > 7157426974231472", texts(0))
        Assert.StartsWith("The licence key is going to be verified.", texts(1))
        Assert.Equal("1234", File.ReadAllText(session.KeyFile))

        Dim shortKey As New Host(True)
        Assert.Equal({"ERROR > INVALID LICENCE KEY."}, shortKey.LoadTexts)
        Assert.True(Globals.briraRa_Addin_Locker)

        File.WriteAllText(session.KeyFile, New String("0"c, 32))
        Dim otherId As New Host(True)
        Assert.Equal({"Validation error"}, otherId.LoadTexts)
        Assert.True(Globals.briraRa_Addin_Locker)
    End Sub

    <Fact>
    Public Sub LicensingBehindTheCheckShowsTheExpiry()
        Dim session As New Host()
        session.Unlock()
        Globals.briraRa_Lic_validation = True
        Globals.briraRa_Lic_expiration = "31.12.2027"
        Assert.Equal({"Ver: 20181004 Validation successful - Licence is active - Your Licence expires 31.12.2027"}, session.Press("Licensing"))
    End Sub

    <Fact>
    Public Sub CopyDesignBehindTheCheckShowsForm2OwnedByTheMainWindow()
        Dim session As New Host()
        session.Unlock()
        Assert.Empty(session.Press("Copy Design"))
        Dim window As Form = System.Windows.Forms.Application.OpenForms.OfType(Of Form2).Last()
        Assert.Equal("Copy Design", window.Text)
        Assert.Same(session.App.MainWindow, window.Owner)
        window.Close()
    End Sub

End Class
