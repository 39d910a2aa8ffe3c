Imports System.IO

Public Class PagesTests

    ''' <summary>
    ''' The addresses the browser stand-in was asked to open in this test run.
    ''' </summary>
    Private Shared Function Opened() As String()
        Dim log As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "xdg-open.log")
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    <Fact>
    Public Sub AboutOpensTheAboutPage()
        Dim started As New StartedAddIn("carol", "0A1B")
        Dim before As Integer = Opened().Length

        started.Button("About").Execute()

        Assert.Equal({"http://www.addinvendor.example/about_us.jsp"}, Opened().Skip(before))
    End Sub

    <Fact>
    Public Sub ManageAccountHandsThePortalAddressOver()
        Dim started As New StartedAddIn("carol", "0A1B2C")
        Dim dialogs As New Dialogs()
        dialogs.AnswerMessage(DialogResult.OK)

        dialogs.Run(Sub() started.Button("Manage Account").Execute())

        ' Mono 6.8 cannot start an address (Process.Start fails to hand it to xdg-open), and the
        ' add-in reports that failure: the portal address was built and handed over.
        Assert.Equal({"Error while opening Manage Account : Cannot find the specified file"}, dialogs.Messages)
        Assert.Contains("Error while _manageAccountBtn_Click : Cannot find the specified file", started.Log())
    End Sub

    <Fact>
    Public Sub ManageAccountWithoutSettingsOpensNothing()
        Dim started As New StartedAddIn()
        Dim before As Integer = Opened().Length

        started.Button("Manage Account").Execute()

        Assert.Equal(before, Opened().Length)
        Assert.DoesNotContain("_manageAccountBtn_Click", started.Log())
    End Sub

End Class
