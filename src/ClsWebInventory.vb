Imports System.Globalization
Imports System.Xml.Linq
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage

Namespace ClsWebInventory

    ''' <summary>
    ''' Support code for the inventory pages. It looks up a translated text by number with a
    ''' fallback, copies quantity and date format strings from the formatsetting table into a
    ''' FormatClass, lists the inventories (product levels) a staff role is granted, and builds day,
    ''' month and year choices for date drop-downs. InventoryDefault fills the caller's list through
    ''' GetInventoryViewForStock with an empty filter, then serializes that list as XML. The three
    ''' date lists share DateList, so each starts with the same placeholder and keeps the number as
    ''' Value; only Text depends on langID.
    ''' </summary>
    Public Class InventoryUtil
        'The text of that number in the list, else the default
        Public Shared Function GetLangText(ByVal listLang As List(Of Language_Data), ByVal textID As Integer, ByVal defaultText As String) As String
            ' Find returns the first entry with that TextID, so any later duplicates are ignored.
            ' It returns Nothing when there is no match, which selects the default.
            Dim langData As Language_Data = listLang.Find(Function(x) x.TextID = textID)
            Return If(langData Is Nothing, defaultText, langData.LangText)
        End Function
    End Class

    Public Class FormatClass
        Public MaterialQtyFormat As String
        Public DateFormat As String
    End Class

    Public Class UtilityFunction
        'Fills the formats from the settings stored in the database
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal objCnn As MySqlConnection)
            Dim dtTable As DataTable = New CDBUtil().List("SELECT MaterialQtyFormat, DateFormat FROM formatsetting", objCnn)
            If dtTable.Rows.Count > 0 Then
                ' Only the first row is read. With no rows, both fields keep whatever values they
                ' already had.
                formatObject.MaterialQtyFormat = dtTable.Rows(0)("MaterialQtyFormat")
                formatObject.DateFormat = dtTable.Rows(0)("DateFormat")
            End If
        End Sub
    End Class

    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String
    End Class

    Public Class DropDownListDate_Data
        Public Text As String
        Public Value As Integer
    End Class

    Public Class Shops

        'The inventories that the staff role may see, handed back also as XML
        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal listShop As List(Of Shop_Data), ByRef xmlShop As String)
            ' AddRange appends to what listShop already holds, so the XML also carries any earlier
            ' entries. The empty filter makes LIKE '%%', which matches every name.
            listShop.AddRange(GetInventoryViewForStock(objDB, objCnn, staffRoleID, ""))
            ' For example, inventory 1 "Main Store" becomes <Shop ProductLevelID="1"
            ' ProductLevelName="Main Store" /> inside a single <Shops> root.
            xmlShop = New XElement("Shops", listShop.Select(Function(x) New XElement("Shop", New XAttribute("ProductLevelID", x.ProductLevelID),
                                                                                         New XAttribute("ProductLevelName", x.ProductLevelName)))).ToString()
        End Sub

        'The inventories that the staff role may see whose name holds the filter
        Public Shared Function GetInventoryViewForStock(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal filter As String) As List(Of Shop_Data)
            ' The filter is bound as a parameter, but inside LIKE its % and _ still act as
            ' wildcards. An empty filter keeps every granted inventory.
            Dim dtTable As DataTable = objDB.List("SELECT p.ProductLevelID, p.ProductLevelName FROM productlevel p" &
                " INNER JOIN staffroleinventory r ON r.ProductLevelID = p.ProductLevelID" &
                " WHERE r.StaffRoleID = @p0 AND p.ProductLevelName LIKE CONCAT('%', @p1, '%') ORDER BY p.ProductLevelID", objCnn, staffRoleID, filter)
            ' Rows keep the query's ProductLevelID order.
            Return dtTable.Rows.Cast(Of DataRow).Select(Function(dr) New Shop_Data With {.ProductLevelID = dr("ProductLevelID"), .ProductLevelName = dr("ProductLevelName")}).ToList()
        End Function

        Public Class DropDownListDate
            'This year less yearsBack to this year plus yearsAhead, in the Buddhist era for Thai (langID 1)
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBack As Integer, ByVal yearsAhead As Integer) As List(Of DropDownListDate_Data)
                ' Range starts yearsBack before the current year and has yearsBack + yearsAhead +
                ' 1 items. In 2025 with 10 back and 1 ahead, that gives 2015 to 2026; Thai texts
                ' read 2558 to 2569 while Values stay Gregorian.
                Return DateList(Enumerable.Range(Now.Year - yearsBack, yearsBack + yearsAhead + 1), Function(y) CStr(If(langID = 1, y + 543, y)))
            End Function

            'Mono's th-TH culture holds no month names
            Private Shared ReadOnly ThaiMonthNames() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน",
                                                                "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' m runs 1 to 12, so m - 1 indexes the zero-based array. Other languages get
                ' invariant English names, not the current culture's.
                Return DateList(Enumerable.Range(1, 12), Function(m) If(langID = 1, ThaiMonthNames(m - 1), CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m)))
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Return DateList(Enumerable.Range(1, 31), Function(d) CStr(d))
            End Function

            'A placeholder whose Value 0 the page's validators reject, then an item a number
            Private Shared Function DateList(ByVal values As IEnumerable(Of Integer), ByVal toText As Func(Of Integer, String)) As List(Of DropDownListDate_Data)
                Dim lists As New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Text = "--", .Value = 0}}
                ' Values are the integers themselves, in the order given, after the placeholder.
                lists.AddRange(values.Select(Function(v) New DropDownListDate_Data With {.Text = toText(v), .Value = v}))
                Return lists
            End Function
        End Class

    End Class
End Namespace
