''' <summary>
''' Tests through the site that start.sh serves on 127.0.0.1 (PORT, 8080 unless set), with the
''' sample patient P1001 of App_Data/emr.sql.
''' </summary>
Public Class SiteTests
    ''' <summary>
    ''' Runs end-to-end checks against the live site over HTTP and against a headless browser. Fetch
    ''' downloads a path relative to Site as text, and every test except BrowserShowsTheSummary
    ''' reads its results through it. Occurrences counts matches so a test can check how many times
    ''' an escaped value appears. The tests share only Site and PagePath, so they need no particular
    ''' order, but the site and its sample data must already be running.
    ''' </summary>
    Private Shared ReadOnly Site As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/"
    Private Const PagePath As String = "EMR/AntenatalSummary.aspx?pt_no=P1001&DoCode=DR01&Type=OP&VisitNo=1"

    Private Shared Function Fetch(path As String) As String
        Using client As New WebClient()
            Return client.DownloadString(Site & path)
        End Using
    End Function

    Private Shared Function Occurrences(text As String, part As String) As Integer
        ' Removing every match shortens the text by the match count times the part's length, so
        ' "abab" with "ab" gives (4 - 0) \ 2 = 2.
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub PageIsWholeAndEscapesEveryRequestValue()
        ' pt_no P'\1, DoCode D'R, Type O\P, VisitNo V'1
        Dim page As String = Fetch("EMR/AntenatalSummary.aspx?pt_no=P%27%5C1&DoCode=D%27R&Type=O%5CP&VisitNo=V%271")
        Assert.StartsWith("<!DOCTYPE html>", page)
        Assert.EndsWith("</html>", page.TrimEnd())
        For Each id As String In {"topbar", "divTopBarList", "spnDate", "spnDoctor", "divViewVisitDates", "btDateWise",
                                  "divPeriod", "txtFrom", "txtTo", "hidOpnKey", "divAllergy", "hdnDocSelEnable"}
            Assert.Contains("id=""" & id & """", page)
        Next
        Assert.Equal(6, Occurrences(page, "'P\u0027\\1'"))
        Assert.Equal(7, Occurrences(page, "'D\u0027R'"))
        Assert.Equal(4, Occurrences(page, "'O\\P'"))
        Assert.Equal(1, Occurrences(page, "'V\u00271'"))
        ' The raw values must not survive anywhere, including markup outside the script strings.
        Assert.DoesNotContain("P'\1", page)
        Assert.DoesNotContain("D'R", page)
    End Sub

    <Fact>
    Public Sub RequestValidationRefusesMarkupAndDoesNotEchoIt()
        ' ASP.NET request validation throws on markup in the query string, and WebClient turns the
        ' 500 response into a WebException that still carries the body.
        Dim refused As WebException = Assert.Throws(Of WebException)(Function() Fetch("EMR/AntenatalSummary.aspx?pt_no=<script>alert(1)</script>&DoCode=DR01"))
        Dim response As HttpWebResponse = CType(refused.Response, HttpWebResponse)
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Using reader As New IO.StreamReader(response.GetResponseStream())
            Dim body As String = reader.ReadToEnd()
            Assert.Contains("HttpRequestValidationException", body)
            Assert.DoesNotContain("<script>alert(1)", body)
        End Using
    End Sub

    <Fact>
    Public Sub SummaryHoldsDoctorAllergiesAndFindings()
        Dim summary As JObject = JObject.Parse(Fetch("AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&ptno=P1001&DoCode=DR01"))
        Assert.Equal("Dr. Anita Rao", summary("Doctor").ToString())
        ' The handler's ORDER BY allergy makes this order alphabetical.
        Assert.Equal({"Latex", "Penicillin"}, summary("Allergies").Values(Of String)())
        Dim newest As JToken = summary("Visits")(0)
        Assert.Equal("2026-10-13", newest("VisitDate").ToString())
        Assert.Equal("120/78", newest("BloodPressure").ToString())
    End Sub

    ' Visits of P1001 with DR01 newest first (103 is DR02's), narrowed by OPN_KEY or by a period
    ' whose both days count; a patient with no visits gets an empty summary.
    <Theory>
    <InlineData("ptno=P1001&DoCode=DR01", "104,102,101")>
    <InlineData("PT_NO=P1001&OPN_KEY=102&DoCode=DR01", "102")>
    <InlineData("ptno=P1001&fromdate=2026-08-04&todate=2026-10-13&DoCode=DR01", "104,102")>
    <InlineData("PTNO=P9999&DoCode=DR01", "")>
    Public Sub SummaryHoldsTheVisitsAsked(query As String, keys As String)
        ' Request lookups ignore case, so PTNO reaches the handler as ptno. A patient with no
        ' visits joins to an empty string.
        Dim summary As JObject = JObject.Parse(Fetch("AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&" & query))
        Assert.Equal(keys, String.Join(",", summary("Visits").Select(Function(visit) visit("OpnKey").ToString())))
    End Sub

    <Fact>
    Public Sub BrowserShowsTheSummary()
        ' A fresh profile directory keeps browser state from carrying over between runs.
        Dim profile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim start As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run" &
            " --disable-background-networking --disable-component-update --disable-sync --user-data-dir=" & profile &
            " --virtual-time-budget=10000 --dump-dom """ & Site & PagePath & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using browser As Process = Process.Start(start)
            ' Standard output is read to the end before WaitForExit, so a full pipe cannot stall
            ' the browser.
            Dim dom As String = browser.StandardOutput.ReadToEnd()
            browser.WaitForExit()
            Assert.Contains(">Dr. Anita Rao</span>", dom)
            Assert.Contains("<td>Iron and folic acid continued</td>", dom)
            Assert.Contains("Allergies : Latex, Penicillin", dom)
        End Using
    End Sub
End Class
