Imports System.Web
Namespace Tracking
Public Class DataExporter
    ''' <summary>
    ''' Evaluated once, when the class is first used, so an HTTP request must be in progress at that
    ''' moment; the database path comes from HttpContext.Current.Server.MapPath.
    ''' </summary>
    Public Shared Nwind As String = "Provider=Microsoft.JET.OLEDB.4.0;data source=" & _
    HttpContext.Current.Server.MapPath("app_data\nwind.mdb")

    Public Shared SqlCon As String = Configuration.WebConfigurationManager.ConnectionStrings("SqlCon").ConnectionString

    ''' <summary>
    ''' Writes one line of column names, then one line per row, with fields joined by Charsep.
    ''' Values come from ToString unquoted, so a DBNull field gives an empty field. Every line ends
    ''' with vbNewLine, and an empty table returns just the header line.
    ''' </summary>
    Function Export(ByVal DT As DataTable, Optional ByVal Charsep As String = ";") As String
        Dim SB As New Text.StringBuilder("")
        Dim I As Integer = 0
        For I = 0 To DT.Columns.Count - 1
            If I > 0 Then SB.Append(Charsep)
            SB.Append(DT.Columns(I).ColumnName)
        Next
        SB.Append(vbNewLine)
        Dim DR As DataRow
        For Each DR In DT.Rows
            For I = 0 To DT.Columns.Count - 1
                If I > 0 Then SB.Append(Charsep)
                SB.Append(DR(I).ToString)
            Next
            SB.Append(vbNewLine)
        Next
        Return SB.ToString
    End Function
End Class
End Namespace
