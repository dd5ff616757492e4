' Drives the served page in headless chromium as a user would; test.sh serves it with seed.sql's data.
Public Class PaymentHistoryTests
    Implements IDisposable

    ''' <summary>
    ''' SITE_URL comes from the environment. Tests compare Driver.Url with this exact string, query
    ''' included, after sign-in.
    ''' </summary>
    Private ReadOnly Page As String = Environment.GetEnvironmentVariable("SITE_URL") & "/PP/PaymentHistory.aspx?Mode=MobileApp"
    Private ReadOnly Driver As ChromeDriver

    Public Sub New()
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking", "--disable-component-update", "--disable-sync", "--no-first-run")
        Driver = New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin"), options)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance of this class for each test and disposes it afterwards, so
        ' every test gets its own browser, and Quit ends it.
        Driver.Quit()
    End Sub

    ' Opens the page, signs in through the sign-in stand-in and comes back to it.
    Private Sub SignIn(ByVal userCode As String)
        ' Removing cookies drops the session, so the next visit meets the session check again;
        ' this is how a test switches to a second user.
        Driver.Manage().Cookies.DeleteAllCookies()
        Driver.Navigate().GoToUrl(Page)
        Submit(userCode)
    End Sub

    Private Sub Submit(ByVal userCode As String)
        Driver.FindElement(By.Id("txtUserCode")).SendKeys(userCode)
        ' Signing in is a full navigation, so the whole html element is the one that gets
        ' replaced.
        Await("html", Sub() Driver.FindElement(By.Id("btnSignIn")).Click())
    End Sub

    ' The transaction ids of the cards shown, in their order.
    Private Function Cards() As String()
        Return Driver.FindElements(By.CssSelector(".ViewCard")).Select(Function(c) c.GetAttribute("data-prckey")).ToArray()
    End Function

    Private Function Options(ByVal list As String) As String()
        Return New SelectElement(Driver.FindElement(By.Id(list))).Options.Select(Function(o) o.Text).ToArray()
    End Function

    ' Does what changes the page and waits until the element that it replaces is gone.
    Private Sub Await(ByVal replaced As String, ByVal action As Action)
        ' The element is captured before the action; once the page replaces it, this reference
        ' goes stale.
        Dim old As IWebElement = Driver.FindElement(By.CssSelector(replaced))
        action()
        Call New WebDriverWait(Driver, TimeSpan.FromSeconds(30)).Until(Function(d)
                                                                           Try
                                                                               ' A live element has a non-empty tag name, so this
                                                                               ' stays false until reading it throws the
                                                                               ' stale-reference exception. After 30 seconds the
                                                                               ' wait times out and the test fails.
                                                                               Return old.TagName = ""
                                                                           Catch ex As StaleElementReferenceException
                                                                               Return True
                                                                           End Try
                                                                       End Function)
    End Sub

    ' Picks a filter's option and waits until the async postback has replaced the cards.
    Private Sub Choose(ByVal list As String, ByVal text As String)
        ' The async postback re-renders the card container, so its old instance going stale marks
        ' the update as done.
        Await(".CardContainer", Sub() Call New SelectElement(Driver.FindElement(By.Id(list))).SelectByText(text))
    End Sub

    <Fact>
    Public Sub SessionCheckSendsToSignInAndBack()
        Driver.Navigate().GoToUrl(Page)
        Assert.Contains("/stubs/SignIn.aspx?ReturnUrl=", Driver.Url)
        ' An empty code keeps the browser on the sign-in page and shows a message instead of
        ' returning.
        Submit("")
        Assert.Contains("/stubs/SignIn.aspx", Driver.Url)
        Assert.Equal("Enter a portal user code.", Driver.FindElement(By.Id("lblMessage")).Text)
        Submit("U1")
        Assert.Equal(Page, Driver.Url)
        Assert.NotEmpty(Cards())
    End Sub

    <Fact>
    Public Sub PaymentHistoryShowsTheUsersPaymentsOfTheLastYear()
        SignIn("U1")
        Assert.Equal({"T1", "T2", "T3"}, Cards())
        Dim values As String() = Driver.FindElements(By.CssSelector(".ViewCard .ItemValue")).Select(Function(v) v.Text).ToArray()
        ' The test expects the first card's date, its second value, to be today's UTC date.
        Assert.Matches("^" & Date.UtcNow.ToString("dd/MM/yyyy") & " \d\d:\d\d:\d\d [AP]M$", values(1))
        ' Take(8) keeps indices 0 to 7; dropping index 1, the date, leaves the seven fields
        ' compared.
        Assert.Equal({"T1", "General Bill", "B101", "P1", "Asha Nair", "1500.50", "Success"}, values.Take(8).Where(Function(v, i) i <> 1))
        ' With eight values per card, the second card's type, amount and status sit at 8+2, 8+6
        ' and 8+7.
        Assert.Equal({"Pharmacy Bill", "250.00", "Failed"}, {values(10), values(14), values(15)})
        Assert.Empty(Driver.FindElements(By.Id("divNoData")))
        SignIn("U3")
        Assert.Empty(Cards())
        Assert.Equal("No payment history !", Driver.FindElement(By.Id("divNoData")).Text)
    End Sub

    <Fact>
    Public Sub StatusFilterShowsFailedOrSuccessfulPayments()
        SignIn("U1")
        Assert.Equal({"All", "Success", "Failed"}, Options("cmbStatus"))
        Choose("cmbStatus", "Failed")
        Assert.Equal({"T2"}, Cards())
        Choose("cmbStatus", "Success")
        Assert.Equal({"T1", "T3"}, Cards())
    End Sub

    <Fact>
    Public Sub PatientFilterListsActiveLinkedPatients()
        SignIn("U1")
        Assert.Equal({"All", "Asha Nair", "Ravi Nair"}, Options("cmbPatient"))
        Choose("cmbPatient", "Ravi Nair")
        Assert.Equal({"T2"}, Cards())
        SignIn("U2")
        ' U2 has no patient options, yet the next line expects that user's payment still to be
        ' shown.
        Assert.Empty(Options("cmbPatient"))
        Assert.Equal({"T6"}, Cards())
    End Sub

    <Fact>
    Public Sub HospitalFilterListsActiveHospitalsAndHidesWhenOnlyOne()
        SignIn("U1")
        Assert.Equal({"City Hospital", "Lake Hospital"}, Options("cmbHospital"))
        ' The first hospital listed is selected when the page loads.
        Assert.Equal("City Hospital", New SelectElement(Driver.FindElement(By.Id("cmbHospital"))).SelectedOption.Text)
        Choose("cmbHospital", "Lake Hospital")
        Assert.Equal({"T4"}, Cards())
        ' The sqlite3 command line writes straight to the site's database file, so the server sees
        ' the change on its next load.
        Dim sqlite As Action(Of String) = Sub(sql) Diagnostics.Process.Start("sqlite3", {Environment.GetEnvironmentVariable("SITE_DB"), sql}).WaitForExit()
        sqlite("UPDATE MultiHospital SET Active = 'N' WHERE MH_Code = 'H2'")
        Try
            Driver.Navigate().GoToUrl(Page)
            Assert.False(Driver.FindElement(By.Id("divHospital")).Displayed)
        Finally
            sqlite("UPDATE MultiHospital SET Active = 'Y' WHERE MH_Code = 'H2'")
        End Try
    End Sub

    <Fact>
    Public Sub ViewDetailsShowsTheCardsPayment()
        SignIn("U1")
        ' Index 1 is the second card's button.
        Driver.FindElements(By.CssSelector(".btnPay"))(1).Click()
        Assert.Contains("Bank Transaction Id TXN2", Driver.FindElement(By.CssSelector(".ui-dialog")).Text)
        ' The dialog is closed so it cannot cover the status list during the next step.
        Driver.FindElement(By.CssSelector(".ui-dialog-titlebar-close")).Click()
        Choose("cmbStatus", "Success")
        ' After the Success filter, the second card is a different payment, which the expected
        ' transaction id confirms.
        Driver.FindElements(By.CssSelector(".btnPay"))(1).Click()
        Assert.Contains("Bank Transaction Id TXN3", Driver.FindElement(By.CssSelector(".ui-dialog")).Text)
    End Sub

End Class
