Imports System.Data
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports Xunit

' Drives the page that start.sh serves, over HTTP as a browser does, on rows of its own in MariaDB.
Public Class ProductSettingTests

    Const PageUrl As String = "http://127.0.0.1:8080/productsetting.aspx"
    Shared ReadOnly objClient As New HttpClient()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this resets every table the page reads before
    ''' each test. Group 3, department 43 and product 413 carry a 1 in their last column, and the
    ''' tests expect them never to be shown. Departments 41 and 42 start with one ticked product
    ''' each.
    ''' </summary>
    Public Sub New()
        sqlExecute("DELETE FROM productgroup; DELETE FROM productdept; DELETE FROM products; DELETE FROM Zenvovex_ProductSetting;" &
            "INSERT INTO productgroup VALUES (1,'G1','ระบบ',0),(2,'G2','ระบบ',0),(3,'G3','ลบแล้ว',1),(4,'G4','เครื่องดื่ม',0),(5,'G5','ว่าง',0),(6,'G6','ขนม',0);" &
            "INSERT INTO productdept VALUES (41,4,'D41','กาแฟ',0),(42,4,'D42','ชา',0),(43,4,'D43','ลบแล้ว',1),(61,6,'D61','เค้ก',0);" &
            "INSERT INTO products VALUES (411,41,'P411','ลาเต้ <b>',0),(412,41,'P412','มอคค่า',0),(413,41,'P413','เลิกขาย',1),(414,41,'P414','เอสเปรสโซ',0),(421,42,'P421','ชาเขียว',0),(611,61,'P611','ชีสเค้ก',0);" &
            "INSERT INTO Zenvovex_ProductSetting VALUES (41,412),(42,421);")
    End Sub

    <Fact>
    Public Sub OpenShowsGroupsAndTheFirstGroupsDepartmentsAndProducts()
        Dim html = getPage()
        ' Groups 1 and 2 are absent as well as group 3. Each option's text is the code and the
        ' name joined by a colon.
        Assert.Equal({"4:G4:เครื่องดื่ม", "5:G5:ว่าง", "6:G6:ขนม"}, getOptions(html, "ddlProductGroup"))
        Assert.Equal({"41:D41:กาแฟ", "42:D42:ชา"}, getOptions(html, "ddlProductDept"))
        ' The page HTML-encodes product names, and 412 is ticked from its stored setting.
        Assert.Equal({"41|411 P411 ลาเต้ &lt;b&gt; ", "41|412 P412 มอคค่า checked", "41|414 P414 เอสเปรสโซ "}, getRows(html))
    End Sub

    <Fact>
    Public Sub OpenWithNoGroupsShowsThePlaceholders()
        ' Only groups 1 and 2 remain, so both lists fall back to their single placeholder option.
        sqlExecute("DELETE FROM productgroup WHERE productgroupid>2")
        Dim html = getPage()
        Assert.Equal({"-1:--เลือกกลุ่มสินค้า--"}, getOptions(html, "ddlProductGroup"))
        Assert.Equal({"-1:--เลือกหมวดสินค้า--"}, getOptions(html, "ddlProductDept"))
        Assert.Empty(getRows(html))
    End Sub

    <Fact>
    Public Sub ChoosingAGroupShowsItsDepartmentsOrThePlaceholder()
        ' The posted department 41 belongs to group 4, so it is stale. The page must rebuild the
        ' departments from group 6 and list the products of that group's first department, 61.
        Dim html = postBack(getPage(), "ddlProductGroup", "ddlProductGroup=6", "ddlProductDept=41")
        Assert.Equal({"61:D61:เค้ก"}, getOptions(html, "ddlProductDept"))
        Assert.Equal({"61|611 P611 ชีสเค้ก "}, getRows(html))
        ' Group 5 has no departments, so the product table must come out empty rather than keep
        ' group 6's rows.
        html = postBack(html, "ddlProductGroup", "ddlProductGroup=5", "ddlProductDept=61")
        Assert.Equal({"-1:--เลือกหมวดสินค้า--"}, getOptions(html, "ddlProductDept"))
        Assert.Empty(getRows(html))
    End Sub

    <Fact>
    Public Sub ChoosingADepartmentShowsItsProducts()
        Dim html = postBack(getPage(), "ddlProductDept", "ddlProductGroup=4", "ddlProductDept=42")
        Assert.Equal({"42|421 P421 ชาเขียว checked"}, getRows(html))
    End Sub

    <Fact>
    Public Sub SavingReplacesTheDepartmentsSettingsWithTheTickedOnes()
        ' An empty target plus the button's field counts as a button click. Department 41's
        ' settings are replaced, while department 42's row is untouched.
        Dim html = postBack(getPage(), "", "ddlProductGroup=4", "ddlProductDept=41", "chk=41|411", "chk=41|414", "btnSaveProduct=บันทึก")
        Assert.Equal({"41:411", "41:414", "42:421"}, getSettings())
        Assert.Equal({"41|411 P411 ลาเต้ &lt;b&gt; checked", "41|412 P412 มอคค่า ", "41|414 P414 เอสเปรสโซ checked"}, getRows(html))
        ' Posting no ticks removes every setting of department 41.
        postBack(html, "", "ddlProductGroup=4", "ddlProductDept=41", "btnSaveProduct=บันทึก")
        Assert.Equal({"42:421"}, getSettings())
    End Sub

    <Fact>
    Public Sub ChoosingAPageShowsItsRowsAndAPagePastTheEndShowsTheLast()
        sqlExecute("DELETE FROM products; INSERT INTO products VALUES " &
            String.Join(",", Enumerable.Range(1, 1201).Select(Function(i) "(" & i & ",41,'P" & i & "','สินค้า',0)")))
        ' With 1201 products and 500 rows to a page, the pages hold 500, 500 and 201 rows. Page 2
        ' therefore starts at product 501.
        Dim html = postBack(getPage(), "", "ddlProductGroup=4", "ddlProductDept=41", "ddlDisplay=2")
        Assert.Equal(500, getRows(html).Length)
        Assert.StartsWith("41|501 ", getRows(html)(0))
        ' Saving on page 2 replaces that page's settings alone: 412, ticked on page 1, stays.
        html = postBack(html, "", "ddlProductGroup=4", "ddlProductDept=41", "ddlDisplay=2", "chk=41|501", "btnSaveProduct=บันทึก")
        Assert.Equal({"41:412", "41:501", "42:421"}, getSettings())
        ' Page 9 does not exist, so the page clamps to the last page, 3: 201 rows from product
        ' 1001, with 3 selected in the list.
        html = postBack(html, "", "ddlProductGroup=4", "ddlProductDept=41", "ddlDisplay=9")
        Assert.Equal(201, getRows(html).Length)
        Assert.StartsWith("41|1001 ", getRows(html)(0))
        Assert.Contains("<option value=""3"" selected=""selected"">3</option>", html)
    End Sub

#Region "Helpers"

    Private Shared Function getPage() As String
        Return objClient.GetStringAsync(PageUrl).Result
    End Function

    ' Posts the page's hidden fields, the table's among them, with the given target and "name=value" fields, as the browser's form does.
    Private Shared Function postBack(ByVal html As String, ByVal eventTarget As String, ParamArray fields As String()) As String
        Dim formData As New List(Of KeyValuePair(Of String, String))
        ' Collects every hidden input, the view state among them, so the server can restore the
        ' page it rendered.
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""(\w+)""[^>]*? value=""([^""]*)""")
            ' The old target is skipped so that exactly one __EVENTTARGET is posted, the one given
            ' below.
            If m.Groups(1).Value <> "__EVENTTARGET" Then formData.Add(New KeyValuePair(Of String, String)(m.Groups(1).Value, m.Groups(2).Value))
        Next
        formData.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", eventTarget))
        For Each field In fields
            ' Only the text before the first "=" and the text between it and any second one are
            ' kept, so a value must not itself contain "=". Repeated names such as "chk" are
            ' posted once each, as checkboxes are.
            formData.Add(New KeyValuePair(Of String, String)(field.Split("="c)(0), field.Split("="c)(1)))
        Next
        Dim objResponse = objClient.PostAsync(PageUrl, New FormUrlEncodedContent(formData)).Result
        ' On failure the server's response body becomes the assertion message.
        Assert.True(objResponse.IsSuccessStatusCode, objResponse.Content.ReadAsStringAsync().Result)
        Return objResponse.Content.ReadAsStringAsync().Result
    End Function

    ' "value:text" of each option of a server select list.
    Private Shared Function getOptions(ByVal html As String, ByVal name As String) As String()
        ' Singleline lets ".*?" cross line breaks, and the lazy match stops at this list's own
        ' closing tag.
        Dim strSelect = Regex.Match(html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(strSelect, "<option.*?value=""([^""]*)"">([^<]*)</option>").Select(Function(m) m.Groups(1).Value & ":" & m.Groups(2).Value).ToArray()
    End Function

    ' "value code name checked" of each product row of the table.
    Private Shared Function getRows(ByVal html As String) As String()
        ' The checked group is optional. An unticked row therefore yields an empty last part,
        ' which leaves the trailing space seen in the expected strings.
        Return Regex.Matches(html, "name=""chk"" value=""([^""]*)"" (checked)?></td><td>([^<]*)</td><td>([^<]*)</td>").
            Select(Function(m) m.Groups(1).Value & " " & m.Groups(3).Value & " " & m.Groups(4).Value & " " & m.Groups(2).Value).ToArray()
    End Function

    Private Shared Function getSettings() As String()
        Dim dtResult As New DataTable()
        ' Reads the table directly, not through the page, to check what a save actually stored.
        Using objCnn As New MySqlConnection(ConnectionString)
            Call New MySqlDataAdapter("SELECT productdeptid,productid FROM Zenvovex_ProductSetting ORDER BY productdeptid,productid", objCnn).Fill(dtResult)
        End Using
        Return dtResult.Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)}:{r(1)}").ToArray()
    End Function

    ''' <summary>
    ''' Runs several ";"-separated statements in one command, as the constructor's reset needs.
    ''' </summary>
    Private Shared Sub sqlExecute(ByVal strSQL As String)
        Using objCnn As New MySqlConnection(ConnectionString)
            objCnn.Open()
            Call New MySqlCommand(strSQL, objCnn).ExecuteNonQuery()
        End Using
    End Sub

    Const ConnectionString As String = "server=localhost;database=pos;uid=pos;pwd=pos;SslMode=Disabled;CharSet=utf8mb4"

#End Region

End Class
