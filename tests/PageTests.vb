Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Drives the page as the site serves it (./start.sh test), on the data of tests/data.sql.
Public Class PageTests
    Const Page = "DocSurgeryFav.aspx"
    Private ReadOnly client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    ''' <summary>
    ''' Holds what a browser would post next. It is cleared and rebuilt from each response, and
    ''' xUnit starts each test with a new instance.
    ''' </summary>
    Private ReadOnly form As New Dictionary(Of String, String)
    Private html, rows As String

    ' Gets url, or posts to it the form of the last page with the given name/value changes (Nothing drops a field);
    ' keeps what a browser would post from the page that comes back, and its grid's rows as "S1* S2" (* marked).
    Private Sub Send(url As String, ParamArray changes() As String)
        ' changes come in name/value pairs, so an odd count indexes past the end.
        For i = 0 To changes.Length - 1 Step 2
            If changes(i + 1) Is Nothing Then form.Remove(changes(i)) Else form(changes(i)) = changes(i + 1)
        Next
        ' A call with no changes is a GET. Any change makes it a POST of the kept form.
        html = If(changes.Length = 0, client.GetAsync(url), client.PostAsync(url, New FormUrlEncodedContent(form))).Result.Content.ReadAsStringAsync().Result
        form.Clear()
        For Each input As Match In Regex.Matches(html, "<input[^>]*>")
            Dim attributes = Regex.Matches(input.Value, "(\w+)=""([^""]*)""").Cast(Of Match).ToDictionary(Function(a) a.Groups(1).Value, Function(a) WebUtility.HtmlDecode(a.Groups(2).Value))
            Dim type = attributes("type"), value As String = Nothing
            ' Like a browser, a checked checkbox posts "on" and an unchecked one posts nothing.
            ' Inputs without a value attribute are skipped.
            If type = "checkbox" Then value = If(attributes.ContainsKey("checked"), "on", Nothing) Else attributes.TryGetValue("value", value)
            ' Buttons are left out, so a click is posted only when a test names it in changes, for
            ' example "btnSearch", "Search".
            If value IsNot Nothing AndAlso type <> "submit" AndAlso type <> "button" Then form(attributes("name")) = value
        Next
        ' Each grid row's hidden code is listed, with a * when that row's chkMark is in the form.
        ' For example, S1 with its box checked gives "S1*".
        rows = String.Join(" ", From name In form.Keys Where name.EndsWith("$hidSurgeryCode") Select form(name) & If(form.ContainsKey(name.Replace("hidSurgeryCode", "chkMark")), "*", ""))
    End Sub

    <Fact>
    Public Sub OpeningShowsTheDoctorsNameInProperCase()
        Send("SignIn.axd?DoCode=D1&HoCode=H1")
        Assert.Equal("John Smith", form("txtDoctor"))
        Assert.Equal("D1", form("hidDoctor"))
    End Sub

    <Fact>
    Public Sub SearchListsTheHospitalsSurgeriesHoldingTheTextWithFavouritesMarked()
        Send("SignIn.axd?DoCode=D1&HoCode=H1")
        Send(Page, "txtSurgery", "ectomy", "btnSearch", "Search")
        Assert.Equal("S1* S2", rows)
    End Sub

    <Fact>
    Public Sub ViewFavouritesListsOnlyTheDoctorsFavourites()
        Send("SignIn.axd?DoCode=D1&HoCode=H1")
        ' Posting __EVENTTARGET imitates the __doPostBack call that an ASP.NET link button makes.
        Send(Page, "__EVENTTARGET", "btnViewFavourites")
        Assert.Equal("S1* S3*", rows)
    End Sub

    <Fact>
    Public Sub SaveStoresEachRowsMark()
        Send("SignIn.axd?DoCode=D2&HoCode=H1")
        Send(Page, "__EVENTTARGET", "btSave")
        Assert.Contains("ShowError('Warning','Nothing to Save')", html)
        Send(Page, "txtSurgery", "ectomy", "btnSearch", "Search")
        ' ctl02 and ctl03 are the first and second grid rows, so S1 is marked and S2 unmarked.
        Send(Page, "__EVENTTARGET", "btSave", "grdSurgery$ctl02$chkMark", "on", "grdSurgery$ctl03$chkMark", Nothing)
        Assert.Contains("ShowSuccess()", html)
        Assert.Equal("S1* S2", rows)
        Send(Page, "__EVENTTARGET", "btnViewFavourites")
        Send(Page, "__EVENTTARGET", "btSave")
        ' After viewing favourites, saving unchanged rows leaves only S1 marked.
        Assert.Equal("S1*", rows)
    End Sub

    <Fact>
    Public Sub PagingKeepsTheMarksOfThePageLeft()
        Send("SignIn.axd?DoCode=D3&HoCode=H1")
        Send(Page, "hidHeight", "2", "btnSearch", "Search")
        ' S1's box on page 1 is checked in the same post that moves to page 2. The return to page
        ' 1 then shows the mark was kept.
        Send(Page, "__EVENTTARGET", "grdSurgery", "__EVENTARGUMENT", "Page$2", "grdSurgery$ctl02$chkMark", "on")
        Assert.Equal("S3 S4", rows)
        Send(Page, "__EVENTTARGET", "grdSurgery", "__EVENTARGUMENT", "Page$1")
        Assert.Equal("S1* S2", rows)
    End Sub

    <Fact>
    Public Sub CancelClearsThePageAndASearchAfterItAsksForADoctor()
        Send("SignIn.axd?DoCode=D1&HoCode=H1")
        Send(Page, "txtSurgery", "ectomy", "btnSearch", "Search")
        Send(Page, "__EVENTTARGET", "btnCancel")
        ' The joined text is empty only if all four values are empty.
        Assert.Equal("", form("txtDoctor") & form("hidDoctor") & form("txtSurgery") & rows)
        Send(Page, "btnSearch", "Search")
        Assert.Contains("ShowError('Warning','Select a doctor')", html)
    End Sub

    <Fact>
    Public Sub AFailureIsWrittenToTheLogFile()
        ' From the test's bin folder, four levels up reaches src, where AddToLogFile writes
        ' App_Data/error.log.
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/error.log")
        ' Only text written after this length is searched, so older failures cannot pass the test.
        Dim length = If(File.Exists(log), New FileInfo(log).Length, 0)
        Send("SignIn.axd?DoCode=NOBODY&HoCode=H1")
        Assert.Contains("Method : Page_Load", File.ReadAllText(log).Substring(length))
    End Sub
End Class
