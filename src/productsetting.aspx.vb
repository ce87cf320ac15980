' Lets a user pick a product group and a department, then tick which of that department's products
' have rows in Zenvovex_ProductSetting, and saves those ticks. Page_Load opens the connection and,
' on first load, fills the group list, then the department list, then the product grid, because
' each step reads the SelectedValue that the step before it set. getProduct builds the grid as raw
' HTML, 500 rows per page, and insertProduct reads back the checkbox values it wrote. The change
' handlers rebuild only the lists below the one that changed.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.HttpRequest
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports System.Web.Mail
Imports pRoMiSeLanguage
Imports POSMySQL
Imports System.Web.HttpServerUtility
Imports System.Text

Partial Public Class Inventory_ProductSetting
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' objCnn is replaced by a fresh connection in Page_Load on every request, and every query on
    ''' the page goes through it.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySqlConnection
    Dim ListLangData As New List(Of Language_Data)
    Dim IPServer As String = ""
    Dim DBName As String = ""
    Dim checkConHQ As Boolean = True
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckHQ As String = ""

#Region "Page Load"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        objCnn = objDB.EstablishConnection

        If Not IsPostBack Then
            getProductGroup()
            ' When no group exists, the placeholder value -1 flows down, so the department and
            ' product queries find nothing and the grid renders empty with no page options.
            getProductDept(CInt(ddlProductGroup.SelectedValue))
            getProduct(CInt(ddlProductDept.SelectedValue))
        ElseIf Request.Form("__EVENTTARGET") = "" Then
            ' The plain select ddlDisplay posts with no server event, so the chosen page is built here.
            getProduct(CInt(ddlProductDept.SelectedValue))
        End If

    End Sub

    Public Sub insertProduct()
        Dim str As String()
        Dim temp As String()
        Dim selectstring = ""
        Dim strSQL As New StringBuilder
        ' Request.Form joins the values of all ticked boxes named "chk" with commas, as in
        ' "7|101,7|105". Unticked boxes are not posted at all.
        selectstring = Request.Form("chk")
        If selectstring <> "" Then
            ' The rows of the products on the shown page (posted as "shown") are deleted first in
            ' the same command, so the posted ticks become that page's list and other pages keep theirs.
            strSQL.Append("DELETE FROM Zenvovex_ProductSetting WHERE productdeptid=" & CInt(ddlProductDept.SelectedValue) & " AND FIND_IN_SET(productid,@shown);")
            str = selectstring.Split(",")
            For i As Integer = 0 To str.Length - 1
                ' For "7|105", Split gives "7" and "105", and Val with CLng turns them into 7 and
                ' 105. The first pair opens the INSERT and later pairs append tuples, giving one
                ' statement such as VALUES(7,101),(7,105).
                temp = str(i).Split("|")
                If i = 0 Then
                    strSQL.Append("INSERT INTO Zenvovex_ProductSetting(productdeptid,productid)VALUES(" & CLng(Val(temp(0))) & "," & CLng(Val(temp(1))) & ")")
                Else
                    strSQL.Append(",(" & CLng(Val(temp(0))) & "," & CLng(Val(temp(1))) & ")")
                End If

            Next
            If strSQL.ToString() <> "" Then
                ' @shown is the hidden "shown" values joined with commas, which is the comma-list
                ' form FIND_IN_SET searches.
                objDB.sqlExecute(strSQL.ToString, objCnn, New MySqlParameter("@shown", Request.Form("shown")))
            End If
        Else
            ' With nothing ticked only the delete runs, which clears the shown page.
            strSQL.Append("DELETE FROM Zenvovex_ProductSetting WHERE productdeptid=" & CInt(ddlProductDept.SelectedValue) & " AND FIND_IN_SET(productid,@shown);")
            If strSQL.ToString() <> "" Then
                objDB.sqlExecute(strSQL.ToString, objCnn, New MySqlParameter("@shown", Request.Form("shown")))
            End If
        End If
    End Sub

#End Region

#Region "GetData"

    Public Sub getProduct(ByVal productDeptId As Integer)
        Dim strSQL As String = ""
        Dim dtResult As New DataTable()
        Dim dtSetting As New DataTable()
        strSQL = "SELECT productdeptid,productid, productcode ,productname FROM products WHERE deleted=0 AND productdeptid=" & productDeptId
        dtResult = objDB.List(strSQL, objCnn)
        strSQL = "SELECT * FROM Zenvovex_ProductSetting"
        ' The whole setting table is loaded, and a box is ticked by matching productid alone,
        ' whatever department the stored row carries.
        dtSetting = objDB.List(strSQL, objCnn)

        Dim strFilter As String = ""
        Dim displayPage As Int32

        ' The select lives inside the grid, so after a department change the previous page number
        ' is still posted; it is clamped to the new page count below. It is absent only when no
        ' grid was posted, which gives page 1.
        If IsNothing(Request.Form("ddlDisplay")) Then
            displayPage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            displayPage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            displayPage = CInt(Request.QueryString("ddlDisplay"))
        End If

        Dim Maxdisplay As Integer = 500 '*** จำนวนรายการที่แสดง
        Dim TotalRows As Integer = 0
        Dim Pages As Integer = 0
        Dim StartRows As Integer = 0
        Dim EndRows As Integer = 0
        Dim k As Integer = 0
        Dim strBuild As New StringBuilder
        strBuild.Append("<table class=""adminlist"" cellspacing""1"">")
        strBuild.Append("<thead>")
        strBuild.Append("<tr style=""height:30px;"">")
        strBuild.Append("<th style=""width:5%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></th>")
        strBuild.Append("<th nowrap=""nowrap"" style=""width:15%;"">รหัสสินค้า</th>")
        strBuild.Append(" <th nowrap=""nowrap"">ชื่อสินค้า</th>")

        strBuild.Append("</tr>")
        strBuild.Append("<thead>")
        strBuild.Append("<tbody>")
        If dtResult.Rows.Count > 0 Then
            TotalRows = dtResult.Rows.Count
            ' For example, 1203 rows gives Ceiling(2.406) = 3 pages. Page 2 then covers rows 500
            ' to 999, and page 3 covers rows 1000 to 1202.
            Pages = CInt(Math.Ceiling(TotalRows / Maxdisplay)) 'แปลงเป็น int
            ' A page past the end is pulled back to the last page. With 3 pages, a request for
            ' page 5 shows rows 1000 onward and marks option 3 as selected.
            If displayPage > Pages Then
                displayPage = Pages
                StartRows = (Pages - 1) * Maxdisplay
            Else
                StartRows = (displayPage - 1) * Maxdisplay 'หน้าที่ต้องการ
            End If
            If displayPage = Pages Then 'หน้าสุดท้าย
                EndRows = TotalRows - 1
            Else
                EndRows = StartRows + (Maxdisplay - 1)
            End If
            For i As Integer = StartRows To EndRows
                ' k flips on every row, so the classes alternate row1, row0, row1 for striping.
                If k = 0 Then
                    strBuild.Append("<tr class=""row1"" >")
                    k = 1
                Else
                    strBuild.Append("<tr class=""row0"" >")
                    k = 0
                End If

                Dim arrfind As DataRow()
                Dim strch = ""
                strFilter = "productid=" & dtResult.Rows(i)("productid")
                arrfind = dtSetting.Select(strFilter)
                ' GetUpperBound(0) is -1 for an empty match array, so any matching setting row
                ' ticks the box.
                If arrfind.GetUpperBound(0) >= 0 Then
                    strch = "checked"
                Else
                    strch = ""
                End If
                ' The name "chk" and the value "deptid|productid" are the format insertProduct
                ' parses, so change both together; "shown" tells it which products this page holds.
                strBuild.Append("<td s style=""text-align:center""><input type=""hidden"" name=""shown"" value=""" & dtResult.Rows(i)("productid") & """><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & dtResult.Rows(i)("productdeptid") & "|" & dtResult.Rows(i)("productid") & """ " & strch & "></td>")
                ' Code and name are HTML-encoded before they go into the markup. The checkbox
                ' values above are numeric ids.
                strBuild.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(i)("ProductCode"))) & "</td>")
                strBuild.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(i)("ProductName"))) & "</td>")

                strBuild.Append("</tr>")
            Next
        End If
        strBuild.Append("</tbody>")
        strBuild.Append("<tfoot>")
        strBuild.Append("<tr>")
        strBuild.Append("<td colspan=""3"">")
        strBuild.Append("<div class=""pagination"">")
        strBuild.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        ' With zero rows, Pages stays 0 and the select is rendered with no options.
        For i As Integer = 1 To Pages
            If i = displayPage Then
                strBuild.Append("<option value=""" & i & """ selected=""selected"">" & i & "</option>")
            Else
                strBuild.Append("<option value=""" & i & """>" & i & "</option>")
            End If
        Next
        strBuild.Append("</select>")


        strBuild.Append("</div>")

        strBuild.Append("</td>")
        strBuild.Append("</tr>")
        strBuild.Append("</tfoot>")
        strBuild.Append("</table>")
        ' The grid reaches the page only through this InnerHtml, so every caller must finish with
        ' getProduct for the table to show.
        responseText.InnerHtml = strBuild.ToString()
    End Sub

    Public Sub getProductDept(ByVal productGroupID As Integer)

        Dim strSQL As String = ""
        Dim dtResult As New DataTable()
        strSQL = "SELECT productdeptid,CONCAT(productdeptcode,':',productdeptname)AS deptname FROM productdept WHERE deleted=0 AND productgroupid=" & productGroupID
        dtResult = objDB.List(strSQL, objCnn)

        ' Clearing matters for the placeholder branch, which inserts instead of binding, so
        ' without it the previous group's departments would remain.
        ddlProductDept.Items.Clear()

        If dtResult.Rows.Count > 0 Then
            ddlProductDept.DataTextField = "deptname"
            ddlProductDept.DataValueField = "productdeptid"
            ddlProductDept.DataSource = dtResult
            ddlProductDept.DataBind()
        Else
            ddlProductDept.Items.Insert(0, "--เลือกหมวดสินค้า--")
            ' The -1 value lets callers run CInt on SelectedValue even when the list holds only
            ' the placeholder.
            ddlProductDept.Items(0).Value = CInt(-1)
        End If

    End Sub

    Public Sub getProductGroup()
        Dim strSQL As String = ""
        Dim dtResult As New DataTable()
        ' Groups 1 and 2 are always left out of the list. This list is not cleared, since it is
        ' filled only on first load.
        strSQL = "SELECT productgroupid,CONCAT(productgroupcode,':',productgroupname)AS groupname FROM productgroup WHERE deleted=0 and productgroupid not in(1,2)"
        dtResult = objDB.List(strSQL, objCnn)
        If dtResult.Rows.Count > 0 Then
            ddlProductGroup.DataTextField = "groupname"
            ddlProductGroup.DataValueField = "productgroupid"
            ddlProductGroup.DataSource = dtResult
            ddlProductGroup.DataBind()
        Else
            Me.ddlProductGroup.Items.Insert(0, "--เลือกกลุ่มสินค้า--")
            Me.ddlProductGroup.Items(0).Value = CInt(-1)
        End If
    End Sub

    Protected Sub ddlProductGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProductGroup.SelectedIndexChanged
        ' After rebinding, the first department of the new group is selected, so the grid switches
        ' to that department's products.
        getProductDept(CInt(ddlProductGroup.SelectedValue))
        getProduct(CInt(ddlProductDept.SelectedValue))
    End Sub

#End Region

    Protected Sub btnSaveProduct_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveProduct.Click
        ' The insert runs before the redraw so the ticks shown afterwards come from the rows just
        ' saved.
        insertProduct()
        getProduct(CInt(ddlProductDept.SelectedValue))
    End Sub

    Protected Sub ddlProductDept_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlProductDept.SelectedIndexChanged
        getProduct(CInt(ddlProductDept.SelectedValue))
    End Sub
End Class
