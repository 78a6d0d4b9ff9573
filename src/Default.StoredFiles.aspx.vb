Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI

Partial Public Class _Default
    Inherits Page

    ''' <summary>
    ''' Sends a stored file, as SaveFileFSFile does for Button8. nameSql gives the file's name for
    ''' the key. The fstream setting in nast picks the source: the fileTable row of that name, or
    ''' the content column that contentSql reads for the key.
    ''' </summary>
    Private Sub SaveStoredFile(key As Object, nameSql As String, fileTable As String, contentSql As String)
        Session("nunu") = 1
        Using con As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            con.Open()
            Dim fotfst As Boolean
            Dim dbReader As SqlDataReader = New SqlCommand("SELECT fstream FROM nast;", con).ExecuteReader()
            Do While dbReader.Read()
                fotfst = dbReader.GetBoolean(0)
            Loop
            dbReader.Close()
            Dim sqlCommand As New SqlCommand(nameSql, con)
            sqlCommand.Parameters.AddWithValue("@key", key)
            Dim fileName As String = ""
            dbReader = sqlCommand.ExecuteReader()
            Do While dbReader.Read()
                fileName = Trim(dbReader.GetString(0))
            Loop
            dbReader.Close()
            If fotfst = True Then
                sqlCommand = New SqlCommand("SELECT file_stream FROM " & fileTable & " where name = @name;", con)
                sqlCommand.Parameters.AddWithValue("@name", fileName)
            Else
                sqlCommand = New SqlCommand(contentSql, con)
                sqlCommand.Parameters.AddWithValue("@key", key)
            End If
            dbReader = sqlCommand.ExecuteReader()
            Do While dbReader.Read()
                If dbReader.IsDBNull(0) Then
                    Console.WriteLine("{0} is unavailable.", fileName)
                Else
                    Response.Clear()
                    Response.Buffer = True
                    Response.ContentType = "application/octet-stream"
                    Response.AddHeader("content-disposition", "attachment;filename*=UTF-8''" & Uri.EscapeDataString(fileName))
                    Response.Charset = ""
                    Response.Cache.SetCacheability(HttpCacheability.NoCache)
                    Response.BinaryWrite(dbReader.GetSqlBinary(0).Value)
                    Response.End()
                End If
            Loop
            dbReader.Close()
        End Using
    End Sub

    Protected Sub SaveFileFS3File(sender As Object, e As EventArgs) Handles Button3.Click
        SaveStoredFile(Session("nfnfp"), "SELECT pdf FROM vxpril where nono = @key;", "phvxpril", "SELECT foto0 FROM vxpril where nono = @key;")
    End Sub

    Protected Sub SaveFileFS4File(sender As Object, e As EventArgs) Handles Button4.Click
        SaveStoredFile(Session("nfnfp"), "SELECT pdf FROM vnpril where nono = @key;", "phvnpril", "SELECT foto0 FROM vnpril where nono = @key;")
    End Sub

    Protected Sub SaveFileFS5File(sender As Object, e As EventArgs) Handles Button5.Click
        SaveStoredFile(Session("nfnfg"), "SELECT foto1 FROM avxof where dopn = @key;", "phavxof", "SELECT foto0 FROM avxof where dopn = @key;")
    End Sub

    Protected Sub SaveFileFS6File(sender As Object, e As EventArgs) Handles Button6.Click
        SaveStoredFile(Session("nfnfg"), "SELECT foto1 FROM aisof where dopn = @key;", "phaisof", "SELECT foto0 FROM aisof where dopn = @key;")
    End Sub

    Protected Sub SaveFileFS7File(sender As Object, e As EventArgs) Handles Button7.Click
        SaveStoredFile(Session("nfnfg"), "SELECT foto1 FROM avnof where dopn = @key;", "phavnof", "SELECT foto0 FROM avnof where dopn = @key;")
    End Sub

    Protected Sub SaveFileFS9File(sender As Object, e As EventArgs) Handles Button9.Click
        SaveStoredFile(Session("nini"), "SELECT foto2 FROM vx where nom = @key;", "prfile0", "SELECT foto0 FROM filevx where nom = @key;")
    End Sub

    Protected Sub SaveFileFS10File(sender As Object, e As EventArgs) Handles Button10.Click
        SaveStoredFile(Session("nini"), "SELECT foto2 FROM [is] where nomis = @key;", "prfile1", "SELECT foto0 FROM fileis where nomis = @key;")
    End Sub

End Class
