Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class _Default
    Inherits Page

    ''' <summary>
    ''' Builds the whole page on every request. For a signed-in user it loads the user's rights and
    ''' hides registers the user may not open. It picks the organisation and its numbering fields. A
    ''' link's key (id=, if=, ip=, ig=) is turned into a session selection followed by a redirect,
    ''' and a URL without a query string shows the stored document or file. Last, it sets the list
    ''' query for the chosen status filter and binds the visible grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' The six fields from rekv (pre1..pre3 into prevx, preis and prevnu; pos1..pos3 into
        ' posvx, posis and posvnu) only decide, at the end of the method, whether each
        ' register's number column sorts as text or as a number.
        Dim prevx As String = ""
        Dim preis As String = ""
        Dim prevnu As String = ""
        Dim posvx As String = ""
        Dim posis As String = ""
        Dim posvnu As String = ""
        ' viv starts True so that, when login9 has no row for the user, the restricted paths are
        ' taken further down: the addressee check on each link and the list queries that also test
        ' @uusa and @adda against pop1..pop5.
        Dim viv As Boolean = True
        ' When login9 has no row for the user, this placeholder is what the second login9 lookup
        ' receives as @key, so Session("aad") changes only if a row with parent '0_' happens to
        ' carry that key.
        Dim parentLogin As String = "не задан"

        ' strslov first holds the organisation name kept in Session("orgaa") and feeds the second
        ' rekv lookup. In the outgoing detail it is later reused to build the joined recipient
        ' list.
        Dim strslov As String
        ' baas and Session("baas") are always written together from here on: initial 1, each rekv
        ' row read, or 0 for an empty rekv. The local copy is only assigned in this method, never
        ' branched on.
        Dim baas As Decimal = 1
        ' baasbo5 works as a flag. It becomes 1 when rekv has no row with nn = 1, which means a
        ' default organisation must be picked from the other rekv rows.
        Dim baasbo5 As Decimal
        ' There is one access flag per register: vivvx for incoming, vivis for outgoing and vivvnu
        ' for internal. They are filled from login10 and used only to prune DropDownList1.
        Dim vivvx As Boolean
        Dim vivis As Boolean
        Dim vivvnu As Boolean
        ' perr holds login9.usv, the rights set. It stays 0 when the user has no login9 row, so
        ' the three login10 lookups then ask for usv 0.
        Dim perr As Decimal = 0

        ' The version label is set before the sign-in check, so it appears for signed-in and
        ' signed-out requests alike.
        vers.Text = "Регистрация документов организации 4.3 версия MS SQL (Web клиент)"

        ' Session("baas") starts at 1 on every request. It keeps that value only if none of the
        ' rekv steps below sets it.
        Session("baas") = baas

        ' Everything down to the matching Else needs Session("identy") to be exactly "Yes". An
        ' unset value compares as unequal, so such requests take the signed-out branch at the end.
        If Session("identy") = "Yes" Then
            ' The title names the user from Session("usverr"). That same name is compared against
            ' pop1..pop5 in the link checks and used for the sign-in lookups below.
            Page.Title = "Пользователь " + Session("usverr")
            ' Session("uus") mirrors the signed-in user's name for this request.
            Session("uus") = Session("usverr")
            ' The signed-out branch at the end of the If reverses these three visibility settings,
            ' so Panel1, Panel10 and Panel2 are set on every request, whichever branch runs.
            Panel1.Visible = False
            Panel10.Visible = False
            Panel2.Visible = True
            ' One connection serves all the login9, login10 and rekv lookups. Each reader is
            ' closed before the next ExecuteReader, because the connection allows only one open
            ' reader at a time.
            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))

                ' The login9 row for the signed-in user gives parent (parentLogin), viv and usv (perr),
                ' the rights set used for login10.
                Dim command9 As New SqlCommand("SELECT parent, viv, usv FROM login9 where text = @text;", connection)
                ' Convert.ToString turns an unset session value into an empty string. The query
                ' then matches only a login9 row whose text is empty.
                command9.Parameters.AddWithValue("@text", Convert.ToString(Session("usverr")))
                connection.Open()
                Dim reader9 As SqlDataReader = command9.ExecuteReader()
                ' When login9 has several rows for this user, the last one read wins. When it has
                ' none, parentLogin stays "не задан", viv stays True and perr stays 0.
                If (reader9.HasRows) Then
                    While reader9.Read
                        ' The typed getters here throw on NULL or on a mismatched type. This line
                        ' reads all three columns first, so parent and viv must be non-NULL and
                        ' usv a decimal for any matched row.
                        Console.WriteLine(reader9.GetString(0) & vbTab & reader9.GetBoolean(1) & vbTab & reader9.GetDecimal(2))
                        ' Session("aab") keeps the parent value untrimmed, exactly as read, while
                        ' parentLogin carries the same value into the '0_' lookup that follows.
                        Session("aab") = reader9.GetString(0)
                        parentLogin = reader9.GetString(0)
                        viv = reader9.GetBoolean(1)
                        ' perr is later written into SQL text with Str. A fractional usv such as
                        ' 2.5 would appear there as " 2.5".
                        perr = reader9.GetDecimal(2)
                        ' Session("vivas") keeps the same flag for later requests. This method
                        ' itself branches only on the local viv.
                        Session("vivas") = reader9.GetBoolean(1)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader9.Close()
                ' The entry with parent '0_' whose key equals the user's parent supplies
                ' Session("aad"). That is a second name matched against a document's addressees,
                ' alongside the user's own name. If no row matches, Session("aad") keeps the value
                ' it had before this request.
                command9 = New SqlCommand("SELECT text, parent FROM login9 where [key] = @key and parent = '0_' ;", connection)
                ' The key comes from the parent value of the last login9 row read above, or from
                ' the "не задан" placeholder when the user had no row.
                command9.Parameters.AddWithValue("@key", parentLogin)
                reader9 = command9.ExecuteReader()
                If (reader9.HasRows) Then
                    While reader9.Read
                        Console.WriteLine(reader9.GetString(0) + vbTab + reader9.GetString(1))
                        ' The name is trimmed here, matching the trimmed pop1..pop5 values it is
                        ' later compared with in the link checks.
                        Session("aad") = Trim(reader9.GetString(0))
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader9.Close()

                ' Reads the access flag kl for each register from login10, keyed by the rights set
                ' perr and the register's full name. For perr 3, Str gives " 3", and SQL Server
                ' ignores the leading space. When several rows match, the last one read wins.
                command9 = New SqlCommand("SELECT text, kl FROM login10 where usv = " + Microsoft.VisualBasic.Str(perr) + " and text='Входящая корреспонденция' ;", connection)
                reader9 = command9.ExecuteReader()
                If (reader9.HasRows) Then
                    While reader9.Read
                        Console.WriteLine(reader9.GetString(0) & vbTab & reader9.GetBoolean(1))
                        ' kl must be a non-NULL bit column, because GetBoolean throws on NULL or
                        ' on any other type. The last matching row decides the incoming flag.
                        vivvx = reader9.GetBoolean(1)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader9.Close()

                ' Same lookup for the outgoing register. Its flag goes to vivis and follows the
                ' same last-row-wins rule.
                command9 = New SqlCommand("SELECT text, kl FROM login10 where usv = " + Microsoft.VisualBasic.Str(perr) + " and text='Исходящая корреспонденция' ;", connection)
                reader9 = command9.ExecuteReader()
                If (reader9.HasRows) Then
                    While reader9.Read
                        Console.WriteLine(reader9.GetString(0) & vbTab & reader9.GetBoolean(1))
                        vivis = reader9.GetBoolean(1)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader9.Close()

                ' Same lookup for the internal register. Its flag goes to vivvnu.
                command9 = New SqlCommand("SELECT text, kl FROM login10 where usv = " + Microsoft.VisualBasic.Str(perr) + " and text='Внутренние документы' ;", connection)
                reader9 = command9.ExecuteReader()
                If (reader9.HasRows) Then
                    While reader9.Read
                        Console.WriteLine(reader9.GetString(0) & vbTab & reader9.GetBoolean(1))
                        vivvnu = reader9.GetBoolean(1)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader9.Close()

                ' A Boolean compared with 0 is True when the flag is False. The flag is also False
                ' when login10 has no row for that register, so the register is removed from the
                ' choice. Items.Remove by text does nothing if the item is already gone, and this
                ' runs on every request.
                If vivvx = 0 Then
                    ' The removal string has to match the list item exactly. The same words are
                    ' what SelectedValue is compared with in the register blocks below, so
                    ' renaming an item means changing every copy of the name.
                    DropDownList1.Items.Remove("Входящие")

                End If
                If vivis = 0 Then
                    DropDownList1.Items.Remove("Исходящие")
                End If
                If vivvnu = 0 Then
                    DropDownList1.Items.Remove("Внутренние")
                End If


                ' command22 and reader22 are reused for up to five rekv queries in turn. Each
                ' reader is closed before the next ExecuteReader on the shared connection.
                Dim command22 As SqlCommand
                Dim reader22 As SqlDataReader

                ' strslov is read before the block below may update Session("orgaa"). On the
                ' request that first sets that value, the second rekv lookup still uses the older
                ' one.
                strslov = Session("orgaa")
                ' Only on first load is the stored organisation pushed into DropDownList2. On a
                ' postback the list keeps whatever the user picked.
                If Not IsPostBack Then
                    ' Trim of an unset value gives an empty string, so the length test also skips
                    ' a missing organisation name. A name that rekv no longer holds is skipped
                    ' too, so the list is bound here to look it up.
                    If Len(Trim(strslov)) > 1 Then
                        DropDownList2.DataBind()
                        ' Setting SelectedValue to a value the list does not hold throws, so
                        ' FindByValue guards the assignment.
                        If DropDownList2.Items.FindByValue(strslov) IsNot Nothing Then
                            DropDownList2.SelectedValue = strslov
                        End If
                    End If
                End If

                ' Not applies to the whole comparison, and an unset Session("babba") is not equal
                ' to 1, so this block runs until a default organisation has been picked once. If
                ' rekv has a row with nn = 1, the default pick is skipped and babba is never set,
                ' so this check repeats on every request.
                If Not Session("babba") = 1 Then

                    baasbo5 = 0

                    ' This probe only asks whether a row with nn = 1 exists. None of its columns
                    ' are read.
                    command22 = New SqlCommand("SELECT nn,pre1,pre2,pre3,pos1,pos2,pos3 FROM rekv where nn=1 ;", connection)
                    reader22 = command22.ExecuteReader()
                    If (reader22.HasRows) Then
                        baasbo5 = 0
                    Else
                        baasbo5 = 1
                    End If
                    reader22.Close()
                    If baasbo5 = 1 Then
                        ' With no nn = 1 row, rows are read in descending nn order and each one
                        ' overwrites baas, so baas ends as the lowest nn. On first load the
                        ' selection ends on the lowest-numbered row with a non-blank naim.
                        ' Example: rows 7, 4 and 2, with a blank name on row 2, give baas 2 and
                        ' row 4's name. The lookup after this block then sets baas to 4.
                        command22 = New SqlCommand("SELECT nn,pre1,pre2,pre3,pos1,pos2,pos3,naim FROM rekv ORDER BY nn DESC;", connection)
                        reader22 = command22.ExecuteReader()
                        If (reader22.HasRows) Then
                            While reader22.Read
                                Console.WriteLine(reader22.GetDecimal(0) & vbTab & reader22.GetString(1) & vbTab & reader22.GetString(2) & vbTab & reader22.GetString(3) & vbTab & reader22.GetString(4) & vbTab & reader22.GetString(5) & vbTab & reader22.GetString(6) & vbTab & reader22.GetString(7))
                                baas = reader22.GetDecimal(0)
                                Session("baas") = baas
                                ' On a postback the loop still moves baas through the rows, but
                                ' the list selection, Session("babba") and Session("orgaa") change
                                ' only on first load.
                                If Not IsPostBack Then

                                    ' A name of one character or less after trimming is skipped.
                                    ' Such a row still passes its nn to baas but never becomes the
                                    ' selected organisation.
                                    If Len(Trim(reader22.GetString(7))) > 1 Then
                                        ' This assignment needs naim to be one of DropDownList2's
                                        ' items, or setting SelectedValue throws. Because rows
                                        ' come in descending nn order, a later qualifying row
                                        ' overwrites an earlier pick.
                                        DropDownList2.SelectedValue = reader22.GetString(7)
                                        ' Once this is 1, later requests skip the whole
                                        ' default-pick block.
                                        Session("babba") = 1
                                        Session("orgaa") = reader22.GetString(7)
                                    End If

                                End If

                            End While
                        Else
                            ' An empty rekv table leaves baas and Session("baas") at 0.
                            baas = 0
                            Session("baas") = 0
                        End If
                        reader22.Close()
                        baasbo5 = 0
                    End If
                End If

                ' Loads the numbering prefixes and suffixes of the organisation selected in
                ' DropDownList2. The second lookup, by strslov, runs after this one and overrides
                ' these values whenever that name has a rekv row. The stored organisation
                ' therefore wins over the list selection.
                command22 = New SqlCommand("SELECT nn,pre1,pre2,pre3,pos1,pos2,pos3 FROM rekv where naim=@naim;", connection)
                ' If DropDownList2 has no items, SelectedValue is an empty string, and this lookup
                ' then finds only a rekv row with an empty naim.
                command22.Parameters.AddWithValue("@naim", Trim(DropDownList2.SelectedValue))
                reader22 = command22.ExecuteReader()
                If (reader22.HasRows) Then
                    While reader22.Read
                        Console.WriteLine(reader22.GetDecimal(0) & vbTab & reader22.GetString(1) & vbTab & reader22.GetString(2) & vbTab & reader22.GetString(3) & vbTab & reader22.GetString(4) & vbTab & reader22.GetString(5) & vbTab & reader22.GetString(6))
                        ' GetString throws on NULL, so pre1..pre3 and pos1..pos3 must be non-NULL
                        ' strings in any rekv row that matches.
                        Session("baas") = reader22.GetDecimal(0)
                        baas = reader22.GetDecimal(0)
                        prevx = reader22.GetString(1)
                        preis = reader22.GetString(2)
                        prevnu = reader22.GetString(3)
                        posvx = reader22.GetString(4)
                        posis = reader22.GetString(5)
                        posvnu = reader22.GetString(6)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader22.Close()

                ' Example: the list shows organisation A with nn 2 while Session("orgaa") holds B
                ' with nn 5, and both have rekv rows. This second lookup runs last, so baas ends
                ' as 5 and B's prefixes and suffixes decide the sort columns.
                command22 = New SqlCommand("SELECT nn,pre1,pre2,pre3,pos1,pos2,pos3 FROM rekv where naim=@naim;", connection)
                ' An unset strslov trims to an empty string, so this lookup then matches only a
                ' row with an empty naim and otherwise leaves the values from the first lookup.
                command22.Parameters.AddWithValue("@naim", Trim(strslov))
                reader22 = command22.ExecuteReader()
                If (reader22.HasRows) Then
                    While reader22.Read
                        Console.WriteLine(reader22.GetDecimal(0) & vbTab & reader22.GetString(1) & vbTab & reader22.GetString(2) & vbTab & reader22.GetString(3) & vbTab & reader22.GetString(4) & vbTab & reader22.GetString(5) & vbTab & reader22.GetString(6))
                        Session("baas") = reader22.GetDecimal(0)
                        baas = reader22.GetDecimal(0)
                        prevx = reader22.GetString(1)
                        preis = reader22.GetString(2)
                        prevnu = reader22.GetString(3)
                        posvx = reader22.GetString(4)
                        posis = reader22.GetString(5)
                        posvnu = reader22.GetString(6)
                    End While
                Else
                    Console.WriteLine("No rows found.")
                End If
                reader22.Close()
                connection.Close()
            End Using

            Dim str, str1 As String
            str = Request.Url.AbsoluteUri
            Dim sta As Integer

            ' str1 is everything after the last '=' in the full URL, and str2 is the three
            ' characters ending at that '='. For …/Default.aspx?id=57, str1 is "57" and str2 is
            ' "id=". With no '=' at all, sta is 0, str1 is the whole URL and str2 is empty, so
            ' none of the keys below match.
            sta = InStrRev(str, "=")

            ' Len(str) - sta is the number of characters after the last '='. For a 30-character
            ' URL ending in "id=57", sta is 28 and the last 2 characters, "57", remain.
            str1 = Microsoft.VisualBasic.Right(str, Len(str) - sta)
            ' For the known keys, what is left after these removals is passed to CInt further
            ' down. A remainder that does not convert to an integer raises an exception there and
            ' ends the request.
            str1 = Replace(str1, "'", "")
            ' Each Replace is case-sensitive and runs once, in this order, so only the exact
            ' lower-case and upper-case forms listed are removed. For example "57%" becomes "57".
            str1 = Replace(str1, "»", "")
            str1 = Replace(str1, "«", "")
            str1 = Replace(str1, "--", "")
            str1 = Replace(str1, "%", "")
            str1 = Replace(str1, "*", "")
            str1 = Replace(str1, "+", "")
            ' The word removals act on substrings anywhere in the value, not only on whole words.
            str1 = Replace(str1, "from", "")
            str1 = Replace(str1, "FROM", "")
            str1 = Replace(str1, "or", "")
            str1 = Replace(str1, "OR", "")
            str1 = Replace(str1, "and", "")
            str1 = Replace(str1, "AND", "")
            str1 = Replace(str1, "select", "")
            str1 = Replace(str1, "SELECT", "")
            str1 = Replace(str1, "union", "")
            str1 = Replace(str1, "UNION", "")
            str1 = Replace(str1, "where", "")
            str1 = Replace(str1, "WHERE", "")
            str1 = Replace(str1, "update", "")
            str1 = Replace(str1, "UPDATE", "")
            str1 = Replace(str1, "drop", "")
            str1 = Replace(str1, "DROP", "")
            str1 = Replace(str1, "table", "")
            str1 = Replace(str1, "TABLE", "")
            Dim str2 As String
            ' Left(str, sta) keeps the URL up to and including the last '=', and Right(..., 3)
            ' takes its final three characters. For "…?if=12" this gives "if=".
            str2 = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(str, sta), 3)

            Dim juraa As String
            ' juraa holds the register remembered in Session("jura0"). An unset value matches none
            ' of the three register names.
            juraa = Session("jura0")

            If Not IsPostBack Then

                ' The saved register is restored only if it is one of the three known values. A
                ' register already removed above cannot be selected this way.
                If juraa = "Входящие" Or juraa = "Исходящие" Or juraa = "Внутренние" Then
                    ' The restored register is set before the register blocks below read
                    ' SelectedValue, so on first load it decides which block runs.
                    DropDownList1.SelectedValue = juraa
                End If
            Else
                ' On a postback that switches the register, only the session slot for the current
                ' URL's key (str2) is cleared, so a number meant for one register is not looked up
                ' in another register's tables.
                If juraa <> DropDownList1.SelectedValue Then
                    If juraa = "Входящие" Or juraa = "Исходящие" Or juraa = "Внутренние" Then

                        ' str2 comes from the URL of the posted request, so only the slot for a
                        ' key present in that URL is cleared. A postback to a plain Default.aspx
                        ' clears none of them.
                        If str2 = "id=" Then
                            Session("nini") = 0
                        End If

                        If str2 = "if=" Then
                            Session("nfnf") = 0
                        End If

                        If str2 = "ip=" Then
                            Session("nfnfp") = 0
                        End If

                        If str2 = "ig=" Then
                            Session("nfnfg") = 0
                        End If

                    End If
                End If
            End If

            ' Incoming register. A link's key says what its number refers to: id= a vx document
            ' (nom), if= a fotvx file (dopn), ip= a vxpril attachment (nono), ig= an avxof file
            ' (dopn). Each kind has its own session slot: nini, nfnf, nfnfp and nfnfg.
            If DropDownList1.SelectedValue = "Входящие" Then

                ' An unset session value compares as 0, so the button stays hidden until a number
                ' has been stored.
                If Session("nfnf") > 0 Then

                    Dim filnam0 As String
                    filnam0 = ""


                    ' Each file-name lookup opens its own short-lived connection, and the Using
                    ' block disposes it even if a getter throws part way.
                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        ' Str adds a leading space to a non-negative number (57 gives " 57"). If
                        ' fotvx has no such row, the button is still shown, labelled with an empty
                        ' file name.
                        Dim command21 As New SqlCommand("SELECT put FROM fotvx where dopn = " + Microsoft.VisualBasic.Str(Session("nfnf")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                ' With several fotvx rows for the same dopn, the last name read is
                                ' the one shown on the button.
                                filnam0 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    ' The caption is a fixed prefix plus the trimmed file name. With no fotvx row
                    ' it is the prefix alone.
                    Button8.Text = "Открыть файл " + Trim(filnam0)
                    ' Visible = 1 relies on VB converting a nonzero number to True, and 0 converts
                    ' to False. The same pattern is used for every panel and button in this
                    ' method.
                    Button8.Visible = 1
                    ' When several file buttons are shown, the last SetFocus call decides which
                    ' one gets the focus.
                    SetFocus(Button8)
                Else


                    ' With no file selected, that is Session("nfnf") 0 or unset, the incoming file
                    ' button is hidden.
                    Button8.Visible = 0
                End If


                ' Attachment selected by an ip= link: the file name comes from vxpril.pdf, keyed
                ' by nono.
                If Session("nfnfp") > 0 Then

                    Dim filnam1 As String
                    filnam1 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        ' Str turns the stored number into SQL text, " 12" for 12. This point is
                        ' reached only when the value is above 0.
                        Dim command21 As New SqlCommand("SELECT pdf FROM vxpril where nono = " + Microsoft.VisualBasic.Str(Session("nfnfp")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam1 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button3.Text = "Открыть файл " + Trim(filnam1)
                    Button3.Visible = 1
                    ' This SetFocus runs after Button8's, so Button3 takes the focus when both
                    ' buttons are shown.
                    SetFocus(Button3)
                Else

                    Button3.Visible = 0
                End If


                ' File selected by an ig= link: the file name comes from avxof.foto1, keyed by
                ' dopn.
                If Session("nfnfg") > 0 Then

                    Dim filnam2 As String
                    filnam2 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        ' avxof.foto1 gives the caption text. dopn is matched against the number
                        ' stored from an ig= link.
                        Dim command21 As New SqlCommand("SELECT foto1 FROM avxof where dopn = " + Microsoft.VisualBasic.Str(Session("nfnfg")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam2 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button5.Text = "Открыть файл " + Trim(filnam2)
                    Button5.Visible = 1
                    ' Button5's SetFocus is the last one in the incoming register, so it wins
                    ' whenever the ig= button is shown.
                    SetFocus(Button5)
                Else

                    Button5.Visible = 0
                End If

                ' A URL ending in "aspx" has no query string, and only then is a stored selection
                ' shown. A URL with a query string goes to the Else branch, which stores the new
                ' selection and redirects back here. A request for the site root does not end in
                ' "aspx" and has no '=', so it matches no key and is simply redirected to
                ' Default.aspx.
                If Microsoft.VisualBasic.Right(Request.Url.AbsoluteUri, 4) = "aspx" Then

                    ' Session("nini") holds the open document number. When it is above 0, the
                    ' incoming detail in Panel4 replaces the list.
                    If Session("nini") > 0 Then
                        ' In each branch exactly one of Panel3..Panel6 is made visible: Panel3 for
                        ' the list, Panel4 for incoming, Panel5 for outgoing and Panel6 for
                        ' internal detail.
                        Panel3.Visible = 0
                        Panel4.Visible = 1
                        Panel5.Visible = 0
                        Panel6.Visible = 0
                        Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))

                            ' The order of this SELECT fixes the reader indices used below: 17 is
                            ' ktr, 18 is period and 25 is foto2. Adding or moving a column shifts
                            ' every later index.
                            Dim command222 As New SqlCommand("SELECT nmestonah,datt0,nosit,tip,otpr,Nish,Datish0,Pol,Dop5,tema,Dop6,dapo0,Dresol0,Dop4,Nashin,Nashdat0,dkk0,ktr,period,Dsnk0,Otmet,Mestonah,Dop1,Dop2,Dop3,foto2 FROM vx where nom = " + Microsoft.VisualBasic.Str(Session("nini")) + ";", connection)
                            connection.Open()
                            Dim reader222 As SqlDataReader = command222.ExecuteReader()
                            If (reader222.HasRows) Then
                                ' Every column read here must be non-NULL, because SqlDataReader's
                                ' typed getters throw on a NULL value.
                                While reader222.Read
                                    ' This line reads every column once with its typed getter, so
                                    ' a NULL in any of them throws here, before any label is
                                    ' filled.
                                    Console.WriteLine(reader222.GetString(0) & vbTab & reader222.GetString(1) & vbTab & reader222.GetString(2) & vbTab & reader222.GetString(3) & vbTab & reader222.GetString(4) & vbTab & reader222.GetString(5) & vbTab & reader222.GetString(6) & vbTab & reader222.GetString(7) & vbTab & reader222.GetString(8) & vbTab & reader222.GetString(9) & vbTab & reader222.GetString(10) & vbTab & reader222.GetString(11) & vbTab & reader222.GetString(12) & vbTab & reader222.GetString(13) & vbTab & reader222.GetString(14) & vbTab & reader222.GetString(15) & vbTab & reader222.GetString(16) & vbTab & reader222.GetBoolean(17) & vbTab & reader222.GetDecimal(18) & vbTab & reader222.GetString(19) & vbTab & reader222.GetString(20) & vbTab & reader222.GetString(21) & vbTab & reader222.GetString(22) & vbTab & reader222.GetString(23) & vbTab & reader222.GetString(24) & vbTab & reader222.GetString(25))


                                    ' Indices follow the SELECT list: 0 (nmestonah) goes to
                                    ' Nomervx, 1 (datt0) to Datvx, and so on in step.
                                    Nomervx.Text = reader222.GetString(0)
                                    Datvx.Text = reader222.GetString(1)
                                    Nositvx.Text = reader222.GetString(2)
                                    Tipvx.Text = reader222.GetString(3)
                                    Otprvx.Text = reader222.GetString(4)
                                    Nishvx.Text = reader222.GetString(5)
                                    Datishvx.Text = reader222.GetString(6)
                                    Polvx.Text = reader222.GetString(7)
                                    Dop5vx.Text = reader222.GetString(8)
                                    Temavx.Text = reader222.GetString(9)
                                    Dop6vx.Text = reader222.GetString(10)
                                    Dapovx.Text = reader222.GetString(11)
                                    Dresolvx.Text = reader222.GetString(12)
                                    Dop4vx.Text = reader222.GetString(13)
                                    Nashinvx.Text = reader222.GetString(14)
                                    Nashdatvx.Text = reader222.GetString(15)
                                    Dkkvx.Text = reader222.GetString(16)
                                    ' ktr is read as a bit, and True shows "Да" while False shows
                                    ' "Нет".
                                    If reader222.GetBoolean(17) = True Then
                                        Ktrvx.Text = "Да"
                                    Else
                                        Ktrvx.Text = "Нет"
                                    End If
                                    ' period is a code from 0 to 3 (once, monthly, quarterly,
                                    ' yearly). Any other value leaves Periodvx with the text it
                                    ' already had.
                                    If reader222.GetDecimal(18) = 0 Then
                                        Periodvx.Text = "Разово"
                                    End If
                                    If reader222.GetDecimal(18) = 1 Then
                                        Periodvx.Text = "Ежемесячно"
                                    End If
                                    If reader222.GetDecimal(18) = 2 Then
                                        Periodvx.Text = "Ежеквартально"
                                    End If
                                    If reader222.GetDecimal(18) = 3 Then
                                        Periodvx.Text = "Ежегодно"
                                    End If
                                    Dsnkvx.Text = reader222.GetString(19)
                                    Otmetvx.Text = reader222.GetString(20)
                                    Mestonahvx.Text = reader222.GetString(21)
                                    Dop1vx.Text = reader222.GetString(22)
                                    Dop2vx.Text = reader222.GetString(23)
                                    Dop3vx.Text = reader222.GetString(24)
                                    ' foto2 is an optional extra file name. A blank value hides
                                    ' Panel7 and its open button.
                                    If Trim(reader222.GetString(25)) = "" Then
                                        Panel7.Visible = 0
                                    Else
                                        ' Button9 carries the trimmed foto2 name after the same
                                        ' caption prefix as the other file buttons.
                                        Button9.Text = "Открыть файл " + Trim(reader222.GetString(25))
                                        Label1.Text = "Произвольный файл: "
                                        Panel7.Visible = 1
                                    End If

                                End While
                            Else
                                ' If vx has no row with this number, Panel4 stays visible and its
                                ' labels keep whatever text they already had.
                                Console.WriteLine("No rows found.")
                            End If
                            reader222.Close()
                            connection.Close()
                        End Using
                    Else
                        ' With no document selected, the register list (Panel3) is shown and the
                        ' selection is set to 0.
                        Panel3.Visible = 1
                        Panel4.Visible = 0
                        Panel5.Visible = 0
                        Panel6.Visible = 0
                        ' Writing 0 here turns an unset or non-positive value into an explicit 0.
                        ' GridView_RowDataBound reads it with the same > 0 test to decide which
                        ' row to highlight.
                        Session("nini") = 0
                    End If

                Else
                    ' The file selections are cleared before the key is read, so following a new
                    ' link closes any open file. Session("nini") is not cleared here and keeps the
                    ' open document unless the key is id=.
                    Session("nfnf") = 0
                    Session("nfnfp") = 0
                    Session("nfnfg") = 0

                    ' viv holds login9.viv. When it is False the user sees the whole register,
                    ' and the link's number is stored without any addressee check. The default
                    ' True is kept when login9 has no row for the user, and it means the checks in
                    ' the Else part apply.
                    If viv = 0 Then
                        If str2 = "id=" Then
                            ' Only one key can match, because str2 has a single value, and each of
                            ' the four Ifs writes its own slot. CInt("57") is 57, and a text such
                            ' as "5.6" is rounded to 6.
                            Session("nini") = CInt(str1)
                        End If

                        If str2 = "if=" Then
                            Session("nfnf") = CInt(str1)
                        End If

                        If str2 = "ip=" Then
                            Session("nfnfp") = CInt(str1)
                        End If

                        If str2 = "ig=" Then
                            Session("nfnfg") = CInt(str1)
                        End If

                        ' Redirecting drops the query string, so the next request takes the aspx
                        ' branch above and shows what was stored. Response.Redirect ends the
                        ' request, so no code after it runs.
                        Response.Redirect("Default.aspx")
                    Else
                        ' On the restricted path a number is stored only after the addressees of
                        ' the owning document pass the check.
                        If str2 = "id=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                ' Here the URL text goes in as a parameter, and SQL Server
                                ' converts it for the comparison with nom.
                                Dim command28 As New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vx where nom = @nom;", connection)
                                command28.Parameters.AddWithValue("@nom", str1)
                                connection.Open()
                                Dim reader28 As SqlDataReader = command28.ExecuteReader()
                                If (reader28.HasRows) Then
                                    While reader28.Read

                                        ' This line reads pop1..pop5 with GetString, which throws
                                        ' on NULL. Any vx row checked this way needs all five
                                        ' filled, even if only with empty strings.
                                        Console.WriteLine(reader28.GetString(0) + vbTab + reader28.GetString(1) + vbTab + reader28.GetString(2) + vbTab + reader28.GetString(3) + vbTab + reader28.GetString(4))
                                        ' Access rule: the document is opened only if one of its
                                        ' five addressee fields, trimmed, equals the user's name
                                        ' (usverr) or the name held in Session("aad"). The list
                                        ' queries below test the same five fields against @uusa
                                        ' and @adda, so keep the two in step. If no vx row has
                                        ' this number, Session("nini") keeps its earlier value.
                                        If (Trim(reader28.GetString(0)) = Session("usverr")) Or (Trim(reader28.GetString(1)) = Session("usverr")) Or (Trim(reader28.GetString(2)) = Session("usverr")) Or (Trim(reader28.GetString(3)) = Session("usverr")) Or (Trim(reader28.GetString(4)) = Session("usverr")) Or (Trim(reader28.GetString(0)) = Session("aad")) Or (Trim(reader28.GetString(1)) = Session("aad")) Or (Trim(reader28.GetString(2)) = Session("aad")) Or (Trim(reader28.GetString(3)) = Session("aad")) Or (Trim(reader28.GetString(4)) = Session("aad")) Then
                                            ' What gets stored is the number from the URL as an
                                            ' integer, for example 57 from id=57.
                                            Session("nini") = CInt(str1)
                                        Else
                                            ' A failed check writes 0 rather than keeping the old
                                            ' value. After the redirect a refused link therefore
                                            ' also closes the open document and shows the list.
                                            Session("nini") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader28.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "if=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' A file is checked through the document it belongs to. nnreg
                                ' gives the document number, and the addressee rule is then
                                ' applied to that vx row. With no fotvx row, nomreg stays 0 and
                                ' the second query looks for nom 0. With several rows, the last
                                ' one read wins.
                                Dim command29 As New SqlCommand("SELECT nnreg FROM fotvx where dopn = @dopn;", connection)
                                command29.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader29 As SqlDataReader = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read
                                        Console.WriteLine(reader29.GetDecimal(0))
                                        ' If several fotvx rows share this dopn, the owner of the
                                        ' last one read is the document that gets checked.
                                        nomreg = reader29.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                ' Str writes the Decimal into the SQL text, so a nomreg of 57
                                ' becomes " 57".
                                command29 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vx where nom = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)

                                reader29 = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read

                                        Console.WriteLine(reader29.GetString(0) + vbTab + reader29.GetString(1) + vbTab + reader29.GetString(2) + vbTab + reader29.GetString(3) + vbTab + reader29.GetString(4))
                                        If (Trim(reader29.GetString(0)) = Session("usverr")) Or (Trim(reader29.GetString(1)) = Session("usverr")) Or (Trim(reader29.GetString(2)) = Session("usverr")) Or (Trim(reader29.GetString(3)) = Session("usverr")) Or (Trim(reader29.GetString(4)) = Session("usverr")) Or (Trim(reader29.GetString(0)) = Session("aad")) Or (Trim(reader29.GetString(1)) = Session("aad")) Or (Trim(reader29.GetString(2)) = Session("aad")) Or (Trim(reader29.GetString(3)) = Session("aad")) Or (Trim(reader29.GetString(4)) = Session("aad")) Then
                                            ' On success the file's own number from the link is
                                            ' stored, not the document number. The Button8 lookup
                                            ' above reads fotvx with it.
                                            Session("nfnf") = CInt(str1)
                                        Else
                                            ' A refusal clears the slot, so no file button appears
                                            ' after the redirect.
                                            Session("nfnf") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "ip=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                ' nomreg is declared inside this block, so it starts at 0 on each
                                ' pass through it.
                                Dim nomreg As Decimal
                                ' Same two-step check for an attachment: vxpril.nomm gives the
                                ' number of the owning vx document.
                                Dim command30 As New SqlCommand("SELECT nomm FROM vxpril where nono = @nono;", connection)
                                command30.Parameters.AddWithValue("@nono", str1)
                                connection.Open()
                                Dim reader30 As SqlDataReader = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read
                                        Console.WriteLine(reader30.GetDecimal(0))
                                        ' If several vxpril rows share this nono, the owner of the
                                        ' last one read is the document that gets checked.
                                        nomreg = reader30.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                ' The attachment belongs to an incoming document, so its
                                ' addressees are read from vx by the nomm found above.
                                command30 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vx where nom = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader30 = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read

                                        Console.WriteLine(reader30.GetString(0) + vbTab + reader30.GetString(1) + vbTab + reader30.GetString(2) + vbTab + reader30.GetString(3) + vbTab + reader30.GetString(4))
                                        If (Trim(reader30.GetString(0)) = Session("usverr")) Or (Trim(reader30.GetString(1)) = Session("usverr")) Or (Trim(reader30.GetString(2)) = Session("usverr")) Or (Trim(reader30.GetString(3)) = Session("usverr")) Or (Trim(reader30.GetString(4)) = Session("usverr")) Or (Trim(reader30.GetString(0)) = Session("aad")) Or (Trim(reader30.GetString(1)) = Session("aad")) Or (Trim(reader30.GetString(2)) = Session("aad")) Or (Trim(reader30.GetString(3)) = Session("aad")) Or (Trim(reader30.GetString(4)) = Session("aad")) Then
                                            ' The attachment's own number goes to
                                            ' Session("nfnfp"), and after the redirect Button3's
                                            ' caption is read from vxpril.pdf with it.
                                            Session("nfnfp") = CInt(str1)
                                        Else
                                            Session("nfnfp") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                connection.Close()
                            End Using
                        End If


                        If str2 = "ig=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' Same two-step check for an avxof file: nnreg gives the owning vx
                                ' document number.
                                Dim command30 As New SqlCommand("SELECT nnreg FROM avxof where dopn = @dopn;", connection)
                                command30.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader30 As SqlDataReader = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read
                                        Console.WriteLine(reader30.GetDecimal(0))
                                        nomreg = reader30.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                ' As for if=, a missing avxof row leaves nomreg at 0.
                                command30 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vx where nom = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader30 = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read

                                        Console.WriteLine(reader30.GetString(0) + vbTab + reader30.GetString(1) + vbTab + reader30.GetString(2) + vbTab + reader30.GetString(3) + vbTab + reader30.GetString(4))
                                        If (Trim(reader30.GetString(0)) = Session("usverr")) Or (Trim(reader30.GetString(1)) = Session("usverr")) Or (Trim(reader30.GetString(2)) = Session("usverr")) Or (Trim(reader30.GetString(3)) = Session("usverr")) Or (Trim(reader30.GetString(4)) = Session("usverr")) Or (Trim(reader30.GetString(0)) = Session("aad")) Or (Trim(reader30.GetString(1)) = Session("aad")) Or (Trim(reader30.GetString(2)) = Session("aad")) Or (Trim(reader30.GetString(3)) = Session("aad")) Or (Trim(reader30.GetString(4)) = Session("aad")) Then
                                            ' On success the avxof number is stored, and after the
                                            ' redirect Button5 is labelled from avxof.foto1.
                                            Session("nfnfg") = CInt(str1)
                                        Else
                                            Session("nfnfg") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                connection.Close()
                            End Using
                        End If

                        ' The redirect runs whatever the key, even one that matched none of the
                        ' four. The next request therefore always arrives without a query string.
                        Response.Redirect("Default.aspx")
                    End If

                End If
            End If


            ' Outgoing register. Same flow as incoming, using fotis, aisof and [is], with nomis as
            ' the document number.
            If DropDownList1.SelectedValue = "Исходящие" Then

                ' The outgoing register has two file kinds: if= reads fotis.put for Button1, and
                ' ig= reads aisof.foto1 for Button6.
                If Session("nfnf") > 0 Then

                    Dim filnam0 As String
                    filnam0 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        Dim command21 As New SqlCommand("SELECT put FROM fotis where dopn = " + Microsoft.VisualBasic.Str(Session("nfnf")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam0 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button1.Text = "Открыть файл " + Trim(filnam0)
                    Button1.Visible = 1
                    ' Button6's SetFocus comes later in this block, so it takes the focus when
                    ' both outgoing buttons are shown.
                    SetFocus(Button1)
                Else


                    Button1.Visible = 0
                End If


                If Session("nfnfg") > 0 Then

                    Dim filnam2 As String
                    filnam2 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        Dim command21 As New SqlCommand("SELECT foto1 FROM aisof where dopn = " + Microsoft.VisualBasic.Str(Session("nfnfg")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam2 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button6.Text = "Открыть файл " + Trim(filnam2)
                    Button6.Visible = 1
                    SetFocus(Button6)
                Else

                    Button6.Visible = 0
                End If

                ' As in the incoming register, only a URL ending in "aspx" shows the stored
                ' selection. Any other URL goes to the key handling in the Else branch.
                If Microsoft.VisualBasic.Right(Request.Url.AbsoluteUri, 4) = "aspx" Then

                    ' A positive Session("nini") shows the outgoing detail in Panel5 and hides the
                    ' list and the other two detail panels.
                    If Session("nini") > 0 Then
                        Panel3.Visible = 0
                        Panel4.Visible = 0
                        Panel5.Visible = 1
                        Panel6.Visible = 0
                        Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                            ' IS is a reserved word in T-SQL, so the table name must stay in
                            ' brackets.
                            Dim command888 As New SqlCommand("SELECT nmestonah,datt0,vxnom,dvxo0,nosit,tip,pol,nvxpol,dpol0,otprav,ispol,namdok,tema,Mestonah,dsk0,kon,period,datisp0,Dop1,Dop2,Dop3,foto2,doppol1,doppol2,doppol3,doppol4 FROM [is] where nomis = " + Microsoft.VisualBasic.Str(Session("nini")) + ";", connection)
                            connection.Open()
                            Dim reader888 As SqlDataReader = command888.ExecuteReader()
                            If (reader888.HasRows) Then
                                While reader888.Read
                                    ' This line reads all 26 columns with typed getters. Index 15
                                    ' (kon) must be a bit and 16 (period) a decimal, and a NULL
                                    ' anywhere throws.
                                    Console.WriteLine(reader888.GetString(0) & vbTab & reader888.GetString(1) & vbTab & reader888.GetString(2) & vbTab & reader888.GetString(3) & vbTab & reader888.GetString(4) & vbTab & reader888.GetString(5) & vbTab & reader888.GetString(6) & vbTab & reader888.GetString(7) & vbTab & reader888.GetString(8) & vbTab & reader888.GetString(9) & vbTab & reader888.GetString(10) & vbTab & reader888.GetString(11) & vbTab & reader888.GetString(12) & vbTab & reader888.GetString(13) & vbTab & reader888.GetString(14) & vbTab & reader888.GetBoolean(15) & vbTab & reader888.GetDecimal(16) & vbTab & reader888.GetString(17) & vbTab & reader888.GetString(18) & vbTab & reader888.GetString(19) & vbTab & reader888.GetString(20) & vbTab & reader888.GetString(21) & vbTab & reader888.GetString(22) & vbTab & reader888.GetString(23) & vbTab & reader888.GetString(24) & vbTab & reader888.GetString(25))


                                    ' Indices follow the SELECT list. 2 (vxnom) goes to Nomvxis
                                    ' and 3 (dvxo0) to Datvxis, so the outgoing indices differ
                                    ' from the incoming ones.
                                    Nomeris.Text = reader888.GetString(0)
                                    Datis.Text = reader888.GetString(1)
                                    Nomvxis.Text = reader888.GetString(2)
                                    Datvxis.Text = reader888.GetString(3)
                                    Nositis.Text = reader888.GetString(4)
                                    Tipis.Text = reader888.GetString(5)

                                    ' strslov is reused for the joined recipient list, since the
                                    ' organisation name it held is not read after the rekv
                                    ' lookups. It is pol plus any non-blank doppol1..doppol4,
                                    ' separated by ", ": pol "A", doppol1 "" and doppol2 "B" give
                                    ' "A, B".
                                    strslov = Trim(reader888.GetString(6))
                                    ' Each empty Then branch skips a blank value. Only non-blank
                                    ' doppol values are appended, each after a comma and a space.
                                    If Trim(reader888.GetString(22)) = "" Then

                                    Else
                                        strslov = strslov + ", " + Trim(reader888.GetString(22))
                                    End If
                                    If Trim(reader888.GetString(23)) = "" Then

                                    Else
                                        strslov = strslov + ", " + Trim(reader888.GetString(23))
                                    End If
                                    If Trim(reader888.GetString(24)) = "" Then

                                    Else
                                        strslov = strslov + ", " + Trim(reader888.GetString(24))
                                    End If
                                    If Trim(reader888.GetString(25)) = "" Then

                                    Else
                                        strslov = strslov + ", " + Trim(reader888.GetString(25))
                                    End If

                                    ' Polis shows the joined list, not pol alone.
                                    Polis.Text = strslov
                                    ' From here the indices resume at 7 (nvxpol). Indices 22..25
                                    ' were already used for the recipient list above.
                                    Nvxpolis.Text = reader888.GetString(7)
                                    Dpolis.Text = reader888.GetString(8)
                                    Otpravis.Text = reader888.GetString(9)
                                    Ispolis.Text = reader888.GetString(10)
                                    Namdokis.Text = reader888.GetString(11)
                                    Temais.Text = reader888.GetString(12)
                                    Mestonahis.Text = reader888.GetString(13)
                                    Dskis.Text = reader888.GetString(14)
                                    If reader888.GetBoolean(15) = True Then
                                        Konis.Text = "Да"
                                    Else
                                        Konis.Text = "Нет"
                                    End If
                                    ' Same period codes as the incoming detail; any other value
                                    ' leaves the label unchanged.
                                    If reader888.GetDecimal(16) = 0 Then
                                        Periodis.Text = "Разово"
                                    End If
                                    If reader888.GetDecimal(16) = 1 Then
                                        Periodis.Text = "Ежемесячно"
                                    End If
                                    If reader888.GetDecimal(16) = 2 Then
                                        Periodis.Text = "Ежеквартально"
                                    End If
                                    If reader888.GetDecimal(16) = 3 Then
                                        Periodis.Text = "Ежегодно"
                                    End If
                                    ' datisp0 is the completion column the status filters test
                                    ' with ='' and <>''. Here it is shown as text.
                                    Datispis.Text = reader888.GetString(17)
                                    Dop1is.Text = reader888.GetString(18)
                                    Dop2is.Text = reader888.GetString(19)
                                    Dop3is.Text = reader888.GetString(20)
                                    If Trim(reader888.GetString(21)) = "" Then
                                        ' Panel8 plays the role of Panel7 for outgoing documents,
                                        ' and Button10 carries the extra file name.
                                        Panel8.Visible = 0
                                    Else
                                        Button10.Text = "Открыть файл " + Trim(reader888.GetString(21))
                                        Label2.Text = "Произвольный файл: "
                                        Panel8.Visible = 1
                                    End If

                                End While
                            Else
                                Console.WriteLine("No rows found.")
                            End If
                            reader888.Close()
                            connection.Close()
                        End Using
                    Else
                        Panel3.Visible = 1
                        Panel4.Visible = 0
                        Panel5.Visible = 0
                        Panel6.Visible = 0
                        ' As in the incoming register, with no document selected the list in
                        ' Panel3 is shown and nini is set to 0.
                        Session("nini") = 0
                    End If

                Else
                    ' The outgoing register has no ip= kind. Session("nfnfp") is neither cleared
                    ' nor set here, and an ip= link goes straight to the redirect.
                    Session("nfnf") = 0
                    Session("nfnfg") = 0

                    ' On the unrestricted path an id=, if= or ig= number is stored as it is. An
                    ' ip= link stores nothing.
                    If viv = 0 Then
                        If str2 = "id=" Then
                            Session("nini") = CInt(str1)
                        End If

                        If str2 = "if=" Then
                            Session("nfnf") = CInt(str1)
                        End If

                        If str2 = "ig=" Then
                            Session("nfnfg") = CInt(str1)
                        End If

                        Response.Redirect("Default.aspx")
                    Else
                        If str2 = "id=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                ' The outgoing table is [is], keyed by nomis, so the addressee
                                ' check reads pop1..pop5 there instead of from vx.
                                Dim command28 As New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM [is] where nomis = @nomis;", connection)
                                command28.Parameters.AddWithValue("@nomis", str1)
                                connection.Open()
                                Dim reader28 As SqlDataReader = command28.ExecuteReader()
                                If (reader28.HasRows) Then
                                    While reader28.Read

                                        Console.WriteLine(reader28.GetString(0) + vbTab + reader28.GetString(1) + vbTab + reader28.GetString(2) + vbTab + reader28.GetString(3) + vbTab + reader28.GetString(4))
                                        If (Trim(reader28.GetString(0)) = Session("usverr")) Or (Trim(reader28.GetString(1)) = Session("usverr")) Or (Trim(reader28.GetString(2)) = Session("usverr")) Or (Trim(reader28.GetString(3)) = Session("usverr")) Or (Trim(reader28.GetString(4)) = Session("usverr")) Or (Trim(reader28.GetString(0)) = Session("aad")) Or (Trim(reader28.GetString(1)) = Session("aad")) Or (Trim(reader28.GetString(2)) = Session("aad")) Or (Trim(reader28.GetString(3)) = Session("aad")) Or (Trim(reader28.GetString(4)) = Session("aad")) Then
                                            Session("nini") = CInt(str1)
                                        Else
                                            Session("nini") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader28.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "if=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' fotis.nnreg gives the owning [is] document, whose addressees are
                                ' then checked.
                                Dim command29 As New SqlCommand("SELECT nnreg FROM fotis where dopn = @dopn;", connection)
                                command29.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader29 As SqlDataReader = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read
                                        Console.WriteLine(reader29.GetDecimal(0))
                                        nomreg = reader29.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                command29 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM [is] where nomis = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)

                                reader29 = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read

                                        Console.WriteLine(reader29.GetString(0) + vbTab + reader29.GetString(1) + vbTab + reader29.GetString(2) + vbTab + reader29.GetString(3) + vbTab + reader29.GetString(4))
                                        If (Trim(reader29.GetString(0)) = Session("usverr")) Or (Trim(reader29.GetString(1)) = Session("usverr")) Or (Trim(reader29.GetString(2)) = Session("usverr")) Or (Trim(reader29.GetString(3)) = Session("usverr")) Or (Trim(reader29.GetString(4)) = Session("usverr")) Or (Trim(reader29.GetString(0)) = Session("aad")) Or (Trim(reader29.GetString(1)) = Session("aad")) Or (Trim(reader29.GetString(2)) = Session("aad")) Or (Trim(reader29.GetString(3)) = Session("aad")) Or (Trim(reader29.GetString(4)) = Session("aad")) Then
                                            Session("nfnf") = CInt(str1)
                                        Else
                                            Session("nfnf") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "ig=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' aisof.nnreg gives the owning [is] document for an ig= file.
                                Dim command30 As New SqlCommand("SELECT nnreg FROM aisof where dopn = @dopn;", connection)
                                command30.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader30 As SqlDataReader = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read
                                        Console.WriteLine(reader30.GetDecimal(0))
                                        nomreg = reader30.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                command30 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM [is] where nomis = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader30 = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read

                                        Console.WriteLine(reader30.GetString(0) + vbTab + reader30.GetString(1) + vbTab + reader30.GetString(2) + vbTab + reader30.GetString(3) + vbTab + reader30.GetString(4))
                                        If (Trim(reader30.GetString(0)) = Session("usverr")) Or (Trim(reader30.GetString(1)) = Session("usverr")) Or (Trim(reader30.GetString(2)) = Session("usverr")) Or (Trim(reader30.GetString(3)) = Session("usverr")) Or (Trim(reader30.GetString(4)) = Session("usverr")) Or (Trim(reader30.GetString(0)) = Session("aad")) Or (Trim(reader30.GetString(1)) = Session("aad")) Or (Trim(reader30.GetString(2)) = Session("aad")) Or (Trim(reader30.GetString(3)) = Session("aad")) Or (Trim(reader30.GetString(4)) = Session("aad")) Then
                                            Session("nfnfg") = CInt(str1)
                                        Else
                                            Session("nfnfg") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                connection.Close()
                            End Using
                        End If

                        ' An ip= link reaches this redirect with no slot changed, because this
                        ' branch handles only id=, if= and ig=.
                        Response.Redirect("Default.aspx")
                    End If

                End If
            End If


            ' Internal register. Same flow as incoming, using fotvnu, vnpril, avnof and vnu, with
            ' nomis as the document number.
            If DropDownList1.SelectedValue = "Внутренние" Then

                ' The internal register has three file buttons: Button2 for if= (fotvnu.put),
                ' Button4 for ip= (vnpril.pdf) and Button7 for ig= (avnof.foto1).
                If Session("nfnf") > 0 Then

                    Dim filnam0 As String
                    filnam0 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        Dim command21 As New SqlCommand("SELECT put FROM fotvnu where dopn = " + Microsoft.VisualBasic.Str(Session("nfnf")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam0 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button2.Text = "Открыть файл " + Trim(filnam0)
                    Button2.Visible = 1
                    SetFocus(Button2)
                Else


                    Button2.Visible = 0
                End If


                If Session("nfnfp") > 0 Then

                    Dim filnam1 As String
                    filnam1 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        Dim command21 As New SqlCommand("SELECT pdf FROM vnpril where nono = " + Microsoft.VisualBasic.Str(Session("nfnfp")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam1 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button4.Text = "Открыть файл " + Trim(filnam1)
                    Button4.Visible = 1
                    ' Button4's SetFocus follows Button2's, and Button7's further down follows
                    ' both.
                    SetFocus(Button4)
                Else


                    Button4.Visible = 0
                End If


                If Session("nfnfg") > 0 Then

                    Dim filnam2 As String
                    filnam2 = ""


                    Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                        Dim command21 As New SqlCommand("SELECT foto1 FROM avnof where dopn = " + Microsoft.VisualBasic.Str(Session("nfnfg")) + ";", connection)
                        connection.Open()
                        Dim reader21 As SqlDataReader = command21.ExecuteReader()
                        If (reader21.HasRows) Then
                            While reader21.Read
                                filnam2 = reader21.GetString(0)
                            End While
                        Else
                            Console.WriteLine("No records returned.")
                        End If
                        reader21.Close()
                        connection.Close()
                    End Using

                    Button7.Text = "Открыть файл " + Trim(filnam2)
                    Button7.Visible = 1
                    SetFocus(Button7)
                Else

                    Button7.Visible = 0
                End If

                If Microsoft.VisualBasic.Right(Request.Url.AbsoluteUri, 4) = "aspx" Then

                    ' A positive Session("nini") shows the internal detail in Panel6.
                    If Session("nini") > 0 Then
                        Panel3.Visible = 0
                        Panel4.Visible = 0
                        Panel5.Visible = 0
                        Panel6.Visible = 1
                        Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                            ' This SELECT has 20 columns, so its indices differ from those for vx
                            ' and [is]: 12 is kon, 13 is period, 18 is foto2 and 19 is poluch.
                            Dim command888 As New SqlCommand("SELECT nmestonah,datt0,vxnom,tip,pol,otprav,ispol,dapo0,nosit,tema,Mestonah,dsk0,kon,period,datisp0,Dop1,Dop2,Dop3,foto2,poluch FROM vnu where nomis = " + Microsoft.VisualBasic.Str(Session("nini")) + ";", connection)
                            connection.Open()
                            Dim reader888 As SqlDataReader = command888.ExecuteReader()
                            If (reader888.HasRows) Then
                                While reader888.Read
                                    Console.WriteLine(reader888.GetString(0) & vbTab & reader888.GetString(1) & vbTab & reader888.GetString(2) & vbTab & reader888.GetString(3) & vbTab & reader888.GetString(4) & vbTab & reader888.GetString(5) & vbTab & reader888.GetString(6) & vbTab & reader888.GetString(7) & vbTab & reader888.GetString(8) & vbTab & reader888.GetString(9) & vbTab & reader888.GetString(10) & vbTab & reader888.GetString(11) & vbTab & reader888.GetBoolean(12) & vbTab & reader888.GetDecimal(13) & vbTab & reader888.GetString(14) & vbTab & reader888.GetString(15) & vbTab & reader888.GetString(16) & vbTab & reader888.GetString(17) & vbTab & reader888.GetString(18) & vbTab & reader888.GetString(19))


                                    Nomervnu.Text = reader888.GetString(0)
                                    Datvnu.Text = reader888.GetString(1)
                                    ' vxnom from vnu goes to Dopnomvnu, while the outgoing detail
                                    ' shows its vxnom in Nomvxis.
                                    Dopnomvnu.Text = reader888.GetString(2)
                                    Tipvnu.Text = reader888.GetString(3)
                                    ' Polvnu takes the last column (poluch) and Rasprvnu takes
                                    ' pol. The indices follow the SELECT list, not the order of
                                    ' the labels.
                                    Polvnu.Text = reader888.GetString(19)
                                    Rasprvnu.Text = reader888.GetString(4)
                                    Otpravvn.Text = reader888.GetString(5)
                                    Ispolvn.Text = reader888.GetString(6)
                                    Dapovn.Text = reader888.GetString(7)
                                    Nositvn.Text = reader888.GetString(8)
                                    Temavn.Text = reader888.GetString(9)
                                    Mestonahvn.Text = reader888.GetString(10)
                                    Dskvn.Text = reader888.GetString(11)
                                    If reader888.GetBoolean(12) = True Then
                                        Konvn.Text = "Да"
                                    Else
                                        Konvn.Text = "Нет"
                                    End If
                                    ' Period codes 0 to 3 map as in the other two registers. Any
                                    ' other value leaves Periodvn unchanged.
                                    If reader888.GetDecimal(13) = 0 Then
                                        Periodvn.Text = "Разово"
                                    End If
                                    If reader888.GetDecimal(13) = 1 Then
                                        Periodvn.Text = "Ежемесячно"
                                    End If
                                    If reader888.GetDecimal(13) = 2 Then
                                        Periodvn.Text = "Ежеквартально"
                                    End If
                                    If reader888.GetDecimal(13) = 3 Then
                                        Periodvn.Text = "Ежегодно"
                                    End If
                                    Datispvn.Text = reader888.GetString(14)
                                    Dop1vn.Text = reader888.GetString(15)
                                    Dop2vn.Text = reader888.GetString(16)
                                    Dop3vn.Text = reader888.GetString(17)
                                    ' foto2 is at index 18 in this SELECT, not 25 as in vx; a
                                    ' blank value hides Panel9.
                                    If Trim(reader888.GetString(18)) = "" Then
                                        Panel9.Visible = 0
                                    Else
                                        ' Button11 is the button whose click runs
                                        ' SaveFileFS11File. That handler looks up vnu.foto2 by the
                                        ' same Session("nini") to find the file it sends.
                                        Button11.Text = "Открыть файл " + Trim(reader888.GetString(18))
                                        Label3.Text = "Произвольный файл: "
                                        Panel9.Visible = 1
                                    End If

                                End While
                            Else
                                Console.WriteLine("No rows found.")
                            End If
                            reader888.Close()
                            connection.Close()
                        End Using
                    Else
                        Panel3.Visible = 1
                        Panel4.Visible = 0
                        Panel5.Visible = 0
                        Panel6.Visible = 0
                        Session("nini") = 0
                    End If

                Else
                    ' The file selections are cleared before the key is read. Session("nini") is
                    ' kept unless the key is id=.
                    Session("nfnf") = 0
                    Session("nfnfp") = 0
                    Session("nfnfg") = 0

                    ' On the unrestricted path for the internal register, all four keys are stored
                    ' without an addressee check.
                    If viv = 0 Then
                        If str2 = "id=" Then
                            Session("nini") = CInt(str1)
                        End If

                        If str2 = "if=" Then
                            Session("nfnf") = CInt(str1)
                        End If

                        If str2 = "ip=" Then
                            Session("nfnfp") = CInt(str1)
                        End If

                        If str2 = "ig=" Then
                            Session("nfnfg") = CInt(str1)
                        End If

                        Response.Redirect("Default.aspx")
                    Else
                        If str2 = "id=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                ' The internal register checks pop1..pop5 in vnu, keyed by nomis.
                                Dim command28 As New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vnu where nomis = @nomis;", connection)
                                command28.Parameters.AddWithValue("@nomis", str1)
                                connection.Open()
                                Dim reader28 As SqlDataReader = command28.ExecuteReader()
                                If (reader28.HasRows) Then
                                    While reader28.Read

                                        Console.WriteLine(reader28.GetString(0) + vbTab + reader28.GetString(1) + vbTab + reader28.GetString(2) + vbTab + reader28.GetString(3) + vbTab + reader28.GetString(4))
                                        If (Trim(reader28.GetString(0)) = Session("usverr")) Or (Trim(reader28.GetString(1)) = Session("usverr")) Or (Trim(reader28.GetString(2)) = Session("usverr")) Or (Trim(reader28.GetString(3)) = Session("usverr")) Or (Trim(reader28.GetString(4)) = Session("usverr")) Or (Trim(reader28.GetString(0)) = Session("aad")) Or (Trim(reader28.GetString(1)) = Session("aad")) Or (Trim(reader28.GetString(2)) = Session("aad")) Or (Trim(reader28.GetString(3)) = Session("aad")) Or (Trim(reader28.GetString(4)) = Session("aad")) Then
                                            Session("nini") = CInt(str1)
                                        Else
                                            Session("nini") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader28.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "if=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' fotvnu.nnreg links the file to its vnu document, whose
                                ' addressees are then checked.
                                Dim command29 As New SqlCommand("SELECT nnreg FROM fotvnu where dopn = @dopn;", connection)
                                command29.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader29 As SqlDataReader = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read
                                        Console.WriteLine(reader29.GetDecimal(0))
                                        nomreg = reader29.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                command29 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vnu where nomis = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader29 = command29.ExecuteReader()
                                If (reader29.HasRows) Then
                                    While reader29.Read

                                        Console.WriteLine(reader29.GetString(0) + vbTab + reader29.GetString(1) + vbTab + reader29.GetString(2) + vbTab + reader29.GetString(3) + vbTab + reader29.GetString(4))
                                        If (Trim(reader29.GetString(0)) = Session("usverr")) Or (Trim(reader29.GetString(1)) = Session("usverr")) Or (Trim(reader29.GetString(2)) = Session("usverr")) Or (Trim(reader29.GetString(3)) = Session("usverr")) Or (Trim(reader29.GetString(4)) = Session("usverr")) Or (Trim(reader29.GetString(0)) = Session("aad")) Or (Trim(reader29.GetString(1)) = Session("aad")) Or (Trim(reader29.GetString(2)) = Session("aad")) Or (Trim(reader29.GetString(3)) = Session("aad")) Or (Trim(reader29.GetString(4)) = Session("aad")) Then
                                            Session("nfnf") = CInt(str1)
                                        Else
                                            Session("nfnf") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader29.Close()
                                connection.Close()
                            End Using
                        End If

                        If str2 = "ip=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' vnpril.nomm links the attachment to its vnu document, the same
                                ' way vxpril.nomm does for vx.
                                Dim command30 As New SqlCommand("SELECT nomm FROM vnpril where nono = @nono;", connection)
                                command30.Parameters.AddWithValue("@nono", str1)
                                connection.Open()
                                Dim reader30 As SqlDataReader = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read
                                        Console.WriteLine(reader30.GetDecimal(0))
                                        nomreg = reader30.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                command30 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vnu where nomis = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader30 = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read

                                        Console.WriteLine(reader30.GetString(0) + vbTab + reader30.GetString(1) + vbTab + reader30.GetString(2) + vbTab + reader30.GetString(3) + vbTab + reader30.GetString(4))
                                        If (Trim(reader30.GetString(0)) = Session("usverr")) Or (Trim(reader30.GetString(1)) = Session("usverr")) Or (Trim(reader30.GetString(2)) = Session("usverr")) Or (Trim(reader30.GetString(3)) = Session("usverr")) Or (Trim(reader30.GetString(4)) = Session("usverr")) Or (Trim(reader30.GetString(0)) = Session("aad")) Or (Trim(reader30.GetString(1)) = Session("aad")) Or (Trim(reader30.GetString(2)) = Session("aad")) Or (Trim(reader30.GetString(3)) = Session("aad")) Or (Trim(reader30.GetString(4)) = Session("aad")) Then
                                            Session("nfnfp") = CInt(str1)
                                        Else
                                            Session("nfnfp") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                connection.Close()
                            End Using
                        End If


                        If str2 = "ig=" Then

                            Using connection As New SqlConnection(GetConnectionStringByName("DefaultConnection"))
                                Dim nomreg As Decimal
                                ' avnof.nnreg links the file to its vnu document.
                                Dim command30 As New SqlCommand("SELECT nnreg FROM avnof where dopn = @dopn;", connection)
                                command30.Parameters.AddWithValue("@dopn", str1)
                                connection.Open()
                                Dim reader30 As SqlDataReader = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read
                                        Console.WriteLine(reader30.GetDecimal(0))
                                        nomreg = reader30.GetDecimal(0)
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                command30 = New SqlCommand("SELECT pop1, pop2, pop3, pop4, pop5 FROM vnu where nomis = " + Microsoft.VisualBasic.Str(nomreg) + ";", connection)
                                reader30 = command30.ExecuteReader()
                                If (reader30.HasRows) Then
                                    While reader30.Read

                                        Console.WriteLine(reader30.GetString(0) + vbTab + reader30.GetString(1) + vbTab + reader30.GetString(2) + vbTab + reader30.GetString(3) + vbTab + reader30.GetString(4))
                                        If (Trim(reader30.GetString(0)) = Session("usverr")) Or (Trim(reader30.GetString(1)) = Session("usverr")) Or (Trim(reader30.GetString(2)) = Session("usverr")) Or (Trim(reader30.GetString(3)) = Session("usverr")) Or (Trim(reader30.GetString(4)) = Session("usverr")) Or (Trim(reader30.GetString(0)) = Session("aad")) Or (Trim(reader30.GetString(1)) = Session("aad")) Or (Trim(reader30.GetString(2)) = Session("aad")) Or (Trim(reader30.GetString(3)) = Session("aad")) Or (Trim(reader30.GetString(4)) = Session("aad")) Then
                                            Session("nfnfg") = CInt(str1)
                                        Else
                                            Session("nfnfg") = 0
                                        End If
                                    End While
                                Else
                                    Console.WriteLine("No rows found.")
                                End If
                                reader30.Close()
                                connection.Close()
                            End Using
                        End If

                        ' Every restricted path in this register ends at this redirect, whether or
                        ' not the check passed.
                        Response.Redirect("Default.aspx")
                    End If

                End If
            End If


            ' With no register selected (the user's rights allow none), the open document is
            ' cleared. A URL with a query string is requested again without it; the plain page is
            ' shown with no list.
            If DropDownList1.SelectedValue = "" Then
                Session("nini") = 0
                ' The test uses str, the full URL. Any URL not ending in "aspx", the site root
                ' included, is redirected once, and the redirected URL ends in "aspx", so there is
                ' no loop.
                If Microsoft.VisualBasic.Right(str, 4) <> "aspx" Then
                    Response.Redirect("Default.aspx")
                End If
            End If

            Dim juraaa As String
            ' juraaa holds the status filter remembered in Session("filter").
            juraaa = Session("filter")

            If Not IsPostBack Then
                ' The saved status filter is restored only if it is one of the four known values.
                ' An unset or unknown value leaves the list as it is.
                If juraaa = "Все" Or juraaa = "Не исполненные" Or juraaa = "На контроле" Or juraaa = "Исполненные" Then
                    ' The filter is restored before the query branches below, so on first load the
                    ' restored value chooses the SelectCommand.
                    DropDownList3.SelectedValue = juraaa
                End If
            End If

            ' Status filters. "Не исполненные" selects rows whose dsnk0 (vx) or datisp0 (is, vnu)
            ' is an empty string, and "Исполненные" selects those where it is not. A NULL there
            ' matches neither and shows only under "Все". "На контроле" needs ktr or kon = 1. With
            ' viv False only [org] = @bassa applies; otherwise a row also needs @uusa or @adda
            ' in one of pop1..pop5.
            If DropDownList3.SelectedValue = "Все" Then
                ' viv = 0 is the unrestricted case, and these queries filter by organisation only.
                If viv = 0 Then
                    ' nmm is nmestonah cast to INT when it passes ISNUMERIC and holds only digits,
                    ' signs and spaces. Anything else becomes '' and casts to 0. Examples: "12"
                    ' gives 12, "12-А" gives 0 and "" gives 0. The LIKE test keeps out values that
                    ' ISNUMERIC accepts but CAST AS INT rejects, such as "1.5" or "1e3".
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa ORDER BY nom DESC"
                    ' [is] and vnu order by nomis and expose dsk0 as dsk, while vx orders by nom
                    ' and exposes dkk0 as dkk. All three expose nmm, the name the column-1 sort at
                    ' the end of the method may use.
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa ORDER BY nomis DESC"
                Else
                    ' The restricted form adds the same ten-way addressee test that the link
                    ' checks apply in code, through @uusa and @adda.
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If

            If DropDownList3.SelectedValue = "Не исполненные" Then

                If viv = 0 Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]='' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If

            If DropDownList3.SelectedValue = "На контроле" Then

                If viv = 0 Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [ktr]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [kon]=1 and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If

            If DropDownList3.SelectedValue = "Исполненные" Then

                If viv = 0 Then
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa ORDER BY nomis DESC"
                Else
                    SqlDataSource1.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dkk0 AS date) AS dkk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vx] WHERE [dsnk0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nom DESC"
                    SqlDataSource2.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [is] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                    SqlDataSource3.SelectCommand = "SELECT *, CAST(datt0 AS date) AS datt, CAST(dsk0 AS date) AS dsk, CAST(iif(ISNUMERIC(nmestonah)=1 AND nmestonah NOT LIKE '%[^-+ 0-9]%',nmestonah,'') AS INT) AS nmm FROM [vnu] WHERE [datisp0]<>'' and [org]= @bassa and ([pop1]= @uusa or [pop2]= @uusa or [pop3]= @uusa or [pop4]= @uusa or [pop5]= @uusa or [pop1]= @adda or [pop2]= @adda or [pop3]= @adda or [pop4]= @adda or [pop5]= @adda) ORDER BY nomis DESC"
                End If
            End If
        Else
            ' For a user who is not signed in, the same "не задан" placeholder used for parentLogin
            ' is stored and only the login panels are shown. The grid block after this If still
            ' runs.
            Page.Title = "Вход не выполнен"
            ' Session("uus") gets the placeholder here and the signed-in name in the other branch,
            ' so it is set on every request that reaches this If.
            Session("uus") = "не задан"
            Session("aab") = "не задан"
            Session("aad") = "не задан"
            Panel1.Visible = True
            Panel10.Visible = True
            Panel2.Visible = False
        End If

        ' With neither a prefix (pre1) nor a suffix (pos1) for the incoming register, column 1
        ' sorts by nmm, the numeric copy, so 10 follows 9. Otherwise it sorts by the text of
        ' nmestonah. Requests from signed-out users leave all six fields empty and get nmm.
        If Len(Trim(prevx)) = 0 And Len(Trim(posvx)) = 0 Then
            ' Columns(1) has to be each grid's number column. Changing a grid's column order would
            ' move this sort choice to another column.
            GridView1.Columns(1).SortExpression = "nmm"
        Else
            GridView1.Columns(1).SortExpression = "nmestonah"
        End If

        If Len(Trim(preis)) = 0 And Len(Trim(posis)) = 0 Then
            GridView2.Columns(1).SortExpression = "nmm"
        Else
            GridView2.Columns(1).SortExpression = "nmestonah"
        End If

        If Len(Trim(prevnu)) = 0 And Len(Trim(posvnu)) = 0 Then
            GridView3.Columns(1).SortExpression = "nmm"
        Else
            GridView3.Columns(1).SortExpression = "nmestonah"
        End If


        ' This block runs for signed-out requests too. Since the filter branches above run only
        ' for signed-in users, a signed-out request binds whatever SelectCommand the data source
        ' already holds.
        If DropDownList1.SelectedValue = "Входящие" Then
            GridView1.Visible = True
            GridView2.Visible = False
            GridView3.Visible = False
            If Not IsPostBack Then


                ' Session("sese") holds a sort expression and Session("dese") a SortDirection.
                ' Both are applied only on first load, because on postback the grid keeps its own
                ' sort and page. Len of an unset value is 0, so in that case no sort is applied.
                If Len(Session("sese")) > 1 Then
                    ' Sort takes the stored expression and direction. Session("dese") has to hold
                    ' a SortDirection, as stored by DropDownList2's handler and
                    ' DtGridView_Sorting.
                    GridView1.Sort(Session("sese"), Session("dese"))
                End If

                If Session("pepe") > 0 Then
                    ' Session("pepe") is a 1-based page number: 3 selects PageIndex 2. A value of
                    ' 0 or less, or an unset one, leaves the first page.
                    GridView1.PageIndex = Session("pepe") - 1
                End If
            End If
            ' Binding on every request applies the SelectCommand chosen above for the current
            ' filter.
            GridView1.DataBind()
        End If
        ' The outgoing grid, GridView2, goes through the same steps: it is shown alone, gets the
        ' stored sort and page on first load, and is bound.
        If DropDownList1.SelectedValue = "Исходящие" Then
            GridView1.Visible = False
            GridView2.Visible = True
            GridView3.Visible = False
            If Not IsPostBack Then


                If Len(Session("sese")) > 1 Then
                    GridView2.Sort(Session("sese"), Session("dese"))
                End If

                If Session("pepe") > 0 Then
                    GridView2.PageIndex = Session("pepe") - 1
                End If
            End If
            GridView2.DataBind()
        End If
        ' The internal grid, GridView3, goes through the same steps.
        If DropDownList1.SelectedValue = "Внутренние" Then
            GridView1.Visible = False
            GridView2.Visible = False
            GridView3.Visible = True
            If Not IsPostBack Then


                If Len(Session("sese")) > 1 Then
                    GridView3.Sort(Session("sese"), Session("dese"))
                End If

                If Session("pepe") > 0 Then
                    GridView3.PageIndex = Session("pepe") - 1
                End If
            End If
            GridView3.DataBind()
        End If
        ' With no register selected, all three grids are hidden, matching the empty-list case
        ' handled above.
        If DropDownList1.SelectedValue = "" Then
            GridView1.Visible = False
            GridView2.Visible = False
            GridView3.Visible = False
        End If


    End Sub

End Class
