' Serves a page that lists records from three tables and lets the user download stored files.
' Changing DropDownList3 runs three lookups: it finds the user in Session("usverr") in login9,
' then that user's parent row, then a rekv number, and stores their values in Session. It then
' picks the SELECT text for SqlDataSource1 to 3 from the chosen status and the viv flag, and
' rebinds GridView1 to 3. Each of the three button handlers reads the nast.fstream flag and sends
' one file for the record number in Session("nfnf"). If the flag is set, it looks up a stored name
' in a fot table and reads that name's file_stream from a ph table; if not, it reads the fot
' table's foto0 column directly. Every handler gets its connection through
' GetConnectionStringByName with the DefaultConnection entry, and the handlers share state only
' through Session keys.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Web.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Text
Imports System.IO
Partial Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub DropDownList3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList3.SelectedIndexChanged
        Dim baas As Decimal
        Dim parentLogin As String = "не задан"
        Dim viv As Boolean = True
        ' Session("baas") is reset to 1 on every change, so a value from an earlier selection
        ' never carries over into this one.
        baas = 1
        Session("baas") = baas
        Using con As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            Dim sqlComm As New SqlCommand("SELECT parent, viv FROM login9 where text = @usverr;", con)
            ' Convert.ToString turns a missing Session("usverr") into an empty string rather than
            ' Nothing, so the parameter always has a value.
            sqlComm.Parameters.AddWithValue("@usverr", Convert.ToString(Session("usverr")))
            con.Open()
            Dim reader As SqlDataReader = sqlComm.ExecuteReader()
            If reader.HasRows = True Then
                ' Each matching row overwrites these values, so if one user has several login9
                ' rows, the last row read wins. If no row matches, Session("aab") and
                ' Session("vivas") keep whatever they held before, while parentLogin and viv keep
                ' their defaults.
                Do While reader.Read()
                    ' GetString and GetBoolean throw when parent or viv is NULL, so a matching
                    ' login9 row must hold values in both columns.
                    Console.WriteLine(reader.GetString(0) & vbTab & reader.GetBoolean(1))
                    Session("aab") = reader.GetString(0)
                    parentLogin = reader.GetString(0)
                    viv = reader.GetBoolean(1)
                    Session("vivas") = reader.GetBoolean(1)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()
            ' This lookup uses parentLogin from the first query, so the order matters. When no user
            ' row was found, it runs with the default text, and Session("aad") is set only if a row
            ' with that key and parent '0_' exists.
            sqlComm = New SqlCommand("SELECT text, parent FROM login9 where [key] = @key and parent = '0_' ;", con)
            ' [key] is bracketed in the SQL because KEY is a T-SQL reserved word. Only rows whose
            ' parent is exactly '0_' count, and if several match, the text of the last row read
            ' stays in Session("aad").
            sqlComm.Parameters.AddWithValue("@key", parentLogin)
            reader = sqlComm.ExecuteReader()
            If reader.HasRows = True Then
                Do While reader.Read()
                    Console.WriteLine(reader.GetString(0) & vbTab & reader.GetString(1))
                    Session("aad") = reader.GetString(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()
            ' DropDownList2's selected value is matched against rekv.naim, and GetDecimal needs nn
            ' to be a decimal column. If several rows match, the last nn read wins; if none match,
            ' Session("baas") stays at 1.
            sqlComm = New SqlCommand("SELECT nn FROM rekv where naim=@naim;", con)
            sqlComm.Parameters.AddWithValue("@naim", DropDownList2.SelectedValue)
            reader = sqlComm.ExecuteReader()
            If reader.HasRows = True Then
                Do While reader.Read()
                    Console.WriteLine(reader.GetDecimal(0))
                    Session("baas") = reader.GetDecimal(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            reader.Close()
            ' The connection is closed before the queries are chosen; the data sources use their
            ' own connections when the grids bind at the end.
            con.Close()
            ' The four status checks are separate Ifs over distinct strings, so at most one
            ' applies ("Все" all, "Не исполненные" not executed, "На контроле" under control,
            ' "Исполненные" executed). A value that matches none leaves all three SelectCommands
            ' as they were, but the grids are still rebound below.
            If DropDownList3.SelectedValue = "Все" Then
                If viv = False Then
                    ' Each query adds date-only casts (datt, plus dkk or dsk) and nmm, an integer
                    ' taken from nmestonah. The text is cast only if ISNUMERIC accepts it and it
                    ' contains no character other than minus, plus, space and digits; otherwise
                    ' the empty-string branch is cast instead. For example, '15' yields 15, while
                    ' '1.5' fails the character test because of the dot.
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa ORDER BY nom DESC"
                    ' The is and vnu queries differ from the vx one: they derive dsk from dsk0
                    ' instead of dkk from dkk0, and they sort by nomis instead of nom, largest
                    ' number first.
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa ORDER BY nomis DESC"
                Else
                    ' When viv is True, the lists are narrowed to rows where any of pop1 to pop5
                    ' equals @uusa or @adda. When viv is False, the whole organisation given by
                    ' @bassa is listed. If the user has no login9 row, viv stays True, so that
                    ' user gets the narrowed lists.
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    ' A row passes the pop test if @uusa or @adda appears in any of pop1 to pop5.
                    ' The parentheses keep that test tied to the org condition; without them, AND
                    ' would bind before OR and rows from other org values could match.
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
            ' "Not executed" means the completion column is empty: dsnk0 for vx, datisp0 for is
            ' and vnu.
            If DropDownList3.SelectedValue = "Не исполненные" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
            ' "Under control" is a flag equal to 1, ktr in vx and kon in is and vnu; rows holding
            ' any other value or NULL are left out.
            If DropDownList3.SelectedValue = "На контроле" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
            ' This is the reverse of the empty-column test, but a NULL in dsnk0 or datisp0
            ' satisfies neither = '' nor <> ''. Such rows therefore appear only under "Все".
            If DropDownList3.SelectedValue = "Исполненные" Then
                If viv = False Then
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand =
            "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
        End Using
        ' Binding here, after the SelectCommand changes, makes each grid run its data source with
        ' the new text.
        GridView1.DataBind()
        GridView2.DataBind()
        GridView3.DataBind()
        ' Session("filter") is written last and holds the raw list value, even one that matched
        ' none of the four checks.
        Session("filter") = DropDownList3.SelectedValue
    End Sub

    ''' <summary>
    ''' Returns Nothing when no connection string of that name is configured, so the
    ''' DefaultConnection entry must exist for any handler here to reach the database.
    ''' </summary>
    Private Shared Function GetConnectionStringByName(ByVal name As String) As String
        Dim returnValue As String = Nothing
        Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
        If settings IsNot Nothing Then
            returnValue = settings.ConnectionString
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Sends one file for Session("nfnf") from the fotvx and phvx tables. The nast query chooses
    ''' the storage path: if nast has several rows, the last fstream value wins; if it has none,
    ''' fotfst stays False and the foto0 column is read instead.
    ''' </summary>
    Protected Sub SaveFileFSFile(sender As Object, e As EventArgs) Handles Button8.Click
        ' Session("nunu") is set before any query, so it is 1 even when no file is found or a
        ' query throws.
        Session("nunu") = 1
        Dim dbReader As SqlDataReader
        Dim sqlCommand As SqlCommand
        Dim fotfst As Boolean
        Using con As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            sqlCommand = New SqlCommand("SELECT fstream FROM nast;", con)
            con.Open()
            dbReader = sqlCommand.ExecuteReader()
            If dbReader.HasRows = True Then
                Do While dbReader.Read()
                    Console.WriteLine(dbReader.GetBoolean(0))
                    fotfst = dbReader.GetBoolean(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            dbReader.Close()
            If fotfst = True Then
                ' Str renders the numeric session value with a leading space for non-negative
                ' numbers; for example, Str(42) gives " 42", which SQL reads as the same number.
                sqlCommand = New SqlCommand("SELECT put FROM fotvx where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                Dim storedName As String = ""
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        ' If several fotvx rows share the dopn value, the last put read becomes
                        ' the name; if none match, storedName keeps its initial value.
                        storedName = dbReader.GetString(0)
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
                ' phvx is matched by name, not by record number, so the put text is the only link
                ' between the two tables.
                sqlCommand = New SqlCommand("SELECT file_stream, name FROM phvx where name = @name;", con)
                sqlCommand.Parameters.AddWithValue("@name", storedName)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        ' A NULL file_stream is only logged, and the loop moves on to the next row
                        ' with that name. If every row is NULL, the handler returns normally and
                        ' the page renders again with no download.
                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
                            ' Clear drops markup already buffered so that only the file bytes
                            ' reach the client. Buffer holds the output until End sends it.
                            Response.Clear()
                            Response.Buffer = True

                            Response.ContentType = "application/octet-stream"

                            ' filename* carries the name percent-encoded as UTF-8, so Cyrillic
                            ' names and names with spaces survive; for example, 'a b.pdf' is sent
                            ' as a%20b.pdf.
                            Response.AddHeader("content-disposition", "attachment;filename*=UTF-8''" & Uri.EscapeDataString(fileName))

                            ' An empty Charset keeps a text charset from being added to the binary
                            ' content type.
                            Response.Charset = ""
                            Response.Cache.SetCacheability(HttpCacheability.NoCache)
                            ' GetSqlBinary(0).Value loads the whole column into one byte array
                            ' before writing, so memory use grows with file size.
                            Response.BinaryWrite(dbReader.GetSqlBinary(0).Value)
                            ' Response.End stops the request by raising ThreadAbortException, so
                            ' only the first row with data is sent. The rest of the loop, the
                            ' Close calls and con.Close are skipped, and the Using block disposes
                            ' the connection while the exception unwinds.
                            Response.End()
                        End If
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
            Else
                ' In this branch the file bytes live in fotvx.foto0 and the download name comes
                ' from put in the same row, so no second table is read.
                sqlCommand = New SqlCommand("SELECT foto0, put FROM fotvx where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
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
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
            End If
            con.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow as the Button8 handler, using fotis and phis. It reads the same
    ''' Session("nfnf") record number, so both buttons look up the same dopn value, each in its own
    ''' tables.
    ''' </summary>
    Protected Sub SaveFileFS1File(sender As Object, e As EventArgs) Handles Button1.Click
        Session("nunu") = 1
        Dim dbReader As SqlDataReader
        Dim sqlCommand As SqlCommand
        Dim fotfst As Boolean
        Using con As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            sqlCommand = New SqlCommand("SELECT fstream FROM nast;", con)
            con.Open()
            dbReader = sqlCommand.ExecuteReader()
            If dbReader.HasRows = True Then
                Do While dbReader.Read()
                    Console.WriteLine(dbReader.GetBoolean(0))
                    ' GetBoolean needs fstream to hold a value; a NULL there throws before any
                    ' file lookup begins.
                    fotfst = dbReader.GetBoolean(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            dbReader.Close()
            If fotfst = True Then
                sqlCommand = New SqlCommand("SELECT put FROM fotis where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                Dim storedName As String = ""
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        storedName = dbReader.GetString(0)
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
                ' This lookup reads only phis, so a file stored under the same name in phvx or
                ' phvn is not found by this button.
                sqlCommand = New SqlCommand("SELECT file_stream, name FROM phis where name = @name;", con)
                sqlCommand.Parameters.AddWithValue("@name", storedName)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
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
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
            Else
                ' With fstream False, the bytes come straight from fotis.foto0, and every row with
                ' this dopn is a candidate until one that has data is written.
                sqlCommand = New SqlCommand("SELECT foto0, put FROM fotis where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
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
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
            End If
            con.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Counterpart of the two handlers above for Button2: it takes names and blobs from fotvnu and
    ''' FileStream data from phvn.
    ''' </summary>
    Protected Sub SaveFileFS2File(sender As Object, e As EventArgs) Handles Button2.Click
        Session("nunu") = 1
        Dim dbReader As SqlDataReader
        Dim sqlCommand As SqlCommand
        Dim fotfst As Boolean
        Using con As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
            sqlCommand = New SqlCommand("SELECT fstream FROM nast;", con)
            con.Open()
            dbReader = sqlCommand.ExecuteReader()
            If dbReader.HasRows = True Then
                Do While dbReader.Read()
                    Console.WriteLine(dbReader.GetBoolean(0))
                    fotfst = dbReader.GetBoolean(0)
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            dbReader.Close()
            If fotfst = True Then
                sqlCommand = New SqlCommand("SELECT put FROM fotvnu where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                Dim storedName As String = ""
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        storedName = dbReader.GetString(0)
                    Loop
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
                ' The pairing here is fotvnu with phvn, while the other handlers pair fotvx with
                ' phvx and fotis with phis.
                sqlCommand = New SqlCommand("SELECT file_stream, name FROM phvn where name = @name;", con)
                sqlCommand.Parameters.AddWithValue("@name", storedName)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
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
                Else
                    Console.WriteLine("No records returned.")
                End If
                dbReader.Close()
            Else
                sqlCommand = New SqlCommand("SELECT foto0, put FROM fotvnu where dopn = " & Str(Session("nfnf")) & ";", con)
                dbReader = sqlCommand.ExecuteReader()
                If dbReader.HasRows = True Then
                    Do While dbReader.Read()
                        Dim fileName As String
                        fileName = dbReader.GetString(1)

                        If dbReader.IsDBNull(0) Then
                            ' If the Stream is unavailable, get the file name.
                            Console.WriteLine("{0} is unavailable.", fileName)
                        Else
                            ' Reset to get rid of any earlier headers.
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
                Else
                    Console.WriteLine("No records returned.")
                End If
                ' Control reaches this point only when no row matched or every row held NULL in
                ' foto0, because a successful write ends the request first.
                dbReader.Close()
            End If
            con.Close()
        End Using
    End Sub

End Class
