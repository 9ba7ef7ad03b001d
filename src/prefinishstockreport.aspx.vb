#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Text
Imports System.Globalization

Imports ClsWebInventory
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports POSInventoryPOROModule.POSInventoryPOROModule

Imports System.Configuration
#End Region

Partial Public Class Inventory_PrefinishStockReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Database Variable"
    ''' <summary>
    ''' Opened in Page_Load through EstablishConnection and closed in Page_Unload, so every data
    ''' call on this page runs on this one connection during a single request.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Created in Page_Load with the staff, inventory and language IDs of the current request. The
    ''' material combo loaders and both report builders read through it.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
#End Region

#Region "Local Class"
    ''' <summary>
    ''' Filled by SetLanguage. Every GetLangText call below looks up its caption here by index and
    ''' falls back to the given default text, so SetLanguage must run before any combo or header is
    ''' built.
    ''' </summary>
    Dim ListLangData As New List(Of Language_Data)
    Dim InvC As CultureInfo = CultureInfo.InvariantCulture

    Dim xUtilsFunc As New UtilityFunction
    Dim formatObject As New FormatClass
#End Region

#Region "Local Constant"
    ''' <summary>
    ''' Replaced in Page_Load by the InvenID query value. Used to pick the starting entry in the
    ''' inventory combo and passed to the inventory module.
    ''' </summary>
    Dim InvId As Integer = 1
    ''' <summary>
    ''' These defaults apply only when the matching query-string value is absent.
    ''' </summary>
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    ''' <summary>
    ''' Set in Page_Init from application settings and passed as range arguments to
    ''' Shops.DropDownListDate.Year when the year combos are filled.
    ''' </summary>
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer
    Dim docData As POSInventoryPOROModule.Document_Data
    ''' <summary>
    ''' Passed to GetDocumentTypePropertyData by both report builders. Its
    ''' HasOrderAmountDocumentForPrefinish flag decides whether the PAR and the two difference
    ''' columns appear.
    ''' </summary>
    Dim documentTypeID As Integer = 12
#End Region

#Region "Variable"
    Dim pms_url As String = ""

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckHQ As String = ""

#End Region

#Region "Page Init,  PageLoad"
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' A setting that is missing or not numeric falls back to 5, so the year combo always gets
        ' a range.
        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = ConfigurationManager.AppSettings("StartYearInCombo")
        Else
            startYearInCombo = 5
        End If
        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = ConfigurationManager.AppSettings("EndYearInCombo")
        Else
            endYearInCombo = 5
        End If
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Must come before anything else in Page_Load, because the shop defaults, format settings
        ' and the inventory module all use objCnn.
        objCnn = objDB.EstablishConnection

        Dim cons As List(Of Shop_Data)
        Dim xmlShop As String = ""

        If Not Request.QueryString("LangID") Is Nothing Then langID = CInt(Request.QueryString("LangID"))
        If Not Request.QueryString("StaffID") Is Nothing Then staffID = CInt(Request.QueryString("StaffID"))
        If Not Request.QueryString("StaffRoleID") Is Nothing Then staffRoleID = CInt(Request.QueryString("StaffRoleID"))

        cons = New List(Of Shop_Data)
        Shops.InventoryDefault(objDB, objCnn, staffRoleID, cons, xmlShop)

        ' If InvenID is absent, CInt of Nothing gives 0. LoadInventoryIntoCombo then keeps its
        ' default first entry unless some inventory has ID 0.
        InvId = CInt(Request.QueryString("InvenID"))

        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID

        'Set language
        SetLanguage()

        ' Loads the quantity and date formats for this language into formatObject. Every number
        ' and date in the report is formatted with them.
        xUtilsFunc.FormatParam(formatObject, langID, objCnn)
        ' Document dates are written with this en-US culture together with
        ' formatObject.DateFormat.
        InvC = New System.Globalization.CultureInfo("en-US")

        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        ' Rebuilt on every request, postbacks included, because fields don't survive between
        ' requests and the group combo's change handler passes docData to LoadMaterialDept.
        docData = New POSInventoryPOROModule.Document_Data
        docData.ListMaterialBy = 0
        docData.DocumentInventoryID = 1
        docData.GroupOfMaterialUseInThisDocument = ""

        ' The combos are filled only on the first request. On postback they keep the items and
        ' selections the user left, so the report reads what was chosen.
        If Not Page.IsPostBack Then
            LoadDateInCombo()
            LoadInventoryIntoCombo()
            LoadMaterialGroup()
            ' Runs after LoadMaterialGroup because it reads that combo's selection. On first load
            ' that is the "All Group" entry with value -1.
            LoadMaterialDept(docData, cboMaterialGroup.SelectedValue)

            ' Shows the empty header row before any search, so the page starts with a table
            ' layout.
            InitialPrefinishStockReportColumn()

        End If
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' Closes the connection opened in Page_Load once the page has finished rendering.
        objCnn.Close()
    End Sub

    Sub SetLanguage()
        ' Any exception from loading the language file is swallowed. Labels not yet assigned keep
        ' their markup text, and ListLangData may stay empty, so later GetLangText calls return
        ' their default strings.
        Try
            Dim idx As Integer = 0
            Dim langFileName As String = "Language02.xml"
            Dim langFileFullPath As String = Request.PhysicalApplicationPath & "\Resources\" & langFileName

            ' Reads the language file under the application's Resources folder for the current
            ' langID. The numeric index in each GetLangText call below selects the caption from
            ' this list.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10023, 1, -1, langID, langFileFullPath)

            btnSearch.InnerText = InventoryUtil.GetLangText(ListLangData, 0, "View Report")
            btnExportExcel.InnerText = InventoryUtil.GetLangText(ListLangData, 1, "Export To Excel")

            lblHeader.Text = InventoryUtil.GetLangText(ListLangData, 2, "รายงานการแปรรูป แสดงตามรายการผลิต")
            lblInventory.Text = InventoryUtil.GetLangText(ListLangData, 3, "คลัง")
            lblMaterialGroup.Text = InventoryUtil.GetLangText(ListLangData, 4, "กลุ่มวัตถุดิบ")
            lblMaterialDept.Text = InventoryUtil.GetLangText(ListLangData, 5, "หมวดวัตถุดิบ")
            lblMaterialCode.Text = InventoryUtil.GetLangText(ListLangData, 6, "รหัสวัตถุดิบ")

            lblStartDate.Text = InventoryUtil.GetLangText(ListLangData, 7, "วันที่เริ่มต้น")
            lblEndDate.Text = InventoryUtil.GetLangText(ListLangData, 8, "วันที่สิ้นสุด")

            chkDisplayByDate.Text = InventoryUtil.GetLangText(ListLangData, 19, "Display Prefniish Material By Date")

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "LoadMaterialGroup"
    Private Sub LoadMaterialGroup()
        Dim idx As Integer
        Dim lsTmp As ListItem
        Dim ListMG As New List(Of ListMaterialGroup_Data)
        Dim errMsg As String = ""
        Dim xMaterialType As String = ""

        '=============================
        ' Bind Material Group
        '=============================
        cboMaterialGroup.Items.Clear()
        ' The "All" entry is added first with value -1. DisplayPrefinishStockReport treats -1 as
        ' no group filter.
        lsTmp = New ListItem()
        lsTmp.Text = InventoryUtil.GetLangText(ListLangData, 9, "----- All Group -----")
        lsTmp.Value = -1
        cboMaterialGroup.Items.Add(lsTmp)

        ' If the listing call returns False, the combo holds only the "All" entry and the report
        ' cannot be narrowed by group.
        If objInv.Material_ListPrefinishMaterialGroup(docData, ListMG, errMsg) Then

            For idx = 0 To ListMG.Count - 1
                lsTmp = New ListItem()
                lsTmp.Text = ListMG(idx).MaterialGroupName
                lsTmp.Value = ListMG(idx).MaterialGroupID
                cboMaterialGroup.Items.Add(lsTmp)
            Next
        End If

    End Sub
#End Region

#Region "LoadMaterialDept"
    ''' <summary>
    ''' Rebuilds the department list for one material group. It is called both on first load and
    ''' whenever the group selection changes.
    ''' </summary>
    Private Sub LoadMaterialDept(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal materialGroupID As Integer)
        Dim idx As Integer
        Dim lsTmp As ListItem
        Dim listDept As New List(Of ListMaterialDept_Data)
        Dim errMsg As String = ""
        Dim xMaterialType As String = ""

        '=============================
        ' Bind Material Department
        '=============================

        cboMaterialDept.Items.Clear()
        ' As with groups, -1 marks "all departments" and becomes an empty department filter in the
        ' report.
        lsTmp = New ListItem()
        lsTmp.Text = InventoryUtil.GetLangText(ListLangData, 10, "----- All Dept -----")
        lsTmp.Value = -1
        cboMaterialDept.Items.Add(lsTmp)

        ' The group ID is passed through as selected, so -1 asks the inventory module for
        ' departments without a group restriction, as that module interprets it.
        If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, listDept, errMsg) Then
            For idx = 0 To listDept.Count - 1
                lsTmp = New ListItem()
                lsTmp.Text = listDept(idx).MaterialDeptName
                lsTmp.Value = listDept(idx).MaterialDeptID
                cboMaterialDept.Items.Add(lsTmp)
            Next
        End If
    End Sub
#End Region

#Region "cboMaterialGroup_SelectedIndexChanged"
    Protected Sub cboMaterialGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMaterialGroup.SelectedIndexChanged
        ' Refills the departments so they match the newly chosen group. Any department chosen
        ' before is dropped.
        LoadMaterialDept(docData, cboMaterialGroup.SelectedValue)
    End Sub
#End Region

#Region "LoadInventoryIntoCombo"

    Private Sub LoadInventoryIntoCombo()
        Dim idx As Integer
        Dim lsTmp As ListItem
        Dim cons As List(Of Shop_Data)
        Dim selectedIndex As Integer

        ' Lists the inventories visible to the staff role from the query string.
        cons = Shops.GetInventoryViewForStock(objDB, objCnn, staffRoleID, "")

        cboInventory.Items.Clear()
        selectedIndex = 0
        For idx = 0 To cons.Count - 1

            lsTmp = New ListItem()
            lsTmp.Text = cons(idx).ProductLevelName
            lsTmp.Value = cons(idx).ProductLevelID
            cboInventory.Items.Add(lsTmp)

            ' Pre-selects the inventory requested by InvenID. If IDs repeat, the last match wins.
            ' With no match, index 0 stays selected.
            If cons(idx).ProductLevelID = InvId Then
                selectedIndex = idx
            End If
        Next

        ' With no inventories there is nothing to report on, so the search button is disabled
        ' instead of selecting an index.
        If cboInventory.Items.Count = 0 Then
            btnSearch.Disabled = True
        Else
            cboInventory.SelectedIndex = selectedIndex
        End If
    End Sub

#End Region

#Region "LoadDateInCombo"

    ''' <summary>
    ''' Fills the day, month and year combos for both the start and end dates from the shared
    ''' Shops.DropDownListDate lists, each start and end pair built from the same items.
    ''' </summary>
    Private Sub LoadDateInCombo()

#Region "Year"
        cboStartDate_Year.Items.Clear()
        cboEndDate_Year.Items.Clear()

        Dim lists As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        Dim idx As Integer
        Dim ls As ListItem
        Dim selectedIndex As Integer = -1

        If lists.Count > 0 Then
            For idx = 0 To lists.Count - 1
                ls = New ListItem()
                ls.Text = lists(idx).Text
                ls.Value = lists(idx).Value
                cboStartDate_Year.Items.Add(ls)

                ls = New ListItem()
                ls.Text = lists(idx).Text
                ls.Value = lists(idx).Value
                cboEndDate_Year.Items.Add(ls)

                ' Finds the entry for the current year. If none matches, selectedIndex stays -1
                ' and both year combos are left with no selection.
                If lists(idx).Value = Now.Year Then selectedIndex = idx
            Next
            cboStartDate_Year.SelectedIndex = selectedIndex
            cboEndDate_Year.SelectedIndex = selectedIndex
        End If
#End Region

#Region "Month"
        ' Months and days follow the same pattern as years, preselecting the current month or day.
        cboStartDate_Month.Items.Clear()
        cboEndDate_Month.Items.Clear()

        Dim list As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)

        selectedIndex = -1

        If list.Count > 0 Then
            For idx = 0 To list.Count - 1
                ls = New ListItem()
                ls.Text = list(idx).Text
                ls.Value = list(idx).Value
                cboStartDate_Month.Items.Add(ls)

                ls = New ListItem()
                ls.Text = list(idx).Text
                ls.Value = list(idx).Value
                cboEndDate_Month.Items.Add(ls)

                ' Current month is found the same way. A -1 result leaves both month combos
                ' unselected.
                If list(idx).Value = Now.Month Then selectedIndex = idx
            Next
            cboStartDate_Month.SelectedIndex = selectedIndex
            cboEndDate_Month.SelectedIndex = selectedIndex
        End If
#End Region

#Region "Day"
        cboStartDate_Day.Items.Clear()
        cboEndDate_Day.Items.Clear()

        lists = Shops.DropDownListDate.Day(langID)

        selectedIndex = -1

        If lists.Count > 0 Then
            For idx = 0 To lists.Count - 1
                ls = New ListItem()
                ls.Text = lists(idx).Text
                ls.Value = lists(idx).Value
                cboStartDate_Day.Items.Add(ls)

                ls = New ListItem()
                ls.Text = lists(idx).Text
                ls.Value = lists(idx).Value
                cboEndDate_Day.Items.Add(ls)

                If lists(idx).Value = Now.Day Then selectedIndex = idx
            Next
            ' The start day is fixed at the second entry of the day list, whatever today is. Only
            ' the end day follows the current day.
            cboStartDate_Day.SelectedIndex = 1
            cboEndDate_Day.SelectedIndex = selectedIndex
        End If
#End Region

    End Sub

#End Region

#Region "Display Prefinish Stock Report"

    ''' <summary>
    ''' Builds the full report table as an HTML string from the combo, checkbox and text filters.
    ''' Both the search and the Excel export use this builder.
    ''' </summary>
    Private Function DisplayPrefinishStockReport() As String
        Dim displayByDate As Boolean
        Dim isForGroupRow As Boolean
        Dim oldMaterialId As Integer
        Dim totalOrderSmallAmount, totalSmallAmount, preSubTotalSmallAmount, subTotalSmallAmount, diffAmount As Decimal

        Dim strHTML As String
        Dim FromDocDate, ToDocDate As Date
        Dim documentTypeProperty As POSInventoryPOROModule.DocumentTypeProperty_Data

        ' The chosen day is clamped to the month's length, so a 31 picked with April gives the
        ' 30th. Invalid combinations such as day 31 in a 30-day month therefore never throw.
        FromDocDate = New Date(cboStartDate_Year.SelectedValue, cboStartDate_Month.SelectedValue, Math.Min(CInt(cboStartDate_Day.SelectedValue), Date.DaysInMonth(cboStartDate_Year.SelectedValue, cboStartDate_Month.SelectedValue)))
        ToDocDate = New Date(cboEndDate_Year.SelectedValue, cboEndDate_Month.SelectedValue, Math.Min(CInt(cboEndDate_Day.SelectedValue), Date.DaysInMonth(cboEndDate_Year.SelectedValue, cboEndDate_Month.SelectedValue)))

        Dim inventoryId As Integer = cboInventory.SelectedValue

        ' The document type's properties decide whether order (PAR) amounts are fetched and shown.
        ' That same flag drives the query, the column count and the header.
        documentTypeProperty = objInv.GetDocumentTypePropertyData(documentTypeID)

        displayByDate = chkDisplayByDate.Checked

        Dim displayOrderAmountPrefinish As Boolean = documentTypeProperty.HasOrderAmountDocumentForPrefinish

        Dim searchMaterialGroup As String

        Dim searchMaterialDept As String
        ' A value of -1 means "all" and is sent as an empty filter. Any other value is sent as its
        ' ID text.
        If cboMaterialGroup.SelectedValue = -1 Then
            searchMaterialGroup = ""
        Else
            searchMaterialGroup = cboMaterialGroup.SelectedValue
        End If
        If cboMaterialDept.SelectedValue = -1 Then
            searchMaterialDept = ""
        Else
            searchMaterialDept = cboMaterialDept.SelectedValue
        End If

        Dim xDt As DataTable
        ' The material code is trimmed before it is sent. The displayByDate flag asks for one row
        ' per document date instead of one per material.
        xDt = objInv.PrefinishDocument_GetReportByMaterial(FromDocDate, ToDocDate, inventoryId, searchMaterialGroup, searchMaterialDept, Trim(txtMaterialCode.Text), displayOrderAmountPrefinish, displayByDate)

        Dim strHTMLBuilder As New StringBuilder()
        Dim i As Integer = 0
        strHTMLBuilder.Append("<table class=""adminlist"" cellspacing=""1"">")

        ' Counts the body columns after the row number: 5 normally, or 8 with PAR, Diff and Diff
        ' %. It sets the colspan of the material heading row and of the footer cell.
        Dim numberOfColumnPrefinish As Integer = 5
        If displayOrderAmountPrefinish = True Then
            numberOfColumnPrefinish += 3
        End If

        Dim no As Integer = 0
        strHTMLBuilder.Append("<thead>")
        strHTML = CreatePrefinishReportColumn(displayOrderAmountPrefinish)
        strHTMLBuilder.Append(strHTML)
        strHTMLBuilder.Append("</thead>")

        strHTMLBuilder.Append("<tbody>")

        ' The running number keeps counting across material groups instead of restarting for each
        ' one.
        Dim No_Row As Integer = 0
        ' Runs one pass past the last row. That extra pass only writes the final material's
        ' summary row and then leaves the loop at the Exit For below.
        For i = 0 To xDt.Rows.Count
            If displayByDate = False Then
                isForGroupRow = False
            Else
                ' At i = 0 there is no previous material to sum up, and this check also keeps
                ' Rows(i - 1) from being read with index -1.
                If i = 0 Then
                    isForGroupRow = False
                ElseIf i = xDt.Rows.Count Then
                    isForGroupRow = True
                ElseIf oldMaterialId <> xDt.Rows(i).Item("MaterialID") Then
                    isForGroupRow = True
                Else
                    isForGroupRow = False
                End If

            End If

            ' The summary row uses row i - 1, the last row of the closing group, for unit ratios
            ' and unit name. Those values were already normalised when that row had its own pass.
            If isForGroupRow = True Then
                strHTMLBuilder.Append("<tr>")

                strHTML = ""
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
                strHTML = ""
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
                strHTML = InventoryUtil.GetLangText(ListLangData, 18, "Summary")
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")

                If displayOrderAmountPrefinish Then

                    ' Subtotals are kept in small units and converted to large units. For example,
                    ' 2500 with UnitLargeRatio 1 and UnitSmallRatio 1000 gives 2.5.
                    diffAmount = (preSubTotalSmallAmount * xDt.Rows(i - 1).Item("UnitLargeRatio")) / xDt.Rows(i - 1).Item("UnitSmallRatio")
                    strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
                    strHTMLBuilder.Append("<td style=""text-align:right;""  >" & strHTML & "</td>")
                End If

                diffAmount = (subTotalSmallAmount * xDt.Rows(i - 1).Item("UnitLargeRatio")) / xDt.Rows(i - 1).Item("UnitSmallRatio")
                strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
                strHTMLBuilder.Append("<td style=""text-align:right;""  >" & strHTML & "</td>")

                If displayOrderAmountPrefinish Then

                    diffAmount = ((subTotalSmallAmount - preSubTotalSmallAmount) * xDt.Rows(i - 1).Item("UnitLargeRatio")) / xDt.Rows(i - 1).Item("UnitSmallRatio")
                    strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
                    strHTMLBuilder.Append("<td style=""text-align:right;""  >" & strHTML & "</td>")

                    ' A group with no order amount shows N/A instead of dividing by zero.
                    If preSubTotalSmallAmount = 0 Then
                        strHTML = "N/A"
                    Else
                        diffAmount = (subTotalSmallAmount - preSubTotalSmallAmount) / preSubTotalSmallAmount * 100
                        strHTML = Format(diffAmount, formatObject.MaterialQtyFormat) & "%"
                    End If
                    strHTMLBuilder.Append("<td style=""text-align:center;""  >" & strHTML & "</td>")
                End If

                strHTML = HttpUtility.HtmlEncode(xDt.Rows(i - 1).Item("UnitLargeName"))
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
                strHTMLBuilder.Append("</tr>")

            End If

            If i = xDt.Rows.Count Then Exit For

            ' Nulls are written back into the DataTable as empty text, so every later read of
            ' these columns in this pass, and in the next pass's summary, sees a string.
            If IsDBNull(xDt.Rows(i).Item("MaterialCode")) = True Then xDt.Rows(i).Item("MaterialCode") = ""
            If IsDBNull(xDt.Rows(i).Item("MaterialName")) = True Then xDt.Rows(i).Item("MaterialName") = ""
            If IsDBNull(xDt.Rows(i).Item("UnitLargeName")) = True Then xDt.Rows(i).Item("UnitLargeName") = ""

            ' A zero small ratio becomes 1 so the unit conversions below never divide by zero. The
            ' changed value stays in the table for the summary row that reads it later.
            If xDt.Rows(i).Item("UnitSmallRatio") = 0 Then xDt.Rows(i).Item("UnitSmallRatio") = 1

            If displayByDate = True Then
                ' Starts a new material group with a bold code and name heading, and resets both
                ' subtotals so each summary covers only its own material. This happens only in
                ' date mode.
                If oldMaterialId <> xDt.Rows(i).Item("MaterialID") Then
                    strHTMLBuilder.Append("<tr>")

                    strHTML = ""
                    strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")

                    strHTML = HttpUtility.HtmlEncode(xDt.Rows(i).Item("MaterialCode") & " : " & xDt.Rows(i).Item("MaterialName"))
                    strHTMLBuilder.Append("<td style=""text-align:left;"" colspan=""" & numberOfColumnPrefinish & """><b>" & strHTML & "</b></td>")

                    strHTMLBuilder.Append("</tr>")

                    subTotalSmallAmount = 0
                    preSubTotalSmallAmount = 0

                End If

            End If

            ' Alternates the row1 and row0 classes across all detail rows, ignoring heading and
            ' summary rows.
            If no = 0 Then
                strHTMLBuilder.Append("<tr class=""row1"" >")
                no = 1
            Else
                strHTMLBuilder.Append("<tr class=""row0"" >")
                no = 0
            End If

            No_Row = No_Row + 1
            strHTML = No_Row & "."
            strHTMLBuilder.Append("<td style=""text-align:center;"">" & strHTML & "</td>")

            ' The second column shows the material code in material mode and the document date in
            ' date mode. This matches the header that CreatePrefinishReportColumn builds from the
            ' same checkbox.
            If Not displayByDate Then
                strHTML = HttpUtility.HtmlEncode(xDt.Rows(i).Item("MaterialCode"))
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
            Else
                Dim documentDate As DateTime = CDate(xDt.Rows(i).Item("DocumentDate"))
                strHTML = documentDate.ToString(formatObject.DateFormat, InvC)
                strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
            End If

            strHTML = HttpUtility.HtmlEncode(xDt.Rows(i).Item("MaterialName"))
            strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")

            If displayOrderAmountPrefinish Then
                ' A null order amount is stored as 0, so the shown value, the subtotal and the N/A
                ' test below all see zero.
                If IsDBNull(xDt.Rows(i).Item("TotalOrderSmallAmount")) Then xDt.Rows(i).Item("TotalOrderSmallAmount") = 0
                If xDt.Rows(i).Item("TotalOrderSmallAmount") = 0 Then
                    diffAmount = 0
                Else
                    diffAmount = (xDt.Rows(i).Item("TotalOrderSmallAmount") * xDt.Rows(i).Item("UnitLargeRatio")) / xDt.Rows(i).Item("UnitSmallRatio")
                End If
                strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
                strHTMLBuilder.Append("<td style=""text-align:right;"">" & strHTML & "</td>")

                ' The raw small-unit order amount is kept for the difference columns below. It is
                ' updated only when order amounts are shown, which is also the only case that
                ' reads it.
                totalOrderSmallAmount = xDt.Rows(i).Item("TotalOrderSmallAmount")
                preSubTotalSmallAmount += totalOrderSmallAmount

            End If

            If IsDBNull(xDt.Rows(i).Item("TotalSmallAmount")) Then xDt.Rows(i).Item("TotalSmallAmount") = 0
            If xDt.Rows(i).Item("TotalSmallAmount") = 0 Then
                diffAmount = 0
            Else
                diffAmount = (xDt.Rows(i).Item("TotalSmallAmount") * xDt.Rows(i).Item("UnitLargeRatio")) / xDt.Rows(i).Item("UnitSmallRatio")
            End If

            strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
            strHTMLBuilder.Append("<td style=""text-align:right;"">" & strHTML & "</td>")

            ' The raw small-unit amount feeds the group subtotal. Only the formatted cell uses the
            ' large-unit conversion.
            totalSmallAmount = xDt.Rows(i).Item("TotalSmallAmount")
            subTotalSmallAmount = subTotalSmallAmount + totalSmallAmount

            If displayOrderAmountPrefinish Then

                ' Diff is the produced amount minus PAR, converted to large units the same way as
                ' the amounts.
                diffAmount = ((totalSmallAmount - totalOrderSmallAmount) * xDt.Rows(i).Item("UnitLargeRatio")) / xDt.Rows(i).Item("UnitSmallRatio")

                strHTML = Format(diffAmount, formatObject.MaterialQtyFormat)
                strHTMLBuilder.Append("<td style=""text-align:right;"">" & strHTML & "</td>")

                If totalOrderSmallAmount = 0 Then
                    strHTML = "N/A"
                Else
                    ' The percentage is relative to PAR. For example, PAR 200 and amount 250 give
                    ' 25, shown with the quantity format and a % sign.
                    diffAmount = (totalSmallAmount - totalOrderSmallAmount) / totalOrderSmallAmount * 100
                    strHTML = Format(diffAmount, formatObject.MaterialQtyFormat) & "%"
                End If
                strHTMLBuilder.Append("<td style=""text-align:center;"">" & strHTML & "</td>")
            End If

            strHTML = HttpUtility.HtmlEncode(xDt.Rows(i).Item("UnitLargeName"))
            strHTMLBuilder.Append("<td style=""text-align:left;"">" & strHTML & "</td>")
            strHTMLBuilder.Append("</tr>")

            ' Remembered so the next pass can tell whether a new material group starts.
            oldMaterialId = xDt.Rows(i).Item("MaterialID")

        Next
        strHTMLBuilder.Append("</tbody>")

        strHTMLBuilder.Append("<tfoot>")
        strHTMLBuilder.Append("<tr style=""height:25px;"">")
        'This footer is to construct the border at the bottom of table
        strHTMLBuilder.Append("<td colspan=""" & numberOfColumnPrefinish + 1 & """>")
        strHTMLBuilder.Append("</td>")
        strHTMLBuilder.Append("</tr>")
        strHTMLBuilder.Append("</tfoot>")

        strHTMLBuilder.Append("</table>")

        DisplayPrefinishStockReport = strHTMLBuilder.ToString()
    End Function

#End Region

#Region "Create Prefinish Report Column"
    ''' <summary>
    ''' Builds the header row. It is shared by the empty initial table and the full report, so their
    ''' columns line up.
    ''' </summary>
    Private Function CreatePrefinishReportColumn(displayOrderAmountPrefinish As Boolean) As String
        Dim no_Prefinish As Integer
        Dim no_left As Integer
        ' With the three extra order columns the numeric columns narrow from 20% to 10% each, and
        ' the unit column narrows from 25% to 15%.
        If displayOrderAmountPrefinish Then
            no_Prefinish = 10
            no_left = 15
        Else
            no_Prefinish = 20
            no_left = 25
        End If
        Dim strHTMLBuilder As New StringBuilder()
        strHTMLBuilder.Append("<tr style=""height:30px;"">")

        Dim strHTML As String

        strHTMLBuilder.Append("<th style=""width:2%;""></th>")

        ' Reads the same checkbox as the body, so the second header always names what the body's
        ' second column holds.
        If chkDisplayByDate.Checked Then
            strHTML = InventoryUtil.GetLangText(ListLangData, 11, "Document Date")
            strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:12%;"">" & strHTML & "</th>")
        Else
            strHTML = InventoryUtil.GetLangText(ListLangData, 13, "MaterialCode")
            strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & strHTML & "</th>")
        End If

        strHTML = InventoryUtil.GetLangText(ListLangData, 14, "MaterialName")
        strHTMLBuilder.Append("<th nowrap=""nowrap"" >" & strHTML & "</th>")
        If displayOrderAmountPrefinish Then
            strHTML = InventoryUtil.GetLangText(ListLangData, 15, "PAR")
            strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:" & no_Prefinish & "%;"">" & strHTML & "</th>")
        End If

        strHTML = InventoryUtil.GetLangText(ListLangData, 12, "Amount")
        strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:" & no_Prefinish & "%;"">" & strHTML & "</th>")

        If displayOrderAmountPrefinish Then
            ' Both difference headers use caption 16 and differ only by the fixed suffix appended
            ' here.
            strHTML = InventoryUtil.GetLangText(ListLangData, 16, "Diff") & " (Amount - PAR)"
            strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:" & no_Prefinish & "%;"">" & strHTML & "</th>")

            strHTML = InventoryUtil.GetLangText(ListLangData, 16, "Diff") & " %"
            strHTMLBuilder.Append("<th nowrap=""nowrap"" style=""width:" & no_Prefinish & "%;"">" & strHTML & "</th>")
        End If

        strHTML = InventoryUtil.GetLangText(ListLangData, 17, "Unit Name")
        strHTMLBuilder.Append("<th  style=""width:" & no_left & "%;"">" & strHTML & "</th>")

        strHTMLBuilder.Append("</tr>")
        CreatePrefinishReportColumn = strHTMLBuilder.ToString()
    End Function
#End Region

#Region "Initial Prefinish Stock Report Column"
    ''' <summary>
    ''' Writes a table holding only the header row into responseText. It shows the columns before
    ''' any search has run.
    ''' </summary>
    Private Sub InitialPrefinishStockReportColumn()
        Dim no_Prefinish As Integer
        Dim no_left As Integer

        Dim strHTMLBuilder As New StringBuilder()

        Dim documentTypeProperty As POSInventoryPOROModule.DocumentTypeProperty_Data

        ' Reads the same document type flag as the report, so the initial header has the same
        ' optional columns as a later search.
        documentTypeProperty = objInv.GetDocumentTypePropertyData(documentTypeID)

        Dim displayOrderAmountPrefinish As Boolean = documentTypeProperty.HasOrderAmountDocumentForPrefinish
        Dim numberOfColumnPrefinish As Integer = 4

        If displayOrderAmountPrefinish = True Then
            numberOfColumnPrefinish += 3
        End If

        If displayOrderAmountPrefinish Then
            no_Prefinish = 10
            no_left = 15
        Else
            no_Prefinish = 20
            no_left = 25
        End If

        strHTMLBuilder.Append("<table class=""adminlist"" cellspacing=""1"">")
        Dim strHTML As String

        strHTMLBuilder.Append("<thead>")
        strHTML = CreatePrefinishReportColumn(displayOrderAmountPrefinish)
        strHTMLBuilder.Append(strHTML)

        strHTMLBuilder.Append("</table>")

        responseText.InnerHtml = strHTMLBuilder.ToString()

    End Sub

#End Region

#Region "Search"
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        ' Replaces the initial header-only table with the full report for the current filters.
        responseText.InnerHtml = DisplayPrefinishStockReport()

    End Sub
#End Region

#Region "btnExportExcel_ServerClick"
    Protected Sub btnExportExcel_ServerClick(sender As Object, e As EventArgs) Handles btnExportExcel.ServerClick
        ' Builds the same HTML table that the screen shows and sends it as the download body.
        Dim html As String = DisplayPrefinishStockReport()

        ' The timestamp in the name makes each download's file name differ down to the second.
        Dim fileName As String = "PrefinishReport_" + DateTime.Now.ToString("ddMMyyHHmmss")
        With HttpContext.Current
            .Response.ContentType = "text/csv"
            .Response.Charset = "utf-8"
            .Response.ContentEncoding = System.Text.Encoding.GetEncoding("utf-8")
            ' The attachment header makes the browser save the HTML table as a file with an .xls
            ' extension instead of showing it.
            .Response.AppendHeader("Content-Disposition", "attachment; filename=" + fileName + ".xls")
            .Response.Write(html)
            ' Ends the response at once, so no page markup is appended after the table.
            .Response.End()
        End With
    End Sub
#End Region

End Class
