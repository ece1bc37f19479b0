Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI
Imports Xunit

''' <summary>The page's script at work in Debian's headless Chromium.</summary>
Public Class BrowserTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own signed-in browser,
    ''' which Dispose quits.
    ''' </summary>
    Private ReadOnly browser As ChromeDriver

    Public Sub New()
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        ' Headless Chromium with background fetching, updates and sync turned off, so the tests
        ' run without a display.
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync")
        browser = New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
        ' Signing in through the form leaves UserCode U1 and HoCode H1 in the session that the
        ' browser's cookie keeps, so later page loads pass the session check.
        browser.Navigate().GoToUrl(Visitor.BaseUrl & "/SignIn.aspx")
        browser.FindElement(By.Name("UserCode")).SendKeys("U1")
        browser.FindElement(By.Name("HoCode")).SendKeys("H1")
        browser.FindElement(By.CssSelector("input[type=submit]")).Click()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        browser.Quit()
    End Sub

    Private Function Open(visit As String, patient As String) As WebDriverWait
        ' VisitDate goes in as dd/MM/yyyy.
        browser.Navigate().GoToUrl(Visitor.BaseUrl & "/EMR/SpectaclePrescription.aspx?OPIP=OP&VisitNo=" & visit & "&pt_no=" & patient & "&DoCode=D1&VisitDate=14/12/2026")
        Return New WebDriverWait(browser, TimeSpan.FromSeconds(20))
    End Function

    <Fact>
    Public Sub TypedValuesReachTheRecordAndPrintOpensThePreview()
        Dim visit = NewKey("V"), patient = NewKey("P")
        Dim wait = Open(visit, patient)
        browser.FindElement(By.CssSelector("#ddlsphDVR option[value='+']")).Click()
        browser.FindElement(By.Id("txtsphDVR")).SendKeys("1.50")
        ' The page's script filters typing: "9a0" must end as "90" and "6x3.5." as "63.5", with
        ' letters and the second dot dropped, and any change sets hdnChanged to Y.
        browser.FindElement(By.Id("txtaxisDVR")).SendKeys("9a0")
        browser.FindElement(By.Id("txtipd")).SendKeys("6x3.5.")
        Assert.Equal("90", browser.FindElement(By.Id("txtaxisDVR")).GetAttribute("value"))
        Assert.Equal("63.5", browser.FindElement(By.Id("txtipd")).GetAttribute("value"))
        Assert.Equal("Y", browser.FindElement(By.Id("hdnChanged")).GetAttribute("value"))
        browser.FindElement(By.Id("btSave")).Click()
        wait.Until(Function(d) d.FindElements(By.CssSelector(".ui-dialog")).Count > 0)
        Assert.Contains("Saved Successfully", browser.FindElement(By.CssSelector(".ui-dialog")).Text)

        ' The stored sphere joins the sign list and the box: "+" and "1.50" give "+1.50".
        Dim row = Query("SELECT eec_dvrsph, een_dvraxis, eec_ipd FROM eye_record WHERE vsc_slno = @p0", visit).Rows(0)
        Assert.Equal({"+1.50", "90", "63.5"}, row.ItemArray)
        Open(visit, patient)
        ' After reloading, the box shows the value without its sign.
        Assert.Equal("1.50", browser.FindElement(By.Id("txtsphDVR")).GetAttribute("value"))
        browser.FindElement(By.Id("btnPrint")).Click()
        ' Print opens the preview in a second window, which the test switches to before reading
        ' it.
        wait.Until(Function(d) d.WindowHandles.Count = 2)
        browser.SwitchTo().Window(browser.WindowHandles(1))
        Assert.Contains("/EMR/PrintPreview.aspx?Page=SpectaclePrescription&type=&Pt_No=" & patient & "&VisitNo=" & visit, browser.Url)
        Assert.Contains("+1.50", browser.FindElement(By.TagName("body")).Text)
    End Sub

    <Fact>
    Public Sub BilledPrescriptionIsNotSaved()
        Dim visit = NewKey("V"), patient = NewKey("P")
        ' A record of status B counts as billed; the page must refuse the change and leave "+1.00"
        ' stored.
        Query("INSERT INTO eye_record (pt_no, do_code, vsc_slno, eec_status, eec_dvrsph) VALUES (@p0, 'D1', @p1, 'B', '+1.00')", patient, visit)
        Dim wait = Open(visit, patient)
        Assert.Equal("1.00", browser.FindElement(By.Id("txtsphDVR")).GetAttribute("value"))
        ' Clear empties the box first, since SendKeys appends to the text already there.
        browser.FindElement(By.Id("txtsphDVR")).Clear()
        browser.FindElement(By.Id("txtsphDVR")).SendKeys("3.00")
        browser.FindElement(By.Id("btSave")).Click()
        wait.Until(Function(d) d.FindElements(By.CssSelector(".ui-dialog")).Count > 0)
        Assert.Contains("cannot be changed", browser.FindElement(By.CssSelector(".ui-dialog")).Text)
        Assert.Equal("+1.00", Query("SELECT eec_dvrsph FROM eye_record WHERE vsc_slno = @p0", visit).Rows(0)(0))
    End Sub
End Class
