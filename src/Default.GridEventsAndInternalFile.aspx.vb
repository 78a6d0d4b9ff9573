' Handles a download button and the row, paging and sorting events of the page's grids, all as
' members of the _Default page class. The download reads a flag from nast to choose which table
' holds the file bytes, keys its lookups on the session value nini, and writes the first non-null
' binary it finds as an attachment before ending the response. The row handlers make each data row
' clickable, sending the browser to Default.aspx with the row's first cell as a query value, and
' one of them also shades the row whose first cell matches nini. The paging and sorting handlers
' only copy the grid's requested page, sort expression and direction into the session keys pepe,
' sese and dese.
Imports System.Xml.XPath
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.AccessControl
Imports System.Web
Imports System.IO
Imports System.Drawing
Imports System.Web.Services
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Math
Imports System.Web.Security
Imports System.Web.HttpApplication
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.Web.SessionState
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Net.Mail
Imports System.Web.UI.Page

Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Sets session nunu to 1 before touching the database. One connection serves every query in
    ''' turn, and each reader is closed before the next command runs, because a SqlConnection
    ''' without multiple active result sets allows only one open reader at a time.
    ''' </summary>
    Protected Sub SaveFileFS11File(sender As Object, e As EventArgs) Handles Button11.Click
        Session("nunu") = 1
        Using objConnection = New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            Dim objCommand = New SqlCommand("SELECT fstream FROM nast;", objConnection)
            Dim objReader As SqlDataReader
            objConnection.Open()
            Dim fotfst As Boolean

            objReader = objCommand.ExecuteReader()

            If objReader.HasRows Then
                Do While objReader.Read
                    Console.WriteLine(objReader.GetBoolean(0))
                    ' The last row read wins. If nast has no rows, fotfst stays False and the
                    ' photo-column branch runs.
                    fotfst = objReader.GetBoolean(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If

            objReader.Close()

            ' When the flag is True, the bytes come from prfile2, looked up by the file name
            ' stored in vnu.foto2. When it is False, they come from filevnu.foto0 by the same
            ' nomis key, and the foto2 name is used only as the download file name.
            If fotfst Then

                Dim objCommand4 As SqlCommand
                Dim objReader4 As SqlDataReader

                objCommand4 = New SqlCommand("SELECT foto2 FROM vnu where nomis = @nomis;", objConnection)
                ' Str puts a leading space before a non-negative number, so for nini = 7 the
                ' parameter is the text " 7", and nomis is compared against that spaced form.
                objCommand4.Parameters.AddWithValue("@nomis", Str(Session("nini")))
                objReader4 = objCommand4.ExecuteReader()
                Dim storedName As String = ""
                If objReader4.HasRows Then
                    Do While objReader4.Read
                        ' The last matching row wins. If nothing matches, storedName stays empty.
                        storedName = objReader4.GetString(0)
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If

                objReader4.Close()

                ' If no vnu row matched, storedName is empty and this looks up prfile2 rows whose
                ' name is the empty string.
                objCommand = New SqlCommand("SELECT file_stream, name FROM prfile2 where name = @name;", objConnection)
                objCommand.Parameters.AddWithValue("@name", storedName)
                objReader = objCommand.ExecuteReader()
                If objReader.HasRows Then
                    Do While objReader.Read

                        Dim fileName As String
                        fileName = objReader.GetString(1)

                        ' A null file_stream is skipped, and the loop moves on to the next row
                        ' with the same name.
                        If objReader.IsDBNull(0) Then
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            Response.Clear()
                            Response.Buffer = True
                            Response.ContentType = "application/octet-stream"
                            ' The filename* form carries the name percent-encoded as UTF-8 through
                            ' Uri.EscapeDataString, so "a b.pdf" goes out as a%20b.pdf and
                            ' non-ASCII characters survive.
                            Response.AddHeader("content-disposition", "attachment;filename*=UTF-8''" & Uri.EscapeDataString(fileName))
                            Response.Charset = ""
                            Response.Cache.SetCacheability(HttpCacheability.NoCache)
                            Response.BinaryWrite(objReader.GetSqlBinary(0))
                            ' Response.End stops the request here, so only the first non-null row
                            ' is sent. The Close calls below run only when nothing was sent, while
                            ' the Using block still disposes the connection as the request
                            ' unwinds.
                            Response.End()

                        End If

                    Loop

                Else
                    Console.WriteLine("No records returned.")
                End If
                objReader.Close()

            Else

                Dim objCommand4 As SqlCommand
                Dim objReader4 As SqlDataReader

                objCommand4 = New SqlCommand("SELECT foto2 FROM vnu where nomis = @nomis;", objConnection)
                objCommand4.Parameters.AddWithValue("@nomis", Str(Session("nini")))
                objReader4 = objCommand4.ExecuteReader()
                Dim storedName As String = ""
                If objReader4.HasRows Then
                    Do While objReader4.Read
                        storedName = objReader4.GetString(0)
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If

                objReader4.Close()

                ' Unlike the other branch, the bytes are fetched by the nomis key itself rather
                ' than by the stored name.
                objCommand = New SqlCommand("SELECT foto0 FROM filevnu where nomis = @nomis;", objConnection)
                objCommand.Parameters.AddWithValue("@nomis", Str(Session("nini")))
                objReader = objCommand.ExecuteReader()

                If objReader.HasRows Then
                    Do While objReader.Read

                        If objReader.IsDBNull(0) Then
                            Console.WriteLine("{0} is unavailable.", storedName)
                        Else
                            Response.Clear()
                            Response.Buffer = True
                            Response.ContentType = "application/octet-stream"
                            ' storedName is empty when no vnu row matched, which gives an
                            ' attachment with an empty file name.
                            Response.AddHeader("content-disposition", "attachment;filename*=UTF-8''" & Uri.EscapeDataString(storedName))
                            Response.Charset = ""
                            Response.Cache.SetCacheability(HttpCacheability.NoCache)
                            Response.BinaryWrite(objReader.GetSqlBinary(0))
                            Response.End()

                        End If

                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If

                objReader.Close()

            End If

            objConnection.Close()

        End Using

    End Sub

    ''' <summary>
    ''' Shades the grid row for the current nini and turns each data row into a link that carries
    ''' its first cell as id.
    ''' </summary>
    Protected Sub GridView_RowDataBound(sender As Object, e As GridViewRowEventArgs)

        Dim nifil As String
        nifil = "0"
        ' nifil stays "0" unless nini is positive. For nini = 7, Str gives " 7" and Trim strips
        ' the space so it can equal the cell text "7".
        If Session("nini") > 0 Then
            nifil = Trim(Str(Session("nini")))

        End If

        ' This check runs for every row type, not only data rows, and it needs at least five cells
        ' in the row.
        If Trim(e.Row.Cells(0).Text) = nifil Then
            e.Row.Cells(0).BackColor = Color.LightGray
            e.Row.Cells(1).BackColor = Color.LightGray
            e.Row.Cells(2).BackColor = Color.LightGray
            e.Row.Cells(3).BackColor = Color.LightGray
            e.Row.Cells(4).BackColor = Color.LightGray

        End If

        ' Only data rows get a link; header, footer and pager rows get none.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim valueq As String = e.Row.Cells(0).Text()

            ' Leaving the row always resets it to #efeeef rather than to whatever colour it had
            ' before. The cell BackColor set above is separate from this row attribute.
            e.Row.Attributes("onMouseOver") = "this.bgColor='wheat';"
            e.Row.Attributes("onMouseLeave") = "this.bgColor='#efeeef';"
            e.Row.Attributes("style") = ("CURSOR: hand;")

            ' The first cell's text is placed into the query string as is, so a cell reading 12
            ' yields Default.aspx?id=12.
            e.Row.Attributes("onClick") = "window.location.href='Default.aspx?id=" & valueq & "';"

        End If
    End Sub

    ''' <summary>
    ''' Gives the same clickable-row behaviour as GridView_RowDataBound, without the highlight, and
    ''' uses the query key if instead of id.
    ''' </summary>
    Protected Sub GridView_RowDataBoundF(sender As Object, e As GridViewRowEventArgs)

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim valueq As String = e.Row.Cells(0).Text()

            e.Row.Attributes("onMouseOver") = "this.bgColor='wheat';"
            e.Row.Attributes("onMouseLeave") = "this.bgColor='#efeeef';"
            e.Row.Attributes("style") = ("CURSOR: hand;")

            e.Row.Attributes("onClick") = "window.location.href='Default.aspx?if=" & valueq & "';"

        End If
    End Sub
    ''' <summary>
    ''' Gives the same clickable-row behaviour, using the query key ip.
    ''' </summary>
    Protected Sub GridView_RowDataBoundP(sender As Object, e As GridViewRowEventArgs)

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim valueq As String = e.Row.Cells(0).Text()

            e.Row.Attributes("onMouseOver") = "this.bgColor='wheat';"
            e.Row.Attributes("onMouseLeave") = "this.bgColor='#efeeef';"
            e.Row.Attributes("style") = ("CURSOR: hand;")

            e.Row.Attributes("onClick") = "window.location.href='Default.aspx?ip=" & valueq & "';"

        End If
    End Sub

    ''' <summary>
    ''' Gives the same clickable-row behaviour, using the query key ig.
    ''' </summary>
    Protected Sub GridView_RowDataBoundG(sender As Object, e As GridViewRowEventArgs)

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim valueq As String = e.Row.Cells(0).Text()

            e.Row.Attributes("onMouseOver") = "this.bgColor='wheat';"
            e.Row.Attributes("onMouseLeave") = "this.bgColor='#efeeef';"
            e.Row.Attributes("style") = ("CURSOR: hand;")

            e.Row.Attributes("onClick") = "window.location.href='Default.aspx?ig=" & valueq & "';"

        End If
    End Sub

    Protected Sub GridView_RowDataBoundO(sender As Object, e As GridViewRowEventArgs)

    End Sub

    Public Sub DtGridView_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs)

        ' Stores the one-based page number as text, so NewPageIndex 0 gives "1" and NewPageIndex 2
        ' gives "3".
        Session("pepe") = (e.NewPageIndex + 1).ToString()
    End Sub
    Public Sub DtGridView_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs)

        ' The sort expression is stored as given, and dese holds the SortDirection enum value
        ' itself rather than its text.
        Session("sese") = e.SortExpression()
        Session("dese") = e.SortDirection()

    End Sub

End Class
