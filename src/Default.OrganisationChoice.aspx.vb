' Handles a change of organisation in DropDownList2: it reads the current user's login9 row and
' the selected organisation's rekv row, stores the results in session state, then rewrites the
' select commands of three SqlDataSource controls and rebinds their grids. Session("usverr") picks
' the user's row, so it must already be set by an earlier request. The viv flag from login9
' chooses between queries filtered only by organisation and queries that also need the user in one
' of five pop columns. DropDownList3 chooses the status filter applied to all three tables.
Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.UI.Page

Partial Public Class _Default
    Inherits Page

    ''' <summary>
    ''' Runs three lookups on one connection in a fixed order, because the second query needs
    ''' parentLogin from the first. The status and viv choices then select one of four by two sets
    ''' of three command strings for the grids.
    ''' </summary>
    Protected Sub DropDownList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList2.SelectedIndexChanged
        ' Resets Session("pepe"), Session("sese") and Session("dese") on every organisation change
        ' before any query runs, so they hold 0, an empty string and SortDirection.Descending even
        ' if a later step throws.
        Session("pepe") = 0
        Session("sese") = ""
        Session("dese") = SortDirection.Descending
        Dim baas As Decimal
        ' If the first query finds no row, this text stays in parentLogin and is sent as
        ' @parentKey, so the second query then matches only a login9 row whose key is that literal
        ' text.
        Dim parentLogin As String = "не задан"
        ' viv starts True, so when login9 has no row for the user, the restricted queries are
        ' used.
        Dim viv As Boolean = True

        ' Session("baas") is set to 1 before the rekv lookup, so an organisation with no rekv row
        ' leaves 1 rather than the previous organisation's number.
        baas = 1
        Session("baas") = baas
        Using conn As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            Dim command = New SqlCommand("SELECT parent, viv FROM login9 where text = @usverr;", conn)
            ' Convert.ToString turns a missing Session("usverr") into an empty string, so the
            ' query still runs and simply finds no row for that value.
            command.Parameters.AddWithValue("@usverr", Convert.ToString(Session("usverr")))
            conn.Open()
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.HasRows Then
                    ' With more than one matching row the loop overwrites each value, so the last
                    ' row read wins. GetString and GetBoolean throw if parent or viv is NULL.
                    While reader.Read()
                        ' Console output goes to the process's standard output, not to the page.
                        Console.WriteLine("{0}" & vbTab & "{1}", reader.GetString(0), reader.GetBoolean(1))
                        Session("aab") = reader.GetString(0)
                        parentLogin = reader.GetString(0)
                        viv = reader.GetBoolean(1)
                        ' These session values change only when a row is found. Otherwise
                        ' Session("aab") and Session("vivas") keep whatever an earlier request
                        ' stored, while the local viv stays True.
                        Session("vivas") = reader.GetBoolean(1)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
            End Using


            ' Reuses the open connection. The first reader must be closed by its Using block
            ' before this command runs, since a connection serves only one open reader by default.
            command = New SqlCommand("SELECT text, parent FROM login9 where [key] = @parentKey and parent = '0_' ;", conn)
            command.Parameters.AddWithValue("@parentKey", parentLogin)
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.HasRows Then
                    While reader.Read()
                        Console.WriteLine("{0}" & vbTab & "{1}", reader.GetString(0), reader.GetString(1))

                        ' Session("aad") changes only when a row with this key and parent '0_'
                        ' exists. Otherwise it keeps an earlier request's value.
                        Session("aad") = reader.GetString(0)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
            End Using

            ' Looks up nn in rekv by the selected organisation value. For example, a row with nn 5
            ' makes Session("baas") 5, while no row leaves the 1 stored above.
            command = New SqlCommand("SELECT nn FROM rekv where naim=@naim;", conn)
            command.Parameters.AddWithValue("@naim", DropDownList2.SelectedValue)
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.HasRows Then
                    While reader.Read()
                        Console.WriteLine("{0}", reader.GetDecimal(0))
                        Session("baas") = reader.GetDecimal(0)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
            End Using

            ' The connection can close here because the branches below only assign command text.
            ' The SqlDataSource controls open their own connections when the grids bind.
            conn.Close()
            ' The four status checks are separate Ifs on exact text. A value that matches none of
            ' them leaves all three SelectCommand strings unchanged.
            If DropDownList3.SelectedValue = "Все" Then

                If viv = False Then
                    ' The nmm column keeps nmestonah only when ISNUMERIC accepts it and it has no
                    ' character other than digits, spaces, plus and minus. Otherwise the empty
                    ' string is cast, which SQL Server turns into 0. For example, '12' gives 12,
                    ' while '1.5' passes ISNUMERIC but fails the LIKE test and gives 0.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa ORDER BY nom DESC"
                    ' The [is] and [vnu] tables use dsk0 for the second date and sort by nomis,
                    ' while [vx] uses dkk0 and nom. These differences repeat in every branch.
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa ORDER BY nomis DESC"
                Else
                    ' When viv is True, a row is shown only if one of pop1..pop5 equals @uusa or
                    ' @adda. The five columns and two parameters must stay in step across all
                    ' three tables and every status branch.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If

            End If

            ' This branch keeps items whose completion column is empty: dsnk0 for [vx] and datisp0
            ' for the other two tables. A NULL in that column matches neither this branch nor the
            ' 'Исполненные' one.
            If DropDownList3.SelectedValue = "Не исполненные" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    ' The restricted variants join the status test and the pop1..pop5 group with
                    ' AND, so a row needs both the status and a user match.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
            ' The 'На контроле' branch filters on ktr=1 in [vx] and on kon=1 in [is] and [vnu].
            If DropDownList3.SelectedValue = "На контроле" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
            ' This branch is the complement of 'Не исполненные' for non-NULL values, using <>'' on
            ' the same columns.
            If DropDownList3.SelectedValue = "Исполненные" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If

        End Using


        ' Binding must follow the command assignments so that each grid runs the new query.
        ' @bassa, @uusa and @adda get no values in this method, so each data source's
        ' SelectParameters supply them during binding.
        GridView1.DataBind()
        GridView2.DataBind()
        GridView3.DataBind()

        ' Session("organ") is set only after all three grids have bound, so an exception in a
        ' query or a bind leaves it and Session("orgaa") as they were.
        Session("organ") = "Yes"

        ' Session("orgaa") carries the selected organisation to later requests.
        Session("orgaa") = DropDownList2.SelectedValue

    End Sub

End Class
