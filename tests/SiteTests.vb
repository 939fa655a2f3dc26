Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

Public Class SiteTests
    ' MD5 of "secret" and the salt, as Login.aspx.vb's EnCryptPassword computes it.
    Const Secret As String = "4a5030e5e322905323832ebab510bf07"

    ''' <summary>
    ''' Runs once, before the first test of the class, so every test reads the same seeded rows and
    ''' none of them may change data. The seed holds users PO1 (active, group U), admin (active,
    ''' group A) and old (inactive), and documents D1 and D2 of PO1 and D3 of XX1.
    ''' </summary>
    Shared Sub New()
        ' The en-US culture keeps the date string on the Gregorian calendar, whatever the culture
        ' of the machine.
        Dim today As String = DateTime.Now.ToString("yyyyMMdd", New Globalization.CultureInfo("en-US"))
        Using cn As New SqlConnection("Server=127.0.0.1;uid=DB_USER;pwd=DB_PASSWORD;database=mvldb")
            ' Each batch deletes before it inserts, so every run starts from the same tables. R2
            ' carries status '9' and R1 carries '1', and the tests expect D2 (Steel) to stay out
            ' of PO1's List All.
            Dim cmd As New SqlCommand(
                "DELETE FROM TbUsers; DELETE FROM TbRoutes; DELETE FROM TbRoutesIT; DELETE FROM TbTransLOGS;" &
                "INSERT INTO TbUsers VALUES ('PO1', 'Somchai', @Secret, 1, 'U'), ('admin', 'Admin', @Secret, 1, 'A'), ('old', 'Old', @Secret, 0, 'U');" &
                "INSERT INTO TbRoutes VALUES ('R1', '1'), ('R2', '9');" &
                "INSERT INTO TbRoutesIT VALUES ('D1', 'R1', 'Cement', 'PO1', 'Somchai Co.', 'Bangkok', '021234567')," &
                " ('D2', 'R2', 'Steel', 'PO1', NULL, NULL, NULL), ('D3', 'R1', 'Sand', 'XX1', NULL, NULL, NULL);" &
                "INSERT INTO TbTransLOGS VALUES (1, 'D1', @Early, 'Loaded', 'W1'), (2, 'D1', @Late, 'Delivered', 'W2')," &
                " (3, 'D3', @Yesterday, 'Unloaded', 'W1'), (4, 'D2', @Early, 'Picked', 'W3');", cn)
            cmd.Parameters.AddWithValue("@Secret", Secret)
            ' D1 gets two logs today, Loaded at 08:00 and Delivered at 17:00, while D3's only log
            ' is yesterday. So a list of today's last log per document shows Delivered and Picked,
            ' but not Loaded or Unloaded.
            cmd.Parameters.AddWithValue("@Early", today & " 08:00")
            cmd.Parameters.AddWithValue("@Late", today & " 17:00")
            cmd.Parameters.AddWithValue("@Yesterday", DateTime.Now.AddDays(-1).ToString("yyyyMMdd", New Globalization.CultureInfo("en-US")) & " 17:00")
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Each call builds a new Browser with its own cookie container, so every result is a separate,
    ''' independent session.
    ''' </summary>
    Private Shared Function LoggedIn(ByVal userID As String) As Browser
        Dim user As New Browser()
        user.LogIn(userID, "secret")
        Return user
    End Function

    <Fact>
    Public Sub TrackWithoutLoggingIn()
        Dim visitor As New Browser()
        Assert.Contains(">LOGIN<", visitor.Open("Default.aspx"))
        Dim page As String = visitor.Submit("Default.aspx", "txtARCode", "PO1", "txtDocNo", "D1", "btnOK", "OK")
        Assert.Contains("id=""lblDocNo"">D1<", page)
        ' These values come from D1's TbRoutesIT row: the customer code in brackets, then company,
        ' city and phone.
        Assert.Contains("id=""lblAR"">[PO1] Somchai Co. Bangkok โทร.021234567<", page)
        Assert.Contains("id=""lblTitles"">Cement<", page)
        Assert.Contains("วันที่-เวลา", page)
        Assert.Contains("Loaded", page)
        Assert.Contains("Delivered", page)
    End Sub

    <Fact>
    Public Sub TrackWithoutLoggingInNeedsBothFieldsAndAMatchingPair()
        Dim visitor As New Browser()
        visitor.Open("Default.aspx")
        ' An empty document number gets the message asking for both fields.
        Assert.Contains("ป้อนรหัสลูกค้า & เลขที่ใบส่งของ", visitor.Submit("Default.aspx", "txtARCode", "PO1", "txtDocNo", "", "btnOK", "OK"))
        ' D3 exists but belongs to XX1, so the pair PO1/D3 fails and none of D3's goods or logs
        ' may appear.
        Dim page As String = visitor.Submit("Default.aspx", "txtARCode", "PO1", "txtDocNo", "D3", "btnOK", "OK")
        Assert.Contains("ไม่พบรหัสลูกค้า & เลขที่ใบส่งของ", page)
        Assert.DoesNotContain("Sand", page)
        Assert.DoesNotContain("Unloaded", page)
    End Sub

    <Fact>
    Public Sub LogIn()
        Dim page As String = New Browser().LogIn("PO1", "secret")
        Assert.Contains("[Somchai]", page)
        Assert.Contains(">LOGOUT<", page)
        Assert.Contains("List All", page)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrInactiveUserStaysAnonymous()
        ' Covers two cases: PO1 with a wrong password, and old with the right password but an
        ' active flag of 0.
        For Each page As String In {New Browser().LogIn("PO1", "wrong"), New Browser().LogIn("old", "secret")}
            Assert.Contains(">LOGIN<", page)
            Assert.DoesNotContain("List All", page)
        Next
    End Sub

    <Fact>
    Public Sub TrackWhileLoggedIn()
        Dim user As Browser = LoggedIn("PO1")
        ' Once logged in, only txtDocNo is posted; an empty one gets its own prompt.
        Assert.Contains("ป้อนเลขที่ใบส่งของ", user.Submit("Default.aspx", "txtDocNo", "", "btnOK", "OK"))
        Assert.Contains("Delivered", user.Submit("Default.aspx", "txtDocNo", "D1", "btnOK", "OK"))
        ' Group U users are customers: another customer's document stays hidden from them, not from staff.
        Dim page As String = user.Submit("Default.aspx", "txtDocNo", "D3", "btnOK", "OK")
        Assert.Contains("ไม่พบรหัสลูกค้า & เลขที่ใบส่งของ", page)
        Assert.DoesNotContain("Sand", page)
        Assert.DoesNotContain("Unloaded", page)
        ' admin is in group A, so D3 is shown even though it belongs to another customer.
        page = LoggedIn("admin").Submit("Default.aspx", "txtDocNo", "D3", "btnOK", "OK")
        Assert.Contains("id=""lblDocNo"">D3<", page)
        Assert.Contains("Unloaded", page)
    End Sub

    <Fact>
    Public Sub ListAllShowsTheUsersOpenRoutes()
        Dim page As String = LoggedIn("PO1").Submit("Default.aspx", "btnListALL", "List All")
        Assert.Contains("สถานะ", page)
        Assert.Contains("ระหว่างจัดสินค้าขึ้นรถ", page)
        Assert.Contains("Cement", page)
        Assert.DoesNotContain("Steel", page)
        Assert.DoesNotContain("Sand", page)
        ' Once the session has expired, the button still shown leads back to the anonymous page.
        Dim expired As New Browser() With {.Page = LoggedIn("PO1").Page}
        Assert.Contains(">LOGIN<", expired.Submit("Default.aspx", "btnListALL", "List All"))
    End Sub

    <Fact>
    Public Sub ListAllShowsTodaysLastLogOfEachDocument()
        ' admin sees every document's latest log of today, unlike PO1, whose list is limited to
        ' its own open routes.
        Dim page As String = LoggedIn("admin").Submit("Default.aspx", "btnListALL", "List All")
        Assert.Contains("#คลัง", page)
        Assert.Contains("Delivered", page)
        Assert.Contains("Picked", page)
        Assert.DoesNotContain("Loaded", page)
        Assert.DoesNotContain("Unloaded", page)
    End Sub

    <Fact>
    Public Sub LogOut()
        Dim user As New Browser()
        Assert.Contains("href=""Logout.aspx"">LOGOUT<", user.LogIn("PO1", "secret"))
        Dim page As String = user.Open("Logout.aspx")
        Assert.Contains(">LOGIN<", page)
        Assert.DoesNotContain("List All", page)
    End Sub

    <Fact>
    Public Sub ExcelLookup()
        Dim visitor As New Browser()
        ' %20 puts spaces around A001, and a match is still expected. Z999 is expected to show Not
        ' Found.
        Assert.Contains(">Delivered<", visitor.Open("Home/Index?input=%20A001%20"))
        Assert.Contains(">Not Found<", visitor.Open("Home/Index?input=Z999"))
        Dim workbook As String = "../../../../src/Reports/Tracking.xlsx"
        ' The relative path climbs from the test's working directory to the workbook. Moving it
        ' away makes the lookup fail with the error page, and Finally puts it back so later runs
        ' still find it.
        File.Move(workbook, workbook & ".moved")
        Try
            Assert.Contains("<h1>Error</h1>", New Browser().Open("Home/Index?input=A001"))
        Finally
            File.Move(workbook & ".moved", workbook)
        End Try
    End Sub
End Class
