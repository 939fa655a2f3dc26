Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Security.Cryptography
Imports System.Text

Namespace Tracking
Partial Public Class Login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The three session keys are cleared before any check, so a failed attempt leaves the visitor
    ''' signed out. They are set again only when the account is active and the hashed password
    ''' equals the stored UserPassword. The page always redirects to Default.aspx and shows no
    ''' outcome message.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Using cn As New SqlConnection(DataExporter.SqlCon)
            Dim strcheck As String
            Dim dr As SqlDataReader
            Dim cmd As SqlCommand
            Dim StrPassword As String
            '=====================================
            strcheck = "SELECT UserName,UserPassword,IsActive,UserGroupID FROM TbUsers WHERE (UserID=@UserID);"
            cmd = New SqlCommand(strcheck, cn)
            cmd.Parameters.AddWithValue("@UserID", Me.txtUserID.Text)
            '-------------------------------------
            cn.Open()
            dr = cmd.ExecuteReader()
            Session("UserID") = Nothing
            Session("UserName") = Nothing
            Session("UserGroup") = Nothing
            If dr.Read Then
                ' Passwords of inactive accounts are never compared.
                If CBool(dr("IsActive")) Then
                    StrPassword = EnCryptPassword(Me.txtUserPassword.Text)
                    If StrPassword = dr("UserPassword").ToString Then
                        Session("UserID") = txtUserID.Text
                        Session("UserName") = CStr(dr("UserName"))
                        Session("UserGroup") = CStr(dr("UserGroupID"))
                    End If
                End If
            End If
            dr.Close()
        End Using
        Response.Redirect("Default.aspx")
    End Sub

    ''' <summary>
    ''' Appends a fixed salt to the input, encodes the result as UTF-8, and hashes it with MD5. Each
    ''' of the 16 bytes becomes two lowercase hex digits, giving 32 characters. The comparison in
    ''' btnSubmit_Click is a case-sensitive string match, so stored hashes must also be lowercase
    ''' hex.
    ''' </summary>
    Private Function EnCryptPassword(ByVal strToEncrypt As String) As String
        Dim salt As String = "QUATAZA" 'ใส่คำอะไรก้ได้ ใส่ตัวเล็กเพิ่มความปลอดภัย
        Dim md5Hasher As New MD5CryptoServiceProvider()
        Dim ByteHash() As Byte
        Dim ByteSalted() As Byte

        Dim ByteEncoder As New UTF8Encoding()
        ByteSalted = ByteEncoder.GetBytes(strToEncrypt & salt)
        ByteHash = md5Hasher.ComputeHash(ByteSalted)
        Dim StrHash As String = ""
        For Each HashByte As Byte In ByteHash
            StrHash += HashByte.ToString("x2")
        Next
        Return StrHash
    End Function

End Class
End Namespace
