Imports Xunit

''' <summary>
''' The jobs of Questions/Question_Option.aspx, driven over HTTP on the site that start.sh serves.
''' </summary>
Public Class QuestionOptionTests
    Const Page As String = "Questions/Question_Option.aspx?QDDID="

    Private Shared Function OpenQuestion(name As String, ParamArray options As String()) As Browser
        Return Browser.SignedIn().Open(Page & Browser.NewQuestion(name, options))
    End Function

    <Fact>
    Public Sub SignInGateSendsStaffWithoutSessionToLogoutThenSignIn()
        Dim b = New Browser().Open(Page & "1")
        Assert.EndsWith("/stubs/Login.aspx", b.Url)
        Assert.EndsWith("/stubs/Login.aspx", Browser.SignedIn("0").Open(Page & "1").Url)
        b.Post("txtStaffID", "7", "btSignIn", "Sign in").Open(Page & "1")
        Assert.Contains("/Questions/Question_Option.aspx", b.Url)
        Assert.Equal("Question 1", b.Text("lbQDDName"))
    End Sub

    <Fact>
    Public Sub OpenShowsTheQuestionNameAndItsOptions()
        Dim b = OpenQuestion("เครื่องดื่ม", "ร้อน", "เย็น")
        Assert.Equal("เครื่องดื่ม", b.Text("lbQDDName"))
        Assert.Equal({"ร้อน", "เย็น"}, b.Options())
    End Sub

    <Fact>
    Public Sub QuestionWithoutOptionsOrWithoutANumberShowsNoResult()
        Dim b = OpenQuestion("Empty")
        Assert.Equal("Empty", b.Text("lbQDDName"))
        Assert.Contains("NO RESULT FOUND!", b.Html)
        b.Open(Page & "abc")
        Assert.Equal("", b.Text("lbQDDName"))
        Assert.Contains("NO RESULT FOUND!", b.Html)
    End Sub

    <Fact>
    Public Sub AddStoresTheNameAsTypedAndEmptiesTheBox()
        Dim b = OpenQuestion("Sugar", "None")
        Assert.Contains("RequiredFieldValidator1.controltovalidate = ""txtOptionName""", b.Html)
        b.Post("txtOptionName", "Tom's \ half", "btAddOption", "Add")
        Assert.Equal({"None", "Tom's \ half"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
    End Sub

    <Fact>
    Public Sub EighthOptionIsAddedAndNinthRefused()
        Dim b = OpenQuestion("Size", "1", "2", "3", "4", "5", "6", "7")
        b.Post("txtOptionName", "8", "btAddOption", "Add")
        Assert.Equal(8, b.Options().Count)
        Assert.DoesNotContain("alert(", b.Html)
        b.Post("txtOptionName", "9", "btAddOption", "Add")
        Assert.Contains("alert('อนุญาตให้สร้างรายการคำถามหน้าร้าน ได้ไม่เกิน 8 คำถาม')", b.Html)
        Assert.Equal(8, b.Options().Count)
    End Sub

    <Fact>
    Public Sub EditLoadsTheRowClickedAndUpdateSavesIt()
        Dim b = OpenQuestion("Ice", "Less", "More").Click("Result$ctl03$lnkEdit")
        Assert.Equal("More", b.Value("txtOptionName"))
        Assert.Null(b.Value("btAddOption"))
        Assert.NotNull(b.Value("btCancel"))
        b.Post("txtOptionName", "Extra", "btUpdateOption", "Save")
        Assert.Equal({"Less", "Extra"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.Null(b.Value("btUpdateOption"))
        Assert.NotNull(b.Value("btAddOption"))
    End Sub

    <Fact>
    Public Sub CancelReturnsToAddingAndChangesNothing()
        Dim b = OpenQuestion("Milk", "Whole").Click("Result$ctl02$lnkEdit")
        b.Post("txtOptionName", "Oat", "btCancel", "Cancel")
        Assert.Equal({"Whole"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.NotNull(b.Value("btAddOption"))
        Assert.Null(b.Value("btCancel"))
    End Sub

    <Fact>
    Public Sub DeleteAsksNamingTheOptionThenDeletesTheRowClickedAndReturnsToAdding()
        Dim b = OpenQuestion("Cup", "Small", "Large")
        Assert.Contains("return confirm('คุณต้องการลบคำถาม  : Large ใช้หรือไม่')", b.Value("Result_ctl03_lnkDelete_1", "onclick"))
        b.Click("Result$ctl02$lnkEdit").Click("Result$ctl03$lnkDelete")
        Assert.Equal({"Small"}, b.Options())
        Assert.Equal("", b.Value("txtOptionName"))
        Assert.NotNull(b.Value("btAddOption"))
    End Sub

    <Fact>
    Public Sub ErrorsOfAddAndUpdateShowAsPlainTextInErrMsg()
        Dim tooLong = New String("x"c, 101)
        Dim b = OpenQuestion("Long", "Short").Post("txtOptionName", tooLong, "btAddOption", "Add")
        Assert.Contains("Data too long for column &#39;OptionName&#39;", b.Html)
        b.Click("Result$ctl02$lnkEdit").Post("txtOptionName", tooLong, "btUpdateOption", "Save")
        Assert.Contains("Data too long for column &#39;OptionName&#39;", b.Html)
        Assert.Equal({"Short"}, b.Options())
    End Sub
End Class
