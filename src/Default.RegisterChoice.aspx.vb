' Handles a change in DropDownList1 by choosing which of three document grids to show, loading the
' current user's settings from the database, and rewriting the select statements of three
' SqlDataSource controls before rebinding the grids. The user row in login9 yields a parent key
' and a viv flag. The parent key then finds the organisation row, and DropDownList2's value finds
' a number in rekv. The viv flag chooses between organisation-wide and per-user statements,
' DropDownList3 chooses the status filter, and the values found are left in Session entries for
' later requests.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class _Default
    Inherits Page

    ''' <summary>
    ''' Runs on the postback after DropDownList1 changes. All steps after the grid choice are the
    ''' same whichever grid is picked, so all three data sources get new statements and all three
    ''' grids are rebound, including the two that end up hidden.
    ''' </summary>
    Protected Sub DropDownList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList1.SelectedIndexChanged
        ' Session("nini") is set to 0 here and again at the end, so it reads 0 after the handler
        ' on every path that does not throw.
        Session("nini") = 0
        ' The three checks are independent. A value matching none of the strings leaves each
        ' grid's visibility as it was on the previous request.
        If DropDownList1.SelectedValue = "Входящие" Then
            GridView1.Visible = True
            GridView2.Visible = False
            GridView3.Visible = False
        End If
        If DropDownList1.SelectedValue = "Исходящие" Then
            GridView1.Visible = False
            GridView2.Visible = True
            GridView3.Visible = False
        End If
        If DropDownList1.SelectedValue = "Внутренние" Then
            GridView1.Visible = False
            GridView2.Visible = False
            GridView3.Visible = True
        End If
        ' Session("sese") is cleared and Session("dese") is set to SortDirection.Descending, which
        ' agrees with the ORDER BY ... DESC in every statement built below.
        Session("sese") = ""
        Session("dese") = SortDirection.Descending
        ' Of the four panels this method touches, only Panel3 is left visible.
        Panel3.Visible = True
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = False
        ' These are the defaults kept when the user lookup finds no row: parentLogin "не задан"
        ' and viv True, which selects the restricted per-user statements.
        Dim parentLogin = "не задан"
        Dim viv = True
        ' baas is declared Decimal, so Session("baas") holds a Decimal both in the default case
        ' and when rekv supplies a value through GetDecimal.
        Dim baas As Decimal
        baas = 1
        Session("baas") = baas
        Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            ' The user is looked up by the name held in Session("usverr"), or by an empty string
            ' when that is missing. If several rows match, the last one read wins. If none match,
            ' parentLogin stays "не задан" and viv stays True, so the lists fall back to the
            ' restricted view.
            Dim command As New SqlCommand("SELECT parent, viv FROM login9 where text = @usverr;", connection)
            command.Parameters.AddWithValue("@usverr", If(Session("usverr"), String.Empty))
            connection.Open()
            Dim reader As SqlDataReader = command.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    Console.WriteLine(reader.GetString(0) & vbTab &
                    reader.GetBoolean(1))
                    ' Session("aab") and Session("vivas") receive the same values as parentLogin
                    ' and viv, so later requests can reuse them without repeating this query.
                    Session("aab") = reader.GetString(0)
                    parentLogin = reader.GetString(0)
                    viv = reader.GetBoolean(1)
                    Session("vivas") = reader.GetBoolean(1)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()

            ' The organisation record is found by the parent value read above, limited to
            ' top-level rows with parent '0_'. When no row matches, Session("aad") keeps its
            ' earlier value.
            command = New SqlCommand("SELECT text, parent FROM login9 where [key] = @key and parent = '0_' ;", connection)
            ' parentLogin is passed even when it is still "не задан". In that case the query only
            ' returns rows whose key holds that same text.
            command.Parameters.AddWithValue("@key", parentLogin)
            reader = command.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    Console.WriteLine(reader.GetString(0) & vbTab &
                    reader.GetString(1))

                    ' If several rows match, the last one read is the one kept.
                    Session("aad") = reader.GetString(0)

                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()
            ' The number stored in Session("baas") is looked up by DropDownList2's selected value.
            ' Example: if rekv has no row with that naim, Session("baas") stays 1 from above. If
            ' it has two rows, the second one read wins.
            command = New SqlCommand("SELECT nn FROM rekv where naim=@naim;", connection)
            command.Parameters.AddWithValue("@naim", DropDownList2.SelectedValue)

            reader = command.ExecuteReader()

            If reader.HasRows = True Then
                Do While reader.Read()
                    Console.WriteLine(reader.GetDecimal(0))
                    Session("baas") = reader.GetDecimal(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()
            ' The connection can be closed here because the rest of the block only assigns
            ' statement text. The grids query the database again at DataBind.
            connection.Close()


            ' Each of the four DropDownList3 values selects one branch. Any other value leaves all
            ' three SelectCommand properties unchanged, so the grids rebind with the statements
            ' they already had.
            If DropDownList3.SelectedValue = "Все" Then

                ' When viv is False the lists show the whole organisation. Otherwise only rows
                ' whose pop1 to pop5 equal @uusa or @adda are shown. This method sets no values
                ' for @bassa, @uusa or @adda, so keep those names when editing the statements.
                If viv = False Then
                    ' Each statement adds computed columns. datt and dkk (or dsk) cast the stored
                    ' values to date. nmm turns nmestonah into an integer only when ISNUMERIC
                    ' accepts it and it contains nothing but sign, space and digit characters;
                    ' otherwise the empty string is cast, which SQL Server converts to 0. Example:
                    ' '42' gives 42, while '4.2' or '1e3' fail the LIKE pattern and give 0.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa ORDER BY nomis DESC"
                Else
                    ' The parenthesised OR list matches a row when any of pop1 to pop5 equals
                    ' either @uusa or @adda.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If

            End If

            ' Open items in vx are those with an empty dsnk0, while is and vnu test datisp0. The
            ' column names differ per table, so a change to one statement must be repeated with
            ' the right column in each of the six.
            If DropDownList3.SelectedValue = "Не исполненные" Then

                If viv = False Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If

            End If

            ' vx marks control with ktr=1, while is and vnu use kon=1.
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

            ' This is the "Не исполненные" branch with <> '' in place of = ''. A NULL in dsnk0 or
            ' datisp0 matches neither branch, because in SQL both comparisons are unknown for
            ' NULL.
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

        ' Binding after the SelectCommand changes makes each grid query with the new statements,
        ' including the hidden ones.
        GridView1.DataBind()
        GridView2.DataBind()
        GridView3.DataBind()
        ' Session("jura0") keeps the chosen list name for later requests, and Session("pepe") is
        ' reset to 0 alongside nini.
        Session("jura0") = DropDownList1.SelectedValue
        Session("nini") = 0
        Session("pepe") = 0
    End Sub

End Class
