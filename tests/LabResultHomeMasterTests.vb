' Drives the running site (bash site.sh start) as a user does; each test starts from the schema and data in src/App_Data.
Public Class LabResultHomeMasterTests
    ''' <summary>
    ''' Every request path in these tests is appended to this base address.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' The path climbs four directories from the test binaries to reach the site's App_Data.
    ''' </summary>
    Private Shared ReadOnly AppData As String = Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/")

    Public Sub New()
        ' xUnit creates a new instance for each test, so the public schema is dropped and reloaded
        ' from schema.sql and data.sql before every test. Changes made by one test never reach the
        ' next.
        Sql("DROP SCHEMA public CASCADE; CREATE SCHEMA public;" & File.ReadAllText(AppData & "schema.sql") & File.ReadAllText(AppData & "data.sql"))
    End Sub

    Private Shared Sub Sql(ByVal text As String, ByVal ParamArray args() As Object)
        ' Values bind as p0, p1 and so on, matching Db.Table. The command text may hold several
        ' statements, as the constructor's reset does.
        Using con As New NpgsqlConnection("Host=127.0.0.1;Database=cas;Username=cas;Password=cas"), cmd As New NpgsqlCommand(text, con)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("p" & i, args(i))
            Next
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Signs in as U001 through the sign-in stand-in and returns the dashboard it lands on.
    Private Shared Function Dashboard() As String
        Using client As New HttpClient()
            ' A new client has its own cookie container, so each call starts a fresh session. The
            ' session cookie set during sign-in is carried on the followed redirect, and the
            ' returned page is the dashboard.
            Return client.GetStringAsync(Site & "stubs/Login.aspx?UserCode=U001").Result
        End Using
    End Function

    Private Shared Function Value(ByVal page As String, ByVal id As String) As String
        ' Matches an element whose id has the ctl00_ master-page prefix and whose value attribute
        ' follows it in the same tag. For example, id="ctl00_hdnDocCode" value="D001" gives
        ' "D001". No match gives "".
        Return Regex.Match(page, "id=""ctl00_" & id & """[^>]*value=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Text(ByVal page As String, ByVal id As String) As String
        ' Returns the text right after the opening tag, up to the first "<". Nested markup or no
        ' match gives "".
        Return Regex.Match(page, "id=""ctl00_" & id & """>([^<]*)<").Groups(1).Value
    End Function

    ' Asserts that the parts stand in the page in this order.
    Private Shared Sub InOrder(ByVal page As String, ByVal ParamArray parts() As String)
        Dim at As Integer = 0
        For Each part As String In parts
            ' Each search starts where the previous part was found. IndexOf returns -1 for a
            ' missing or earlier part, which fails the assertion.
            at = page.IndexOf(part, at)
            Assert.True(at >= 0, "missing or out of order: " & part)
        Next
    End Sub

    <Fact>
    Public Sub DashboardWithNoSessionRedirectsToSignIn()
        ' Redirects are not followed, so the 302 response itself can be inspected.
        Using client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            Dim response As HttpResponseMessage = client.GetAsync(Site & "LabResult/LabDashBoard.aspx").Result
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
            Assert.EndsWith("/stubs/Login.aspx", response.Headers.Location.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub CounterErrorShowsOnlyWhenNoCounterBelongsToTheDefaultOutlet()
        Const errorScript As String = "ShowError('Error','Failed to load counter against default lab outlet')"
        Assert.DoesNotContain(errorScript, Dashboard())
        ' Moving every counter to LB02 leaves none for the default outlet, which turns the error
        ' on.
        Sql("UPDATE lab_bill_counter SET ou_code = @p0", "LB02")
        Assert.Contains(errorScript, Dashboard())
    End Sub

    <Fact>
    Public Sub DatesGoBackTheLabsBackDaysAndDoctorComesFromTheSession()
        ' Setting backdays on every outlet includes the default one.
        Sql("UPDATE lab_outlet SET backdays = @p0", 3)
        Dim page As String = Dashboard()
        Assert.Equal(Date.Today.AddDays(-3).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), Value(page, "txtFdate"))
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), Value(page, "txtTdate"))
        Assert.Equal("D001", Value(page, "hdnDocCode"))
    End Sub

    <Fact>
    Public Sub HeaderShowsTheHospitalOrTheCentralHospitalsBranch()
        Dim page As String = Dashboard()
        Assert.Equal("St. Mary General Hospital", Text(page, "lblHospital"))
        Assert.Equal("12 Park Road, Riverside, Kerala", Text(page, "lblHospitalAddress"))
        Assert.Equal("Lab Result", Text(page, "lblModuleTitle"))
        ' Once the hospital is marked central, the header switches to the branch's name and
        ' address.
        Sql("UPDATE hospital SET central_hospital = true")
        page = Dashboard()
        Assert.Equal("St. Mary Hospitals, Riverside Campus", Text(page, "lblHospital"))
        Assert.Equal("Central Block, Riverside", Text(page, "lblHospitalAddress"))
    End Sub

    <Fact>
    Public Sub SideMenuListsGroupsAndItemsWithTheirUrls()
        ' Groups appear in group order, each followed by its items. Item 302 alone carries the
        ' ExtUrl class.
        InOrder(Dashboard(), "for='ac-1'>Sample</label>",
            "data-url='../LabResult/SampleReceiptReject.aspx?Nsubmenuid=101&Submenuid=1&Module=LR' class='SMenu '>",
            "data-url='../LabResult/SampleCollection.aspx?Nsubmenuid=102&Submenuid=1&Module=LR'",
            "for='ac-2'>Result</label>", "data-url='../LabResult/ResultEntry.aspx?Nsubmenuid=201&Submenuid=2&Module=LR'",
            "data-url='../LabResult/ResultApproval.aspx?Mode=A&Nsubmenuid=202&Submenuid=2&Module=LR'",
            "for='ac-3'>Reports</label>", "data-url='../Reports/ReportViewer.aspx?Nsubmenuid=301&Code=15&Submenuid=3&Module=LR'",
            "data-url='../LabResult/ExtUrl.aspx?Nsubmenuid=302&Submenuid=3&Module=LR' class='SMenu ExtUrl'>")
        Sql("UPDATE lab_outlet SET groupwise_view = 'Y'")
        ' With groupwise_view 'Y', item 101 points to the group-wise receipt page.
        Assert.Contains("data-url='../LabResult/SampleReceiptRejectGroupWise.aspx?Nsubmenuid=101&", Dashboard())
        Sql("DELETE FROM user_menu WHERE menu_id IN (SELECT menu_id FROM menu WHERE menu_position = 'MM')")
        ' With no side-menu rights left, the menu shows this message instead.
        Assert.Contains("There is no menu available for you. You have no rights !", Dashboard())
    End Sub

    <Fact>
    Public Sub ToolbarHoldsExactlyTheFlaggedRows()
        Dim buttons = Regex.Matches(Dashboard(), "class='ToolButton' id='(\w+)' href='([^']*)'")
        ' Only the two rows flagged as tool buttons appear, in menu order.
        Assert.Equal({"tb101 ../LabResult/SampleReceiptReject.aspx?Nsubmenuid=101&Submenuid=1&Module=LR",
                      "tb201 ../LabResult/ResultEntry.aspx?Nsubmenuid=201&Submenuid=2&Module=LR"},
                     buttons.Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value))
    End Sub

    <Fact>
    Public Sub TopMenuStartsWithDashboardThenIndexesTheUsersRows()
        ' The fixed Dashboard link comes first. The user's top-menu rows follow, with data-index
        ' counting from 0.
        InOrder(Dashboard(), "<li><a href='../LabResult/LabDashBoard.aspx'  id='mnuDashboard'>Dashboard</a></li>",
            "<li><a href='../LabResult/Worklist.aspx?Module=LR'  id='401' data-index='0'>Worklist</a></li>",
            "<li><a href='../LabResult/PendingList.aspx?Module=LR'  id='402' data-index='1'>Pending Sample Collection List For Inp</a></li>")
    End Sub

    <Fact>
    Public Sub RightsButtonsFollowTheUsersRights()
        Dim page As String = Dashboard()
        Assert.Contains("id=""ctl00_btnIPSampleCollection""", page)
        Assert.Contains("id=""ctl00_btnPendingRequisition""", page)
        Assert.Equal("P", Value(page, "hdnType"))
        ' Removing every type 'S' right removes both buttons.
        Sql("DELETE FROM user_menu WHERE menu_id IN (SELECT menu_id FROM menu WHERE menu_type = 'S')")
        page = Dashboard()
        Assert.DoesNotContain("btnIPSampleCollection", page)
        Assert.DoesNotContain("btnPendingRequisition", page)
    End Sub

    <Fact>
    Public Sub MenuErrorIsLoggedAndThePageStillRenders()
        ' Deleting the log first means the assertion sees only this run's entry.
        File.Delete(AppData & "LabResult.log")
        ' A NULL report_code on item 301 makes menu loading fail. The test expects the failure to
        ' be logged and the page to still render.
        Sql("UPDATE menu SET report_code = NULL WHERE menu_id = @p0", 301)
        Dim page As String = Dashboard()
        Assert.Contains("Method : LoadMenu", File.ReadAllText(AppData & "LabResult.log"))
        Assert.Contains("id='mnuDashboard'", page)
    End Sub

End Class
