Imports HtmlAgilityPack

''' <summary>The public calls nothing in the program calls, each through its own code.</summary>
Public Class PublicCallsTests
    <Fact>
    Public Sub TimestampIsTheTextAfterTheThirdBreak()
        Dim page As New HtmlDocument()
        ' The timestamp is the text after the third break with its spaces trimmed.
        page.LoadHtml("<body>Buyer<br>Product<br>City<br> 15-Dec-2026 10:30 AM </body>")
        Assert.Equal("15-Dec-2026 10:30 AM", GetTimestampFromBodyElement(page.DocumentNode.SelectSingleNode("//body")))
        page.LoadHtml("<body>Buyer<br>Product</body>")
        ' With fewer than three breaks the result is an empty string.
        Assert.Equal("", GetTimestampFromBodyElement(page.DocumentNode.SelectSingleNode("//body")))
    End Sub

    <Fact>
    Public Sub EmailDomainsAreCheckedByTheMailChecker()
        TakeMessages()
        ' ValidateEmail returns a task, and Result waits for it after Ui hands it back.
        Assert.True(Ui(Function() ValidateEmail("buyer@contoso.example")).Result)
        Assert.False(Ui(Function() ValidateEmail("buyer@nodomain")).Result)
        ' A refused domain shows a message that starts with the failure reason.
        Assert.Contains(TakeMessages(), Function(m) m.StartsWith("Email validation failed. Reason:"))
    End Sub

    <Fact>
    Public Sub WhatsAppWebGetsThePhoneTextAndImage()
        Dim image As String = Path.GetTempFileName()
        File.WriteAllBytes(image, {1, 2, 3, 4, 5})
        ' Allows one second back for file time resolution, so the record written by this call
        ' counts as new.
        Dim before As Date = Now.AddSeconds(-1)
        SendWhatsAppMessageWithImageAsync("919876500001", "Catalogue attached", image).Wait()
        ' Single requires exactly one record written since the call started.
        Dim record As String = Directory.GetFiles(Path.Combine(StubData, "internet", "whatsapp"), "*.json").
            Where(Function(f) File.GetLastWriteTime(f) >= before).Select(Function(f) File.ReadAllText(f)).Single()
        Assert.Contains("919876500001", record)
        Assert.Contains("Catalogue attached", record)
        Assert.Contains("image.jpg", record)
    End Sub

    <Fact>
    Public Sub LeadQueryRunsForTheDateRange()
        StartProgram()
        ' The range runs from the first of this month to today, given as short date strings the
        ' way the program keeps them.
        GlobalVariables.StDate = New Date(Today.Year, Today.Month, 1).ToShortDateString()
        GlobalVariables.EnDate = Today.ToShortDateString()
        ' The test passes if the query over that range runs without throwing.
        CheckSQLConn()
    End Sub

    <Fact>
    Public Sub LicenceFileDownloadIsRefusedAndPrinted()
        Dim printed As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        ' Console output is redirected to capture what the download prints, and the Finally puts
        ' it back even when the call throws.
        System.Console.SetOut(printed)
        Try
            Call New GitHubFileDownloader().DownloadFileAsync().Wait()
        Finally
            System.Console.SetOut(console)
        End Try
        ' The refused download prints its status instead of throwing.
        Assert.StartsWith("Error: NotFound", printed.ToString())
    End Sub

    <Fact>
    Public Sub InternetConnectionIsSeenThroughTheProxy()
        Assert.True(CheckInternetConnection())
    End Sub
End Class
