Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite
Imports Xunit

''' <summary>
''' Starts the program as ./start does, on a fresh database made from the schema, fills it with
''' the tests' rows and stops everything at the end.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' The bash process running ./start; Dispose kills it together with its whole process tree.
    ''' </summary>
    Private ReadOnly program As Process
    ''' <summary>
    ''' A fresh temporary file for each run, named with a GUID's 32 hex digits so that runs do not
    ''' share a database; the program receives it through the DB variable.
    ''' </summary>
    Public ReadOnly DatabasePath As String = Path.Combine(Path.GetTempPath(), "registry-tests-" & Guid.NewGuid().ToString("N") & ".db")

    Public Sub New()
        Dim root = AppContext.BaseDirectory
        ' Walks up from the test output folder to the first folder that holds the start script.
        While Not File.Exists(Path.Combine(root, "start"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' Runs the script from that folder and passes the database path in the DB environment
        ' variable.
        Dim info As New ProcessStartInfo("bash", "start") With {.WorkingDirectory = root}
        info.Environment("DB") = DatabasePath
        program = Process.Start(info)
        ' The inserts need the schema's tables, so filling waits until port 1433 accepts
        ' connections; afterwards the page is polled until it answers, which shows the web side is
        ' up too.
        WaitFor(Function() Connects(1433))
        FillDatabase()
        WaitFor(Function() Answers())
    End Sub

    ''' <summary>
    ''' Polls every 500 ms until ready returns True, and gives up with a TimeoutException after
    ''' three minutes of wall-clock time.
    ''' </summary>
    Private Shared Sub WaitFor(ready As Func(Of Boolean))
        Dim deadline = DateTime.Now.AddMinutes(3)
        While Not ready()
            If DateTime.Now > deadline Then Throw New TimeoutException("The program did not start.")
            Threading.Thread.Sleep(500)
        End While
    End Sub

    Private Shared Function Connects(port As Integer) As Boolean
        Try
            ' A connection that opens is closed at once; only a SocketException counts as not
            ' ready.
            Using client As New TcpClient("localhost", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ready once a new, signed-out browser sees the sign-in message on the list page.
    ''' </summary>
    Private Shared Function Answers() As Boolean
        Try
            Return New Browser().Get("Default.aspx").Contains("Вход не выполнен")
        Catch ex As HttpRequestException
            Return False
        End Try
    End Function

    Public Sub Execute(sql As String, ParamArray values As Object())
        Using db As New SqliteConnection("Data Source=" & DatabasePath)
            db.Open()
            ' A SQLite collation exists only on the connection that defines it, so TSQL, an
            ' ordinal case-insensitive compare, is added every time before any statement that may
            ' need it.
            db.CreateCollation("TSQL", Function(a As String, b As String) String.Compare(a, b, StringComparison.OrdinalIgnoreCase))
            Using command = db.CreateCommand()
                command.CommandText = sql
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The bytes stored for a file: "column" ones beside the row, "stream" ones by name.</summary>
    Public Shared Function Content(kind As String, table As String) As Byte()
        ' For example, Content("column", "fotvx") is the UTF-8 of "column bytes of fotvx", which
        ' differs for every kind and table.
        Return Encoding.UTF8.GetBytes(kind & " bytes of " & table)
    End Function

    Private Sub FillDatabase()
        ' The third value is viv; a user's second value matching a row's fifth ties the user to
        ' that group, as g1 ties the first user to Отдел. The fourth value picks login10 rights
        ' rows: 3 and 4 have them, 5 has none.
        Execute("INSERT INTO login9 VALUES ('Иванов','g1',1,3,'u1'), ('Отдел','0_',0,0,'g1'), ('Петров','g2',0,4,'u2'), ('Кузнецов','g3',1,4,'u3'), ('Орлов','g4',1,5,'u4')")
        ' Rights 3 lack the third register, marked by a last value of 0; rights 4 allow all three.
        Execute("INSERT INTO login10 VALUES (3,'Входящая корреспонденция',1), (3,'Исходящая корреспонденция',1), (3,'Внутренние документы',0), " &
                "(4,'Входящая корреспонденция',1), (4,'Исходящая корреспонденция',1), (4,'Внутренние документы',1)")
        ' Only organisation 5 has a number prefix, which switches its number column to text
        ' sorting.
        Execute("INSERT INTO rekv VALUES (5,'Организация Б','ВХ-','','','','',''), (2,'Организация А','','','','','',''), (8,'Организация В','','','','','','')")
        ' A single nast row with fstream 0, so files come from the column tables until a test
        ' changes it.
        Execute("INSERT INTO nast VALUES (0)")
        ' Parameters: @p0 key, @p1 organisation, @p2 nmestonah, @p3 tema, then dkk0, ktr, period,
        ' Dsnk0, foto2, pop1 and pop2.
        Dim vx = "INSERT INTO vx (nom,org,nmestonah,datt0,nosit,tip,otpr,Nish,Datish0,Pol,Dop5,tema,Dop6,dapo0,Dresol0,Dop4,Nashin,Nashdat0,dkk0,ktr,period,Dsnk0,Otmet,Mestonah,Dop1,Dop2,Dop3,foto2,pop1,pop2,pop3,pop4,pop5) " &
                 "VALUES (@p0,@p1,@p2,'01.02.2024','бумага','письмо','ООО Ромашка','15','30.01.2024','Иванов','Директор',@p3,'В работу','05.02.2024','06.02.2024','Смирнов','77','07.02.2024',@p4,@p5,@p6,@p7,'Отметка','архив','д1','д2','д3',@p8,@p9,@p10,'','','')"
        Execute(vx, 1, 2, "10", "Тема один", "10.02.2024", 1, 1, "", "doc.txt", "", "Иванов")
        Execute(vx, 2, 2, "9", "Тема два", "", 0, 3, "04.02.2024", "", "Отдел", "")
        ' Row 3 stores NULL in Dsnk0, unlike the empty text of rows 1, 4 and 5, and the status
        ' filter test expects the difference.
        Execute(vx, 3, 2, "11", "Тема три", "", 0, 0, DBNull.Value, "", "Сидоров", "Кузнецов")
        Execute(vx, 4, 5, "ВХ-10", "Тема четыре", "", 0, 0, "", "", "Иванов", "")
        Execute(vx, 5, 5, "ВХ-9", "Тема пять", "", 0, 0, "", "", "Иванов", "")
        ' Twenty-two rows for organisation 8, enough for a second grid page that holds 101 and
        ' 100.
        For nom = 100 To 121
            Execute(vx, nom, 8, CStr(nom), "Тема " & nom, "", 0, 0, "", "", "Сидоров", "")
        Next
        Execute("INSERT INTO [is] (nomis,org,nmestonah,datt0,vxnom,dvxo0,nosit,tip,pol,nvxpol,dpol0,otprav,ispol,namdok,tema,Mestonah,dsk0,kon,period,datisp0,Dop1,Dop2,Dop3,foto2,doppol1,doppol2,doppol3,doppol4,pop1,pop2,pop3,pop4,pop5) " &
                "VALUES (1,2,'И-1','03.03.2024','В-5','01.03.2024','бумага','ответ','Получатель А','П-3','02.03.2024','Петров','Смирнов','Письмо','Исходящая тема','архив','10.03.2024',1,2,'','','','','is.txt','','Получатель Б','','','Иванов','','','','')")
        Execute("INSERT INTO vnu (nomis,org,nmestonah,datt0,vxnom,tip,pol,otprav,ispol,dapo0,nosit,tema,Mestonah,dsk0,kon,period,datisp0,Dop1,Dop2,Dop3,foto2,poluch,pop1,pop2,pop3,pop4,pop5) " &
                "VALUES (1,2,'ВН-1','04.04.2024','Д-1','приказ','Всем отделам','Отдел','Смирнов','05.04.2024','бумага','Внутренняя тема','архив','','0',7,'','','','','vn.txt','Бухгалтерия','Петров','','','','')")
        ' Each entry is table, key, owning row and file name; rows 17, 18 and 19 hang on row 3, so
        ' a viv 1 user who cannot see that row finds no file.
        For Each file In {"fotvx,7,1,scan.pdf", "fotvx,17,3,secret.pdf", "fotis,8,1,is.pdf", "fotvnu,9,1,vn.pdf", "vxpril,11,1,pril.pdf", "vxpril,18,3,hidden.pdf", "avxof,19,3,hidden.doc", "vnpril,12,1,vnpril.pdf", "avxof,13,1,of.doc", "aisof,14,1,отчёт за май, 2024.doc", "avnof,15,1,vnof.doc"}
            ' Splitting into at most 4 parts keeps the comma inside "отчёт за май, 2024.doc" as
            ' part of the name.
            Dim f = file.Split(","c, 4)
            Execute("INSERT INTO " & f(0) & " VALUES (@p0,@p1,@p2,@p3)", CInt(f(1)), CInt(f(2)), f(3), Content("column", f(0)))
        Next
        ' The column-mode main file of row 1 for each of the three registers.
        For Each table In {"filevx", "fileis", "filevnu"}
            Execute("INSERT INTO " & table & " VALUES (1,@p0)", Content("column", table))
        Next
        For Each file In {"phvx,scan.pdf", "phis,is.pdf", "phvn,vn.pdf", "phvxpril,pril.pdf", "phvnpril,vnpril.pdf", "phavxof,of.doc", "phaisof,отчёт за май, 2024.doc", "phavnof,vnof.doc", "prfile0,doc.txt", "prfile1,is.txt", "prfile2,vn.txt"}
            ' At most 2 parts, for the same comma in the name; stream rows hold the bytes first
            ' and then the name.
            Dim f = file.Split(","c, 2)
            Execute("INSERT INTO " & f(0) & " VALUES (@p0,@p1)", Content("stream", f(0)), f(1))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends bash and every process it started, so the server does not outlive the
        ' tests.
        program.Kill(True)
        program.WaitForExit()
        ' The database file is deleted only after the program has exited.
        File.Delete(DatabasePath)
    End Sub
End Class

''' <summary>
''' xUnit builds one Site for every class marked Collection("site") and runs those classes one after
''' another, so the program starts once and the shared rows see no parallel changes.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

''' <summary>Uses the page over HTTP as a browser does: cookies, form posts, row links.</summary>
Public Class Browser
    ''' <summary>
    ''' One cookie container per browser, so each instance is its own session; every path is
    ''' relative to the site on port 8080.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri("http://localhost:8080/")}
    Public Page As String = ""

    ''' <summary>
    ''' Result blocks until the page arrives; the page becomes the form that later posts send back.
    ''' </summary>
    Public Function [Get](path As String) As String
        Page = client.GetStringAsync(path).Result
        Return Page
    End Function

    ''' <summary>Posts the current form back with its hidden fields and list selections.</summary>
    Public Function Send(path As String, ParamArray fields As String()) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        ' Carries hidden fields such as the view state back to the server; the pattern needs the
        ' attributes in exactly this order.
        For Each input As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(input.Groups(1).Value) = WebUtility.HtmlDecode(input.Groups(2).Value)
        Next
        For Each list As Match In Regex.Matches(Page, "<select name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' A list with no selected option sends its first option, as a browser does.
            Dim chosen = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Regex.Match(list.Groups(2).Value, "<option value=""([^""]*)""")
            form(list.Groups(1).Value) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        ' The fields come as name, value pairs and override what was read from the page.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim response = client.PostAsync(path, New FormUrlEncodedContent(form)).Result
        ' A file reply has Content-Disposition and leaves Page as it was, so the same page can
        ' send the next download.
        If response.Content.Headers.ContentDisposition Is Nothing Then Page = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    Public Function Post(ParamArray fields As String()) As String
        Send("Default.aspx", fields)
        Return Page
    End Function

    Public Function SignIn(name As String) As String
        [Get]("Login.aspx")
        Send("Login.aspx", "UserName", name, "Button1", "Войти")
        Return Page
    End Function

    ''' <summary>Changes a list as its AutoPostBack does.</summary>
    Public Function Choose(list As String, value As String) As String
        ' Sets the list's value and names the list as __EVENTTARGET, the two things the page's
        ' change postback sends.
        Return Post(list, value, "__EVENTTARGET", list)
    End Function

    Public ReadOnly Property Text As String
        Get
            ' Tags become spaces and runs of white space become one space, so text split across
            ' elements still matches as one phrase.
            Return WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(Page, "<[^>]+>", " "), "\s+", " "))
        End Get
    End Property

    Public Function Label(id As String) As String
        ' Reads the text of the first element with that id; a missing element and an empty one
        ' both give an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(Page, "id=""" & id & """>([^<]*)<").Groups(1).Value)
    End Function

    ''' <summary>The keys of the list's rows in the order shown, from their row links.</summary>
    Public Function RowIds() As String()
        ' The key ends at the encoded quote &#39; that closes the link; a page without such links
        ' gives an empty array.
        Return Regex.Matches(Page, "Default\.aspx\?id=([^&]+)&#39;").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Public Function Selected(list As String) As String
        Dim options = Regex.Match(Page, "<select name=""" & list & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Empty when the list or its selected option is absent.
        Return WebUtility.HtmlDecode(Regex.Match(options, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value)
    End Function

    Public Function Options(list As String) As String()
        Dim items = Regex.Match(Page, "<select name=""" & list & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Returns values, not the shown texts; the tests compare them to names, which works where
        ' the values are the names.
        Return Regex.Matches(items, "value=""([^""]*)""").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ''' <summary>Clicks a button that sends a file; gives the file's name and bytes.</summary>
    Public Function Download(button As String) As (Name As String, Bytes As Byte())
        ' Posts the button's own caption as its value, as a click does.
        Dim caption = WebUtility.HtmlDecode(Regex.Match(Page, "name=""" & button & """ value=""([^""]*)""").Groups(1).Value)
        Dim response = Send("Default.aspx", button, caption)
        Dim disposition = response.Content.Headers.ContentDisposition
        ' FileNameStar is the filename* parameter, which carries non-ASCII names; it is Nothing
        ' when the reply sends no file.
        Return (If(disposition Is Nothing, Nothing, disposition.FileNameStar), response.Content.ReadAsByteArrayAsync().Result)
    End Function
End Class
