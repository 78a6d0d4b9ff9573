' Sign-in stand-in. The organisation's own sign-in is not part of this client: this page only
' finds the typed name in login9.text, with no password, and marks the session signed in the way
' Default.aspx expects (Session("identy") = "Yes", Session("usverr") = the user's login9.text).
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class _Login
    Inherits System.Web.UI.Page

    Protected WithEvents UserName As TextBox
    Protected WithEvents Button1 As Button
    Protected WithEvents Message As Label

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Trim(UserName.Text) = "" Then
            Message.Text = "Введите имя пользователя"
            Return
        End If
        Dim found As Object
        Using connection As New SqlConnection(ConfigurationManager.ConnectionStrings("DefaultConnection").ConnectionString)
            Dim command As New SqlCommand("SELECT text FROM login9 where text = @text;", connection)
            command.Parameters.AddWithValue("@text", Trim(UserName.Text))
            connection.Open()
            found = command.ExecuteScalar()
        End Using
        If found Is Nothing Then
            Message.Text = "Пользователь " + Trim(UserName.Text) + " не найден"
            Return
        End If
        Session("identy") = "Yes"
        Session("usverr") = Trim(found)
        Response.Redirect("Default.aspx")
    End Sub
End Class
