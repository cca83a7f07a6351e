Imports Xunit

' What Questions/Question_Option.aspx does, tried over HTTP on the site that start.sh serves.
Public Class QuestionOptionTests
    ''' <summary>
    ''' Each test appends a QDDID to this: a fresh id from NewQuestion, "1", or "abc".
    ''' </summary>
    Const Page = "Questions/Question_Option.aspx?QDDID="

    ''' <summary>
    ''' Inserts the question and options straight into the database, then signs in as staff 7 and
    ''' opens the page on the new id, so no test sees another test's options.
    ''' </summary>
    Private Shared Function OpenQuestion(name As String, ParamArray options As String()) As Browser
        Return Browser.SignedIn().Open(Page & Browser.NewQuestion(name, options))
    End Function

    <Fact>
    Public Sub SignInGateSendsStaffWithoutSessionToLogoutThenSignIn()
        ' With no session the page redirects, and HttpClient follows the redirects, so the final
        ' Url is the sign-in page; staff "0" is turned away the same way.
        Dim b = New Browser().Open(Page & "1")
        Assert.EndsWith("/stubs/Login.aspx", b.Url)
        Assert.EndsWith("/stubs/Login.aspx", Browser.SignedIn("0").Open(Page & "1").Url)
        ' The same Browser keeps its cookies, so signing in on it lets the next Open reach the
        ' page; question 1 must exist in the database named "Question 1".
        b.Post("txtStaffID", "7", "btSignIn", "Sign in").Open(Page & "1")
        Assert.Contains("<span id=""lbQDDName"">Question 1</span>", b.Html)
    End Sub

    <Fact>
    Public Sub OpenShowsTheQuestionNameAndItsOptions()
        Dim b = OpenQuestion("ชา", "ร้อน", "เย็น")
        Assert.Contains("<span id=""lbQDDName"">ชา</span>", b.Html)
        ' Options returns every td cell's text in page order, so this expects the two rows in the
        ' order they were inserted.
        Assert.Equal({"ร้อน", "เย็น"}, b.Options())
    End Sub

    <Fact>
    Public Sub QuestionWithoutOptionsOrWithoutANumberShowsNoResult()
        Dim b = OpenQuestion("Empty")
        Assert.Contains("<span id=""lbQDDName"">Empty</span>", b.Html)
        Assert.Contains("NO RESULT FOUND!", b.Html)
        ' A non-numeric QDDID gives an empty name and no rows.
        b.Open(Page & "abc")
        Assert.Contains("<span id=""lbQDDName""></span>", b.Html)
        Assert.Contains("NO RESULT FOUND!", b.Html)
    End Sub

    <Fact>
    Public Sub AddStoresTheNameAsTypedAndEmptiesTheBox()
        Dim b = OpenQuestion("Sugar", "None")
        ' Post sends no script, so the posts below skip this client-side check.
        Assert.Contains("RequiredFieldValidator1.controltovalidate = ""txtOptionName""", b.Html)
        ' An apostrophe and a backslash check that the name is stored exactly as typed.
        b.Post("txtOptionName", "Tom's \ half", "btAddOption", "Add")
        Assert.Equal({"None", "Tom's \ half"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
    End Sub

    <Fact>
    Public Sub EighthOptionIsAddedAndNinthRefused()
        ' Seven stored options plus this one make eight, which is still accepted without an alert.
        Dim b = OpenQuestion("Size", "1", "2", "3", "4", "5", "6", "7").Post("txtOptionName", "8", "btAddOption", "Add")
        Assert.Equal(8, b.Options().Length)
        Assert.DoesNotContain("alert(", b.Html)
        b.Post("txtOptionName", "9", "btAddOption", "Add")
        Assert.Contains("alert('", b.Html)
        Assert.Equal(8, b.Options().Length)
    End Sub

    <Fact>
    Public Sub EditLoadsTheRowClickedUpdateSavesItAndCancelChangesNothing()
        ' ctl03 is the second row, so editing loads "More" and hides the Add button.
        Dim b = OpenQuestion("Ice", "Less", "More").Click("Result$ctl03$lnkEdit")
        Assert.Equal("More", b.Value("txtOptionName"))
        Assert.Null(b.Value("btAddOption"))
        b.Post("txtOptionName", "Extra", "btUpdateOption", "Save")
        Assert.Equal({"Less", "Extra"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.Null(b.Value("btUpdateOption"))
        ' Cancel discards the typed "None" and returns the form to adding.
        b.Click("Result$ctl02$lnkEdit").Post("txtOptionName", "None", "btCancel", "Cancel")
        Assert.Equal({"Less", "Extra"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.Null(b.Value("btCancel"))
    End Sub

    <Fact>
    Public Sub DeleteAsksNamingTheOptionThenDeletesTheRowClickedAndReturnsToAdding()
        Dim b = OpenQuestion("Cup", "Small", "Large")
        Assert.Contains(" : Large ", b.Value("Result_ctl03_lnkDelete_1", "onclick"))
        ' Row 1 is in edit mode, yet Delete on row 2 removes row 2, the row clicked.
        b.Click("Result$ctl02$lnkEdit").Click("Result$ctl03$lnkDelete")
        Assert.Equal({"Small"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.NotNull(b.Value("btAddOption"))
    End Sub

    <Fact>
    Public Sub ErrorsOfAddAndUpdateShowAsPlainTextInErrMsg()
        ' 101 characters must be rejected by the database's OptionName column, and the message
        ' shows HTML-encoded.
        Dim tooLong = New String("x"c, 101)
        Dim b = OpenQuestion("Long", "Short").Post("txtOptionName", tooLong, "btAddOption", "Add")
        Assert.Contains("Data too long for column &#39;OptionName&#39;", b.Html)
        b.Click("Result$ctl02$lnkEdit").Post("txtOptionName", tooLong, "btUpdateOption", "Save")
        Assert.Contains("Data too long for column &#39;OptionName&#39;", b.Html)
        Assert.Equal({"Short"}, b.Options())
    End Sub
End Class
