Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Globalization

Namespace Tracking
Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set when the page instance is created, so it is recomputed on each request. It is an
    ''' eight-digit year-month-day string in a fixed culture, so the digits do not depend on the
    ''' server's calendar settings. btnListALL compares it with the first eight characters of
    ''' TbTransLOGS.LogDate.
    ''' </summary>
    Dim LogDate As String = DateTime.Now.ToString("yyyyMMdd", _
    New System.Globalization.CultureInfo("en-US"))

    ''' <summary>
    ''' On the first load, a signed-in session locks the customer-code box and shows the logout link
    ''' and the list-all button. An anonymous visitor gets an editable code box with preset sample
    ''' values. On postback only the header labels of signed-in users are refreshed, and control
    ''' values carry over through ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not Page.IsPostBack) Then
            If Not Session("UserID") Is Nothing Then
                txtARCode.Text = ""
                txtARCode.Enabled = False
                lblUserName.Text = "[" & Session("UserName").ToString & "]"
                HyperLink1.Text = "LOGOUT"
                HyperLink1.NavigateUrl = "Logout.aspx"
                '-------
                btnListALL.Visible = True
                ' UserGroup is read without a null check. Login.btnSubmit_Click sets UserID,
                ' UserName and UserGroup together, so UserGroup is present whenever UserID is.
                If Session("UserGroup").ToString = "U" Then
                    lblToday.Visible = False
                Else
                    lblToday.Visible = True
                    lblToday.Text = "[" & LogDate & "]"
                End If
            Else
                ' UserID is already Nothing on this branch. These lines clear any UserName or
                ' UserGroup left over in the session.
                Session("UserID") = Nothing
                Session("UserName") = Nothing
                Session("UserGroup") = Nothing
                '-------
                txtARCode.Enabled = True
                txtARCode.Text = "PO1"
                txtDocNo.Text = "01570115-2942"
                '-------
                HyperLink1.Text = "LOGIN"
                HyperLink1.NavigateUrl = "Login.aspx"
                lblUserName.Text = ""
                lblToday.Text = "[" & LogDate & "]"
                btnListALL.Visible = False
            End If
        Else
            If Not Session("UserID") Is Nothing Then
                lblUserName.Text = "[" & Session("UserName").ToString & "]"
                HyperLink1.Text = "LOGOUT"
                HyperLink1.NavigateUrl = "Logout.aspx"
                '-------
                btnListALL.Visible = True
                lblToday.Text = "[" & LogDate & "]"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the products whose name starts with X. The parameter is joined to '%' inside the SQL,
    ''' so wildcard characters typed in X still act as patterns. For example, "Ch" matches every
    ''' name beginning with Ch.
    ''' </summary>
    Private Sub GetProducts(ByVal X As String)
        Dim da As New SqlDataAdapter("select * from products  where productname like @X + '%'", DataExporter.SqlCon)
        da.SelectCommand.Parameters.AddWithValue("@X", X)
        Dim dt As New DataTable
        da.Fill(dt)
        GridView1.DataSource = dt
        GridView1.DataBind()
    End Sub

    Private Sub GetHeading(ByVal ArCode As String, ByVal DocNo As String)
        Dim SQL As String = ""
        ' Signed-in users outside group "U" may open any document by DocNo alone. Everyone else
        ' must also match ARCode, and for signed-in "U" users that value is their UserID, passed
        ' in by btnOK_Click.
        If Not Session("UserID") Is Nothing AndAlso Session("UserGroup").ToString <> "U" Then
            SQL = "SELECT DocNo, Titles, ARCode, ARName1, ARBillAddress, ARTelePhone FROM  mvldb.dbo.TbRoutesIT WHERE (DocNo = @DocNo);"
        Else
            SQL = "SELECT DocNo, Titles, ARCode, ARName1, ARBillAddress, ARTelePhone FROM  mvldb.dbo.TbRoutesIT WHERE (DocNo = @DocNo) AND (ARCode = @ArCode)"
        End If
        Using cn As New SqlConnection(DataExporter.SqlCon)
            Dim cmd As New SqlCommand(SQL, cn)
            cmd.Parameters.AddWithValue("@DocNo", DocNo)
            ' Both parameters are added every time, so the same command object serves either query
            ' text.
            cmd.Parameters.AddWithValue("@ArCode", ArCode)
            cn.Open()
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            ' Only the first matching row is used. A filled lblDocNo is the success signal that
            ' btnOK_Click checks before it loads the logs.
            If dr.Read Then
                lblDocNo.Text = dr("DocNo").ToString
                ' ARCode is assumed non-null. The name, address and telephone are each appended,
                ' space-separated, only when the column is not DBNull.
                Dim ARDetail As String = "[" & CStr(dr("ARCode")) & "]"
                If Not dr("ARName1") Is DBNull.Value Then ARDetail = ARDetail & " " & dr("ARName1").ToString
                If Not dr("ARBillAddress") Is DBNull.Value Then ARDetail = ARDetail & " " & dr("ARBillAddress").ToString
                If Not dr("ARTelePhone") Is DBNull.Value Then ARDetail = ARDetail & " โทร." & dr("ARTelePhone").ToString
                lblAR.Text = ARDetail
                lblTitles.Text = dr("Titles").ToString
                lblStatus.Text = ""
            Else
                ' On a miss lblDocNo stays empty, because btnOK_Click cleared it, so non-staff
                ' users get no log grid.
                lblStatus.Text = "ไม่พบรหัสลูกค้า & เลขที่ใบส่งของ"
            End If
            dr.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Binds every log row of the document. The two-column result lands in the last branch of
    ''' GridView1_RowDataBound.
    ''' </summary>
    Private Sub GetLogs(ByVal DocNo As String)
        Dim SQL As String = "SELECT   LogDate, LogTitle FROM  mvldb.dbo.TbTransLOGS WHERE (DocNo = @DocNo);"
        Using da As New SqlDataAdapter(SQL, DataExporter.SqlCon)
            da.SelectCommand.Parameters.AddWithValue("@DocNo", DocNo)
            Dim dt As New DataTable
            da.Fill(dt)
            GridView1.DataSource = dt
            GridView1.DataBind()
        End Using
    End Sub

    ''' <summary>
    ''' Earlier output is cleared first, so a failed lookup leaves nothing stale on screen. A
    ''' signed-in user supplies only DocNo, and staff get the logs even when no heading row matches.
    ''' An anonymous visitor must fill in both the customer code and DocNo.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        lblDocNo.Text = ""
        lblAR.Text = ""
        lblTitles.Text = ""
        GridView1.DataSource = Nothing
        GridView1.DataBind()
        '------------------------------
        If Not Session("UserID") Is Nothing Then
            If txtDocNo.Text <> "" Then
                GetHeading(Session("UserID").ToString, txtDocNo.Text)
                If lblDocNo.Text <> "" OrElse Session("UserGroup").ToString <> "U" Then GetLogs(txtDocNo.Text)
                Me.ViewState("txtARCode") = Request.QueryString("txtARCode")
            Else
                lblStatus.Text = "ป้อนเลขที่ใบส่งของ"
            End If
        Else
            If Not (txtARCode.Text = "" OrElse txtDocNo.Text = "") Then
                GetHeading(txtARCode.Text, txtDocNo.Text)
                If lblDocNo.Text <> "" Then GetLogs(txtDocNo.Text)
                Me.ViewState("txtARCode") = Request.QueryString("txtARCode")
            Else
                lblStatus.Text = "ป้อนรหัสลูกค้า & เลขที่ใบส่งของ"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Response.Redirect(url) ends the response, so an anonymous session never reaches the
    ''' UserGroup read below. Group "U" gets its open routes (Status other than '9') with a status
    ''' caption, which makes three columns. All other users get today's latest log entry per
    ''' document, which makes four columns.
    ''' </summary>
    Private Sub btnListALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListALL.Click
        Dim SQL As String = ""
        If Session("UserID") Is Nothing Then Response.Redirect("Default.aspx")
        If Session("UserGroup").ToString = "U" Then
            SQL = _
            "SELECT     TbRoutesIT.DocNo, TbRoutesIT.Titles," & _
            "CAST( " & _
            "             CASE " & _
            "                   WHEN Status = '0' THEN 'ระหว่างจัดรถ/จัดเส้นทาง' " & _
            "                   WHEN Status = '1' THEN 'ระหว่างจัดสินค้าขึ้นรถ'" & _
            "                   WHEN Status = '2' THEN 'ระหว่างจัดส่ง'" & _
            "                   ELSE 'อื่นๆ'" & _
            "              END AS nvarchar(20)) as StatusName " & _
            "FROM         TbRoutes INNER JOIN" & _
            "                       TbRoutesIT ON TbRoutes.RouteID = TbRoutesIT.RouteID" & _
            " WHERE     (TbRoutes.Status <> '9') AND (TbRoutesIT.ARCode = @ARCode) "
        Else
            ' The subquery keeps the largest LogID per DocNo among today's entries, and the join
            ' returns only that row. For example, a document logged today with LogIDs 10 and 12
            ' yields only row 12. The outer date filter repeats the inner one.
            SQL = "SELECT t1.DocNo, t1.LogDate, t1.LogTitle, t1.WHCode" & _
            " FROM TbTransLOGS AS t1 INNER JOIN" & _
            "      (SELECT     DocNo, MAX(LogID) AS logid" & _
            "      FROM          TbTransLOGS" & _
            "      WHERE      (SUBSTRING(LogDate, 1, 8) = @LogDate)" & _
            "      GROUP BY DocNo) AS t2 ON t1.LogID = t2.logid" & _
            " WHERE (SUBSTRING(t1.LogDate, 1, 8) = @LogDate) ORDER BY DocNo;"
        End If
        Using da As New SqlDataAdapter(SQL, DataExporter.SqlCon)
            If Session("UserGroup").ToString = "U" Then
                da.SelectCommand.Parameters.AddWithValue("@ARCode", Session("UserID").ToString)
            Else
                da.SelectCommand.Parameters.AddWithValue("@LogDate", LogDate)
            End If
            Dim dt As New DataTable
            da.Fill(dt)
            GridView1.DataSource = dt
            GridView1.DataBind()
        End Using
    End Sub

    ''' <summary>
    ''' Replaces header text and sets widths by column count. Four columns come from the staff list
    ''' in btnListALL_Click, three from the "U" route summary, and anything else is treated as the
    ''' two-column GetLogs result. The widths in each branch add up to 100 percent.
    ''' </summary>
    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            ' All Log Transaction --TbTransLOGS 
            If e.Row.Cells.Count = 4 Then
                e.Row.Cells(0).Text = "เลขที่ใบส่งของ"
                e.Row.Cells(1).Text = "วันที่-เวลา"
                e.Row.Cells(2).Text = "รายละเอียด"
                e.Row.Cells(3).Text = "#คลัง"
                '=======================================
                e.Row.Cells(0).Width = Unit.Percentage(10.0)
                e.Row.Cells(1).Width = Unit.Percentage(10.0)
                e.Row.Cells(2).Width = Unit.Percentage(30.0)
                e.Row.Cells(3).Width = Unit.Percentage(50.0)
                '=======================================
                e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(1).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(2).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(3).HorizontalAlign = HorizontalAlign.Left
                '-----------------------------
                ' Summary of open routes --TbRoutesIT for U
            ElseIf e.Row.Cells.Count = 3 Then
                e.Row.Cells(0).Text = "เลขที่ใบส่งของ"
                e.Row.Cells(1).Text = "รายละเอียด"
                e.Row.Cells(2).Text = "สถานะ"
                '=======================================
                e.Row.Cells(1).Width = Unit.Percentage(70.0)
                e.Row.Cells(2).Width = Unit.Percentage(20.0)
                e.Row.Cells(0).Width = Unit.Percentage(10.0)
                '=======================================
                e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(1).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(2).HorizontalAlign = HorizontalAlign.Left
                '-----------------------------
            Else
                e.Row.Cells(0).Text = "วันที่-เวลา"
                e.Row.Cells(1).Text = "รายละเอียด"
                '=======================================
                e.Row.Cells(0).Width = Unit.Percentage(10.0)
                e.Row.Cells(1).Width = Unit.Percentage(90.0)
                '=======================================
                e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                e.Row.Cells(1).HorizontalAlign = HorizontalAlign.Left
                '-----------------------------
            End If
        End If
    End Sub

End Class
End Namespace
