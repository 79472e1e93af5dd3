''' <summary>
''' These drive the medicine request status page over HTTP as a browser does, against the page that
''' tests/run serves with tests/data.sql loaded.
''' </summary>
Public Class PageTests
    Private Shared ReadOnly PageUrl As String =
        If(Environment.GetEnvironmentVariable("PAGE_URL"), "http://127.0.0.1:8080/NS_MedicineRequestStatus.aspx")
    Private ReadOnly oClient As New HttpClient
    Private sUrl As String

    <Fact>
    Public Sub FirstVisitSignsInAndShowsTwoDays()
        Dim sHtml As String = Fetch(PageUrl)
        Assert.Contains("/stubs/Login.aspx?ReturnUrl=", sUrl)
        sHtml = PostBack(sHtml, "btnLogin", "txtUserID=nurse1")
        Assert.Equal(PageUrl, sUrl)
        Assert.Equal(Day(-2), Fields(sHtml)("txtDateFrom"))
        Assert.Equal(Day(0), Fields(sHtml)("txtDateTo"))
    End Sub

    <Fact>
    Public Sub SearchNarrowsByEachFilterAndShowsAdjacentBatchesOnce()
        Dim sHtml As String = SignIn("")
        Assert.Equal("1,2", Rows(PostBack(sHtml, "btnSearch")))
        Assert.Equal("1", Rows(PostBack(sHtml, "btnSearch", "txtPatientID=123")))
        ' The name is searched twice, the second time as the first left it on screen.
        Assert.Equal("1", Rows(PostBack(PostBack(sHtml, "btnSearch", "txtPatientName=o'brien"), "btnSearch")))
        Assert.Equal("2", Rows(PostBack(sHtml, "btnSearch", "hdnNursingStation=NS2")))
        Assert.Equal("1", Rows(PostBack(sHtml, "btnSearch", "hdnUser=U1")))
        Assert.Equal("1", Rows(PostBack(sHtml, "btnSearch", "cmbStatus=1")))
        Assert.Equal("1,2,3", Rows(PostBack(sHtml, "btnSearch", "rdoSearchType=Requested")))
        Assert.Equal("4", Rows(PostBack(sHtml, "btnSearch", "txtDateFrom=" & Day(-10), "txtDateTo=" & Day(-10))))
    End Sub

    <Fact>
    Public Sub PatientNumberLocksTheFieldAndSearchesAllDates()
        Dim sHtml As String = SignIn("?PT_NO=123")
        Assert.Equal("PT00000123", Fields(sHtml)("txtPatientID"))
        Assert.Contains("$('#txtPatientID').attr('disabled','disabled');", sHtml)
        Assert.Equal("1,4", Rows(sHtml))
    End Sub

    <Fact>
    Public Sub ClearRestoresDefaultsAndSearchesOnlyForOnePatient()
        Dim oCleared = Fields(PostBack(SignIn(""), "btnClear", "txtPatientID=123", "cmbStatus=1", "rdoSearchType=Requested",
                                       "txtDateFrom=01/01/2026", "txtDateTo=02/01/2026"))
        Assert.Equal("|2|Billed|" & Day(-2) & "|" & Day(0),
                     String.Join("|", oCleared("txtPatientID"), oCleared("cmbStatus"), oCleared("rdoSearchType"),
                                 oCleared("txtDateFrom"), oCleared("txtDateTo")))
        Assert.Equal("", Rows(PostBack(Fetch(PageUrl), "btnClear")))
        Assert.Equal("1", Rows(PostBack(Fetch(PageUrl & "?PT_NO=123"), "btnClear")))
    End Sub

    <Fact>
    Public Sub FromReportShowsPendingWhateverTheStatus()
        Dim sHtml As String = SignIn("?From=RPT")
        Assert.Equal("1", Rows(PostBack(sHtml, "btnSearch", "cmbStatus=2")))
        Assert.Equal("1", Rows(PostBack(sHtml, "btnSearch", "txtPatientName=o'brien")))
    End Sub

    <Fact>
    Public Sub SearchShowsDateErrorsAndNoResults()
        Dim sHtml As String = SignIn("")
        Assert.Contains("ShowError('Error','Invalid From Date');", PostBack(sHtml, "btnSearch", "txtDateFrom=31/02/2026"))
        Assert.Contains("ShowError('Error','Invalid To Date');", PostBack(sHtml, "btnSearch", "txtDateTo=2026-12-01"))
        Assert.Contains("ShowError('Error','From Date should be less than or equal to To Date');",
                        PostBack(sHtml, "btnSearch", "txtDateFrom=" & Day(0), "txtDateTo=" & Day(-1)))
        Dim sEmpty As String = PostBack(sHtml, "btnSearch", "txtPatientID=999")
        Assert.Contains(">No Results Found...</div>", sEmpty)
        Assert.Contains("$(document).ready(function() {   $('#DivNoData').css('display','block');});", sEmpty)
    End Sub

    Private Shared Function Day(ByVal Offset As Integer) As String
        Return Date.Today.AddDays(Offset).ToString("dd'/'MM'/'yyyy")
    End Function

    ''' <summary>
    ''' This signs in through the sign-in stand-in on the way to the page and returns the page.
    ''' </summary>
    Private Function SignIn(ByVal Query As String) As String
        Return PostBack(Fetch(PageUrl & Query), "btnLogin", "txtUserID=nurse1")
    End Function

    ''' <summary>
    ''' This GETs the address, or POSTs the form to it, follows redirects and keeps where it landed.
    ''' </summary>
    Private Function Fetch(ByVal Url As String, Optional ByVal oForm As Dictionary(Of String, String) = Nothing) As String
        Dim oResponse As HttpResponseMessage =
            If(oForm Is Nothing, oClient.GetAsync(Url), oClient.PostAsync(Url, New FormUrlEncodedContent(oForm))).Result
        sUrl = oResponse.RequestMessage.RequestUri.ToString
        Return oResponse.Content.ReadAsStringAsync.Result
    End Function

    ''' <summary>
    ''' This posts the form back as a browser does when the target is clicked, with the changes given
    ''' as name=value.
    ''' </summary>
    Private Function PostBack(ByVal Html As String, ByVal Target As String, ByVal ParamArray Changes() As String) As String
        Dim oForm As Dictionary(Of String, String) = Fields(Html)
        oForm("__EVENTTARGET") = Target
        For Each sChange As String In Changes
            oForm(sChange.Split("="c)(0)) = sChange.Substring(sChange.IndexOf("="c) + 1)
        Next
        Return Fetch(sUrl, oForm)
    End Function

    ''' <summary>
    ''' This reads the form's fields as a browser would post them: inputs, checked radios and the
    ''' selected options.
    ''' </summary>
    Private Shared Function Fields(ByVal Html As String) As Dictionary(Of String, String)
        Dim oFields As New Dictionary(Of String, String)
        For Each oInput As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim oAttributes = Regex.Matches(oInput.Value, "(\w+)=""([^""]*)""").ToDictionary(
                Function(m) m.Groups(1).Value, Function(m) Net.WebUtility.HtmlDecode(m.Groups(2).Value))
            If oAttributes("type") <> "radio" OrElse oAttributes.ContainsKey("checked") Then
                oFields(oAttributes("name")) = If(oAttributes.GetValueOrDefault("value"), "")
            End If
        Next
        For Each oSelect As Match In Regex.Matches(Html, "<select name=""(\w+)""[\s\S]*?<option selected=""selected"" value=""([^""]*)""")
            oFields(oSelect.Groups(1).Value) = oSelect.Groups(2).Value
        Next
        Return oFields
    End Function

    ''' <summary>
    ''' This lists the request numbers of the result rows, in order.
    ''' </summary>
    Private Shared Function Rows(ByVal Html As String) As String
        Return String.Join(",", Regex.Matches(Html, "<tr class=""res""><td>(\d+)</td>").Select(Function(m) m.Groups(1).Value))
    End Function
End Class
