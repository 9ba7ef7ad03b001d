Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' Queries behind the prefinish report. They list the material groups and depts that hold
    ''' prefinish materials, read whether a document type carries order amounts, and sum prefinish
    ''' document details per material. A POSInventoryPOROModule keeps the database helper and
    ''' connection it was built with, and every query runs on that connection. The two list methods
    ''' share one generic query through ListPrefinish, which turns any failure into errMsg and
    ''' False. The other two methods let exceptions reach the caller.
    ''' </summary>
    Public Class Document_Data
        Public ListMaterialBy As Integer
        Public DocumentInventoryID As Integer
        ''' <summary>
        ''' Empty means no group restriction. Otherwise it is a comma-separated list of group IDs
        ''' such as "1,3", as FIND_IN_SET expects.
        ''' </summary>
        Public GroupOfMaterialUseInThisDocument As String = ""
    End Class

    Public Class DocumentTypeProperty_Data
        Public HasOrderAmountDocumentForPrefinish As Boolean
    End Class

    Public Class ListMaterialGroup_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
    End Class

    Public Class ListMaterialDept_Data
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
    End Class

    Public Class POSInventoryPOROModule
        Dim objDB As CDBUtil
        Dim objCnn As MySqlConnection
        Dim staffID As Integer
        Dim inventoryID As Integer
        Dim langID As Integer

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            Me.langID = langID
        End Sub

#Region "Prefinish Material Group, Dept"
        Public Function Material_ListPrefinishMaterialGroup(ByVal docData As Document_Data, ByVal listGroup As List(Of ListMaterialGroup_Data), ByRef errMsg As String) As Boolean
            ' -1 asks for every prefinish group, ordered by group name.
            Return ListPrefinish("g.MaterialGroupID, g.MaterialGroupName", -1, docData, listGroup, errMsg,
                                 Function(dr) New ListMaterialGroup_Data With {.MaterialGroupID = dr("MaterialGroupID"), .MaterialGroupName = dr("MaterialGroupName")})
        End Function

        Public Function Material_ListPrefinishMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Document_Data, ByVal listDept As List(Of ListMaterialDept_Data), ByRef errMsg As String) As Boolean
            ' Only the depts of the given group; -1 would list the depts of all groups.
            Return ListPrefinish("d.MaterialDeptID, d.MaterialDeptName", materialGroupID, docData, listDept, errMsg,
                                 Function(dr) New ListMaterialDept_Data With {.MaterialDeptID = dr("MaterialDeptID"), .MaterialDeptName = dr("MaterialDeptName")})
        End Function

        'Adds to the list the columns asked for, of the groups and depts that hold prefinish materials, by name;
        'materialGroupID -1 is every group, and docData.GroupOfMaterialUseInThisDocument, where set, lists the groups allowed
        Private Function ListPrefinish(Of T)(ByVal strColumns As String, ByVal materialGroupID As Integer, ByVal docData As Document_Data, ByVal list As List(Of T),
                                             ByRef errMsg As String, ByVal toItem As Func(Of DataRow, T)) As Boolean
            Try
                ' The join yields one row per prefinish material, so without DISTINCT a group with
                ' three such materials would appear three times. ORDER BY 2 sorts by the second
                ' selected column, the name. The "@p0 = -1 OR" and "@p1 = '' OR" forms let one
                ' statement serve both the filtered and unfiltered cases. strColumns is pasted
                ' into the SQL, so it comes only from the fixed literals above.
                list.AddRange(objDB.List("SELECT DISTINCT " & strColumns & " FROM materialgroup g" &
                    " INNER JOIN materialdept d ON d.MaterialGroupID = g.MaterialGroupID" &
                    " INNER JOIN materials m ON m.MaterialDeptID = d.MaterialDeptID" &
                    " WHERE m.IsPrefinish = 1 AND (@p0 = -1 OR g.MaterialGroupID = @p0)" &
                    " AND (@p1 = '' OR FIND_IN_SET(g.MaterialGroupID, @p1)) ORDER BY 2",
                    objCnn, materialGroupID, docData.GroupOfMaterialUseInThisDocument).Rows.Cast(Of DataRow).Select(toItem))
                Return True
            Catch ex As Exception
                ' A failing query throws before AddRange runs, so the list is left as it was.
                errMsg = ex.Message
                Return False
            End Try
        End Function
#End Region

        Public Function GetDocumentTypePropertyData(ByVal documentTypeID As Integer) As DocumentTypeProperty_Data
            Dim docTypeProperty As New DocumentTypeProperty_Data
            Dim dtTable As DataTable = objDB.List("SELECT HasOrderAmountDocumentForPrefinish FROM documenttypeproperty WHERE DocumentTypeID = @p0", objCnn, documentTypeID)
            ' With no row for the type, the flag keeps its default False.
            If dtTable.Rows.Count > 0 Then docTypeProperty.HasOrderAmountDocumentForPrefinish = CBool(dtTable.Rows(0)(0))
            Return docTypeProperty
        End Function

        'One row a material (a material and date where byDate is set) of the prefinish documents (type 12)
        'of the inventory from fromDate to toDate; "" as group, dept or code sets no filter. Amounts are in small units.
        Public Function PrefinishDocument_GetReportByMaterial(ByVal fromDate As Date, ByVal toDate As Date, ByVal inventoryID As Integer, ByVal materialGroup As String, ByVal materialDept As String,
                                                              ByVal materialCode As String, ByVal withOrderAmount As Boolean, ByVal byDate As Boolean) As DataTable
            ' The same text is added to SELECT, GROUP BY and ORDER BY, so each material and date
            ' pair becomes one row, sorted by code and then date. For example, a material used on
            ' 5 and 10 March yields two rows instead of one.
            Dim strDate As String = If(byDate, ", doc.DocumentDate", "")
            ' The inventoryID parameter, not the field, is the one bound to @p0. BETWEEN includes
            ' both ends, and .Date drops any time from the bounds. Detail amounts of 1500 and 500
            ' give TotalSmallAmount 2000; converting to large units is left to the caller.
            ' TotalOrderSmallAmount exists only when withOrderAmount is True.
            Return objDB.List("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, m.UnitLargeName, m.UnitLargeRatio, m.UnitSmallRatio" & strDate &
                ", SUM(dd.Amount) AS TotalSmallAmount" & If(withOrderAmount, ", SUM(dd.OrderAmount) AS TotalOrderSmallAmount", "") &
                " FROM document doc INNER JOIN docdetail dd ON dd.DocumentID = doc.DocumentID" &
                " INNER JOIN materials m ON m.MaterialID = dd.MaterialID" &
                " INNER JOIN materialdept d ON d.MaterialDeptID = m.MaterialDeptID" &
                " WHERE doc.DocumentTypeID = 12 AND doc.InventoryID = @p0 AND doc.DocumentDate BETWEEN @p1 AND @p2" &
                " AND (@p3 = '' OR d.MaterialGroupID = @p3) AND (@p4 = '' OR m.MaterialDeptID = @p4)" &
                " AND (@p5 = '' OR m.MaterialCode LIKE CONCAT('%', @p5, '%'))" &
                " GROUP BY m.MaterialID" & strDate & " ORDER BY m.MaterialCode" & strDate,
                objCnn, inventoryID, fromDate.Date, toDate.Date, materialGroup, materialDept, materialCode)
        End Function

    End Class
End Namespace
