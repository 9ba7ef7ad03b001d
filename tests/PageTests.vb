Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports Xunit

'The page's jobs, on the server that ./start.sh runs: each test seeds its rows, then opens the page
'or posts it back as a browser does, and reads the HTML that comes back.
Public Class PageTests
    ''' <summary>
    ''' Drive the running page over HTTP against the same MySQL database the site reads. The
    ''' constructor reseeds the tables and loads the page, which sets the url and page state. Open
    ''' replaces that state with a fresh GET, and PostBack posts the scraped form back to url and
    ''' stores the response in page, so each call continues from the last one. Report and Options
    ''' then parse that HTML into comparable strings. ViewMarch combines PostBack and Report for the
    ''' whole of March of the current year.
    ''' </summary>
    Const PageUrl As String = "http://127.0.0.1:8080/prefinishstockreport.aspx?InvenID=1&LangID=2&StaffID=2&StaffRoleID=2"
    ''' <summary>
    ''' UTF-8 decoding keeps the Thai texts intact. ResponseHeaders always describe the last
    ''' request.
    ''' </summary>
    ReadOnly web As New WebClient With {.Encoding = Encoding.UTF8}
    ''' <summary>
    ''' The year is read once per test, so the seeded dates, posted years and expected texts agree.
    ''' </summary>
    ReadOnly y As Integer = Now.Year
    Dim url, page As String

    Public Sub New()
        ' Dates: @p0 is 5 March this year, @p1 is 10 March, @p2 is 5 March last year. Role 2 is
        ' granted inventories 1 and 2 but not Bar. Documents 3, 4 and 5 differ from 1 and 2 in
        ' inventory, year or type, so the March report of inventory 1 must leave them out.
        Run("DELETE FROM productlevel; DELETE FROM staffroleinventory; DELETE FROM materialgroup; DELETE FROM materialdept;" &
            " DELETE FROM materials; DELETE FROM document; DELETE FROM docdetail; UPDATE documenttypeproperty SET HasOrderAmountDocumentForPrefinish = 0;" &
            " INSERT INTO productlevel VALUES (1, 'Main Store'), (2, 'Kitchen'), (3, 'Bar');" &
            " INSERT INTO staffroleinventory VALUES (2, 1), (2, 2);" &
            " INSERT INTO materialgroup VALUES (1, 'Meat'), (2, 'Vegetable'), (3, 'Dry');" &
            " INSERT INTO materialdept VALUES (1, 1, 'Pork'), (2, 1, 'Chicken'), (3, 2, 'Leaf'), (4, 3, 'Rice');" &
            " INSERT INTO materials VALUES (1, 'M001', 'Pork slice', 1, 1, 'kg', 1, 1000), (2, 'M002', 'Chicken cut', 2, 1, 'box', 1, 10)," &
            " (3, 'V001', 'Leaf mix', 3, 1, 'bag', 1, 1), (4, 'R001', 'Rice', 4, 0, 'sack', 1, 1);" &
            " INSERT INTO document VALUES (1, 12, 1, @p0), (2, 12, 1, @p1), (3, 12, 2, @p0), (4, 12, 1, @p2), (5, 1, 1, @p0);" &
            " INSERT INTO docdetail VALUES (1, 1, 1500, 1000), (2, 1, 500, 0), (1, 2, 20, 0), (2, 3, 4, 5), (3, 1, 7000, 0), (4, 1, 9000, 0), (5, 1, 3000, 0);",
            New Date(y, 3, 5), New Date(y, 3, 10), New Date(y - 1, 3, 5))
        ' Every test starts from a fresh GET of the seeded data.
        Open(PageUrl)
    End Sub

    Private Function Run(sql As String, ParamArray values() As Object) As Object
        ' The path climbs four folders from the test binaries and then enters src, so the tests
        ' use the site's own "POS" connection string.
        Dim config = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "Web.config"))
        Using cnn As New MySqlConnection(config...<add>.First(Function(x) x.@name = "POS").@connectionString)
            cnn.Open()
            Dim cmd As New MySqlCommand(sql, cnn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteScalar runs every statement but returns only the first column of the first
            ' row of a result. Only the THREADS_CONNECTED query reads that value.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub Open(address As String)
        url = address
        page = web.DownloadString(url)
    End Sub

    'Posts the page's own fields, as a browser does, with the control that fires and the changed fields
    Private Function PostBack(target As String, ParamArray changes() As String) As String
        Dim form As New Specialized.NameValueCollection
        ' The pattern needs ASP.NET's attribute order: type, name, id, value. Values are
        ' HTML-decoded because the page encodes them.
        For Each m As Match In Regex.Matches(page, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each sel As Match In Regex.Matches(page, "<select name=""(\w+)"".*?</select>", RegexOptions.Singleline)
            Dim opt As Match = Regex.Match(sel.Value, "selected=""selected"" value=""([^""]*)""")
            ' Like a browser, this posts the selected option, or else the first one. A list with
            ' no options posts nothing.
            If Not opt.Success Then opt = Regex.Match(sel.Value, "<option value=""([^""]*)""")
            If opt.Success Then form(sel.Groups(1).Value) = opt.Groups(1).Value
        Next
        ' ASP.NET reads __EVENTTARGET to decide which control's event fires.
        form("__EVENTTARGET") = target
        ' changes holds name and value pairs and must have an even length. They are applied last,
        ' so they override scraped values.
        For i = 0 To changes.Length - 1 Step 2
            form(changes(i)) = changes(i + 1)
        Next
        ' The response becomes page, so a later PostBack posts the fields this one returned.
        page = Encoding.UTF8.GetString(web.UploadValues(url, form))
        Return page
    End Function

    Private Function ViewMarch(ParamArray changes() As String) As String()
        ' The changes come after the March fields, so a later pair wins. ("cboEndDate_Month", "4")
        ' moves the end to 31 April.
        Return Report(PostBack("btnSearch", {"cboStartDate_Day", "1", "cboStartDate_Month", "3", "cboStartDate_Year", CStr(y), "cboEndDate_Day", "31",
                                           "cboEndDate_Month", "3", "cboEndDate_Year", CStr(y)}.Concat(changes).ToArray()))
    End Function

    'The rows of the report, a row its cells' texts joined by |
    Private Function Report(html As String) As String()
        ' The greedy .* runs from the first adminlist table to the last </table>.
        Dim part As String = Regex.Match(html, "<table class=""adminlist"".*</table>", RegexOptions.Singleline).Value
        ' Tags inside cells are stripped but entities stay, so &lt; is compared as sent. A tr with
        ' no cells yields "", which is the trailing "" in the expected arrays.
        Return Regex.Matches(part, "<tr[^>]*>(.*?)</tr>").Cast(Of Match).Select(Function(r) String.Join("|",
            Regex.Matches(r.Groups(1).Value, "<t[hd][^>]*>(.*?)</t[hd]>").Cast(Of Match).Select(Function(c) Regex.Replace(c.Groups(1).Value, "<[^>]+>", "")))).ToArray()
    End Function

    'The texts of a list's options, the selected one marked
    Private Function Options(id As String) As String()
        ' The non-greedy match stops at the first </select> after that id.
        Dim part As String = Regex.Match(page, "id=""" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' The selected marker is prefixed to the option text, as in ' selected="selected"Kitchen'.
        Return Regex.Matches(part, "<option( selected=""selected"")? value=""[^""]*"">([^<]*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value & m.Groups(2).Value).ToArray()
    End Function

    <Fact>
    Public Sub OpeningThePageShowsLabelsListsAndTheEmptyHeader()
        ' InvenID=2 checks that the inventory list preselects the inventory named in the query
        ' string.
        Open(PageUrl.Replace("InvenID=1", "InvenID=2"))
        Assert.Contains("<span id=""lblHeader"">Prefinish Report by Production Item</span>", page)
        Assert.Contains(">View Report</button>", page)
        Assert.Equal({"Main Store", " selected=""selected""Kitchen"}, Options("cboInventory"))
        Assert.Equal({" selected=""selected""----- All Group -----", "Meat", "Vegetable"}, Options("cboMaterialGroup"))
        Assert.Equal({"----- All Dept -----", "Chicken", "Leaf", "Pork"}, Options("cboMaterialDept"))
        Assert.Contains(" selected=""selected""1", Options("cboStartDate_Day"))
        Assert.Contains(" selected=""selected""" & Now.Day, Options("cboEndDate_Day"))
        Assert.Contains(" selected=""selected""" & Now.ToString("MMMM"), Options("cboEndDate_Month"))
        Assert.Equal(12, Options("cboStartDate_Year").Length)
        Assert.Equal({"|Material Code|Material Name|Amount|Unit Name"}, Report(page))
        'Each load hands its connection back, so ten loads keep no ten open
        For n = 1 To 10
            Open(PageUrl)
        Next
        ' THREADS_CONNECTED counts every client of the server, including Run's own connection, so
        ' up to 4 leaves room for a few others.
        Assert.InRange(CInt(Run("SELECT VARIABLE_VALUE FROM information_schema.GLOBAL_STATUS WHERE VARIABLE_NAME = 'THREADS_CONNECTED'")), 1, 4)
    End Sub

    <Fact>
    Public Sub ChangingTheGroupNarrowsTheDepts()
        ' This posts the group change itself as the event, with group 1 as the new value.
        PostBack("cboMaterialGroup", "cboMaterialGroup", "1")
        Assert.Equal({"----- All Dept -----", "Chicken", "Pork"}, Options("cboMaterialDept"))
    End Sub

    <Fact>
    Public Sub ViewReportSumsThePrefinishDocumentsOfTheInventoryAndDates()
        Dim march = {"|Material Code|Material Name|Amount|Unit Name", "1.|M001|Pork slice|2.00|kg", "2.|M002|Chicken cut|2.00|box",
                      "3.|V001|Leaf mix|4.00|bag", ""}
        Assert.Equal(march, ViewMarch())
        'The 31st of a 30-day month is its last day
        Assert.Equal(march, ViewMarch("cboEndDate_Month", "4"))
    End Sub

    <Fact>
    Public Sub ExportToExcelDownloadsTheSameTable()
        ViewMarch()
        Dim report As String = Regex.Match(page, "<div id=""responseText"">(.*?)</div>", RegexOptions.Singleline).Groups(1).Value
        ' The export posts from the page the search returned, so it uses the same filters. Its
        ' body must equal the inner HTML of responseText.
        Dim export As String = PostBack("btnExportExcel")
        ' The file name must end in exactly twelve digits before .xls.
        Assert.Matches("^attachment; filename=PrefinishReport_\d{12}\.xls$", web.ResponseHeaders("Content-Disposition"))
        Assert.Equal(report, export)
    End Sub

    <Fact>
    Public Sub GroupDeptAndCodeFilterTheReport()
        Assert.Equal("1.|V001|Leaf mix|4.00|bag", ViewMarch("cboMaterialGroup", "2")(1))
        ' Reopening clears the group filter the previous post left in the form.
        Open(PageUrl)
        Assert.Equal("1.|M002|Chicken cut|2.00|box", ViewMarch("cboMaterialDept", "2")(1))
        Open(PageUrl)
        ' "001" matches anywhere in the code, so M001 and V001 stay and M002 goes.
        Assert.Equal({"1.|M001|Pork slice|2.00|kg", "2.|V001|Leaf mix|4.00|bag", ""}, ViewMarch("txtMaterialCode", "001").Skip(1))
    End Sub

    <Fact>
    Public Sub DisplayByDateShowsEachDateUnderTheMaterialWithItsSummary()
        ' The angle brackets check that the name is HTML-encoded both in the heading row and in
        ' the detail rows.
        Run("UPDATE materials SET MaterialName = 'Pork <slice>' WHERE MaterialID = 1")
        Assert.Equal({"|Document Date|Material Name|Amount|Unit Name", "|M001 : Pork &lt;slice&gt;", "1.|05/03/" & y & "|Pork &lt;slice&gt;|1.50|kg",
                      "2.|10/03/" & y & "|Pork &lt;slice&gt;|0.50|kg", "||Summary|2.00|kg", ""}, ViewMarch("chkDisplayByDate", "on", "txtMaterialCode", "M001"))
    End Sub

    <Fact>
    Public Sub ThePrefinishTypeWithOrderAmountsAddsParAndDiffColumns()
        Run("UPDATE documenttypeproperty SET HasOrderAmountDocumentForPrefinish = 1 WHERE DocumentTypeID = 12")
        ' Diff is Amount minus PAR, and Diff % is Diff divided by PAR. Leaf mix: 4.00 - 5.00 =
        ' -1.00, and -1 / 5 gives -20.00%. Chicken cut has PAR 0, so its percent shows N/A.
        Assert.Equal({"|Material Code|Material Name|PAR|Amount|Diff (Amount - PAR)|Diff %|Unit Name", "1.|M001|Pork slice|1.00|2.00|1.00|100.00%|kg",
                      "2.|M002|Chicken cut|0.00|2.00|2.00|N/A|box", "3.|V001|Leaf mix|5.00|4.00|-1.00|-20.00%|bag", ""}, ViewMarch())
        ' In the by-date layout, row 4 is the summary: after the header, the material heading and
        ' the two dated rows.
        Assert.Equal("||Summary|1.00|2.00|1.00|100.00%|kg", ViewMarch("chkDisplayByDate", "on", "txtMaterialCode", "M001")(4))
    End Sub

    <Fact>
    Public Sub LangId1ShowsTheThaiTexts()
        Open(PageUrl.Replace("LangID=2", "LangID=1"))
        Assert.Contains("<span id=""lblHeader"">รายงานการแปรรูป แสดงตามรายการผลิต</span>", page)
        Assert.Contains(">ดูรายงาน</button>", page)
        Assert.Contains("มีนาคม", Options("cboEndDate_Month"))
        ' The Thai year is the Gregorian year plus 543.
        Assert.Contains(" selected=""selected""" & (y + 543), Options("cboEndDate_Year"))
    End Sub

    <Fact>
    Public Sub AStaffRoleWithNoInventoryCannotViewTheReport()
        ' Role 9 has no staffroleinventory rows, so no inventory is offered.
        Open(PageUrl.Replace("StaffRoleID=2", "StaffRoleID=9"))
        Assert.Empty(Options("cboInventory"))
        Assert.Matches("<button[^>]*id=""btnSearch""[^>]*disabled=""disabled""", page)
    End Sub

End Class
