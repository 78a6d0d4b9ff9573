Imports Xunit

''' <summary>One test a job, used as its users use it. Users: Иванов (viv 1, group Отдел, no
''' internal register), Петров (viv 0, every register), Кузнецов (viv 1, no group),
''' Орлов (no register).</summary>
<Collection("site")>
Public Class JobTests
    ''' <summary>
    ''' The one Site shared by the "site" collection; tests here use its Execute to change rows for
    ''' a while and then put them back.
    ''' </summary>
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SignInShowsTheUserAndRefusesAnUnknownName()
        Dim b As New Browser()
        ' Asking for a card before signing in gives the sign-in message and a link to Login.aspx
        ' instead of the card, so none of its labels, such as Nomervx, appear.
        b.Get("Default.aspx?id=1")
        Assert.Contains("Вход не выполнен", b.Text)
        Assert.Contains("href=""Login.aspx""", b.Page)
        Assert.DoesNotContain("Nomervx", b.Page)
        b.SignIn("Никто")
        Assert.Contains("Пользователь Никто не найден", b.Text)
        ' An empty name gets its own message, different from the unknown-name one above.
        b.SignIn("")
        Assert.Contains("Введите имя пользователя", b.Text)
        ' The failed attempts leave the browser signed out, so even the plain list page still asks
        ' for sign-in.
        b.Get("Default.aspx")
        Assert.Contains("Вход не выполнен", b.Text)
        b.SignIn("Иванов")
        Assert.Contains("Пользователь Иванов", b.Text)
        ' Once signed in, the page renders the register list, which the signed-out page lacks.
        Assert.Contains("DropDownList1", b.Page)
        Assert.DoesNotContain("Вход не выполнен", b.Text)
    End Sub

    <Fact>
    Public Sub RegistersFollowTheUsersRights()
        Dim b As New Browser()
        b.SignIn("Иванов")
        ' Options gives option values in page order; this user's rights value 3 allows only the
        ' first two registers in login10.
        Assert.Equal({"Входящие", "Исходящие"}, b.Options("DropDownList1"))
        b = New Browser()
        b.SignIn("Петров")
        Assert.Equal({"Входящие", "Исходящие", "Внутренние"}, b.Options("DropDownList1"))
        b = New Browser()
        b.SignIn("Орлов")
        Assert.Contains("Пользователь Орлов", b.Text)
        ' This user's fourth login9 value is 5, which has no login10 rows, so the register list is
        ' empty even though the sign-in succeeds.
        Assert.Empty(b.Options("DropDownList1"))
    End Sub

    <Fact>
    Public Sub ListShowsTheWholeOrganisationToAViv0User()
        Dim b As New Browser()
        b.SignIn("Петров")
        ' A viv 0 user sees every row of organisation 2, newest key first: rows 3, 2 and 1,
        ' although row 3 is addressed to other users.
        Assert.Equal({"3", "2", "1"}, b.RowIds())
        Assert.Contains("Тема три", b.Text)
    End Sub

    <Fact>
    Public Sub SwitchingTheRegisterIsRemembered()
        Dim b As New Browser()
        b.SignIn("Иванов")
        b.Choose("DropDownList1", "Исходящие")
        ' The outgoing register holds a single row, key 1.
        Assert.Equal({"1"}, b.RowIds())
        Assert.Contains("Исходящая тема", b.Text)
        ' A plain GET carries no form fields, so the selection it shows can only come from what
        ' the site kept.
        b.Get("Default.aspx")
        Assert.Equal("Исходящие", b.Selected("DropDownList1"))
        Assert.Contains("Исходящая тема", b.Text)
    End Sub

    <Fact>
    Public Sub StatusFilterSelectsRowsAndIsRemembered()
        Dim b As New Browser()
        b.SignIn("Петров")
        b.Choose("DropDownList3", "Не исполненные")
        ' Among organisation 2's rows only row 1 has an empty Dsnk0 and ktr 1; row 2 has a Dsnk0
        ' date and row 3 a NULL one, so row 3 shows under neither status and returns only under
        ' Все.
        Assert.Equal({"1"}, b.RowIds())
        b.Choose("DropDownList3", "На контроле")
        Assert.Equal({"1"}, b.RowIds())
        b.Choose("DropDownList3", "Исполненные")
        Assert.Equal({"2"}, b.RowIds())
        b.Get("Default.aspx")
        Assert.Equal("Исполненные", b.Selected("DropDownList3"))
        Assert.Equal({"2"}, b.RowIds())
        b.Choose("DropDownList3", "Все")
        Assert.Equal({"3", "2", "1"}, b.RowIds())
    End Sub

    <Fact>
    Public Sub SwitchingTheOrganisationIsRemembered()
        Dim b As New Browser()
        b.SignIn("Иванов")
        ' Before any choice the organisation list selects organisation 2, and this user sees its
        ' rows 2 and 1.
        Assert.Equal("Организация А", b.Selected("DropDownList2"))
        Assert.Equal({"2", "1"}, b.RowIds())
        b.Choose("DropDownList2", "Организация Б")
        Assert.Equal({"5", "4"}, b.RowIds())
        b.Get("Default.aspx")
        Assert.Equal("Организация Б", b.Selected("DropDownList2"))
        Assert.Equal({"5", "4"}, b.RowIds())
        ' After organisation 5 is renamed, the remembered name matches no option; the test expects
        ' the list to show the new name and the rows to fall back to organisation 2. Finally
        ' restores the name because every test in the collection shares this database.
        site.Execute("UPDATE rekv SET naim = 'Организация Б2' WHERE nn = 5")
        Try
            b.Get("Default.aspx")
            Assert.Equal({"Организация А", "Организация Б2", "Организация В"}, b.Options("DropDownList2"))
            Assert.Equal({"2", "1"}, b.RowIds())
        Finally
            site.Execute("UPDATE rekv SET naim = 'Организация Б' WHERE nn = 5")
        End Try
    End Sub

    <Fact>
    Public Sub SortAndPageAreKeptForTheNextVisit()
        Dim b As New Browser()
        b.SignIn("Петров")
        ' Posts the grid's sort event the way its header link would; sorted as numbers, nmestonah
        ' values 9, 10 and 11 give rows 2, 1, 3, where text order would give 1, 3, 2.
        b.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Sort$nmm")
        Assert.Equal({"2", "1", "3"}, b.RowIds())
        b.Get("Default.aspx")
        Assert.Equal({"2", "1", "3"}, b.RowIds())
        b = New Browser()
        b.SignIn("Петров")
        b.Choose("DropDownList2", "Организация В")
        ' Organisation 8 has the 22 rows 100 to 121; the first page shows 20 of them, newest
        ' first, which leaves 101 and 100 for page 2.
        Assert.Equal(20, b.RowIds().Length)
        b.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Equal({"101", "100"}, b.RowIds())
        b.Get("Default.aspx")
        Assert.Equal({"101", "100"}, b.RowIds())
    End Sub

    <Fact>
    Public Sub RowLinkOpensTheCardWithItsFields()
        Dim b As New Browser()
        b.SignIn("Петров")
        ' In the list each row link ends with an encoded quote, &#39;, after the key, which is the
        ' pattern RowIds reads.
        Assert.Contains("Default.aspx?id=1&#39;", b.Page)
        b.Get("Default.aspx?id=1")
        Dim expected = {"Nomervx:10", "Datvx:01.02.2024", "Nositvx:бумага", "Tipvx:письмо", "Otprvx:ООО Ромашка", "Nishvx:15", "Datishvx:30.01.2024",
            "Polvx:Иванов", "Dop5vx:Директор", "Temavx:Тема один", "Dop6vx:В работу", "Dapovx:05.02.2024", "Dresolvx:06.02.2024", "Dop4vx:Смирнов",
            "Nashinvx:77", "Nashdatvx:07.02.2024", "Dkkvx:10.02.2024", "Ktrvx:Да", "Periodvx:Ежемесячно", "Dsnkvx:", "Otmetvx:Отметка",
            "Mestonahvx:архив", "Dop1vx:д1", "Dop2vx:д2", "Dop3vx:д3", "Label1:Произвольный файл: "}
        ' Maps each expected id back to an "id:label" pair read from the page, so a failed assert
        ' prints every field side by side; Dsnkvx is empty because row 1 stores an empty Dsnk0,
        ' and Label gives the same empty text for a missing label.
        Assert.Equal(expected, expected.Select(Function(f) f.Split(":"c)(0) & ":" & b.Label(f.Split(":"c)(0))).ToArray())
        Assert.Contains("Открыть файл doc.txt", b.Page)
        ' The card page carries no list row links.
        Assert.Equal(Array.Empty(Of String)(), b.RowIds())
    End Sub

    <Fact>
    Public Sub FileRowShowsItsOpenButton()
        Dim b As New Browser()
        b.SignIn("Иванов")
        b.Get("Default.aspx?id=1")
        ' The card of row 1 links its file row 7 through if=; ip= and ig= reach rows 11 and 13 of
        ' the other file tables.
        Assert.Contains("Default.aspx?if=7&#39;", b.Page)
        b.Get("Default.aspx?if=7")
        Assert.Contains("value=""Открыть файл scan.pdf"" id=""Button8""", b.Page)
        b.Get("Default.aspx?ip=11")
        Assert.Contains("value=""Открыть файл pril.pdf"" id=""Button3""", b.Page)
        ' Each file page shows only its own open button, so the ip page has no Button8.
        Assert.DoesNotContain("id=""Button8""", b.Page)
        b.Get("Default.aspx?ig=13")
        Assert.Contains("value=""Открыть файл of.doc"" id=""Button5""", b.Page)
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub ButtonsSendTheStoredFiles(fstream As Integer)
        ' nast's single row decides where file bytes come from: 0 for the column tables, 1 for the
        ' stream tables. Finally puts back 0, the value FillDatabase stored, for the other tests.
        site.Execute("UPDATE nast SET fstream = @p0", fstream)
        Try
            Dim kind = If(fstream = 1, "stream", "column")
            Dim b As New Browser()
            b.SignIn("Петров")
            ' Each case is register, file page query, button, expected file name and the table
            ' whose bytes should arrive; Site.Content gives every table different bytes, so a
            ' match proves which table was read.
            Dim cases = {
                ("Входящие", "id=1", "Button9", "doc.txt", If(fstream = 1, "prfile0", "filevx")),
                ("Входящие", "if=7", "Button8", "scan.pdf", If(fstream = 1, "phvx", "fotvx")),
                ("Входящие", "ip=11", "Button3", "pril.pdf", If(fstream = 1, "phvxpril", "vxpril")),
                ("Входящие", "ig=13", "Button5", "of.doc", If(fstream = 1, "phavxof", "avxof")),
                ("Исходящие", "id=1", "Button10", "is.txt", If(fstream = 1, "prfile1", "fileis")),
                ("Исходящие", "if=8", "Button1", "is.pdf", If(fstream = 1, "phis", "fotis")),
                ("Исходящие", "ig=14", "Button6", "отчёт за май, 2024.doc", If(fstream = 1, "phaisof", "aisof")),
                ("Внутренние", "id=1", "Button11", "vn.txt", If(fstream = 1, "prfile2", "filevnu")),
                ("Внутренние", "if=9", "Button2", "vn.pdf", If(fstream = 1, "phvn", "fotvnu")),
                ("Внутренние", "ip=12", "Button4", "vnpril.pdf", If(fstream = 1, "phvnpril", "vnpril")),
                ("Внутренние", "ig=15", "Button7", "vnof.doc", If(fstream = 1, "phavnof", "avnof"))}
            For Each c In cases
                b.Get("Default.aspx")
                ' Selected shows the remembered register, so the list is changed only when it
                ' differs.
                If b.Selected("DropDownList1") <> c.Item1 Then b.Choose("DropDownList1", c.Item1)
                ' Opens card 1 of that register before the file page, the same path a user clicks
                ' through in FileRowShowsItsOpenButton.
                b.Get("Default.aspx?id=1")
                b.Get("Default.aspx?" & c.Item2)
                Dim file = b.Download(c.Item3)
                ' The name with a comma and Cyrillic letters checks that such a name survives the
                ' Content-Disposition header.
                Assert.Equal(c.Item4, file.Name)
                Assert.Equal(Site.Content(kind, c.Item5), file.Bytes)
            Next
        Finally
            site.Execute("UPDATE nast SET fstream = 0")
        End Try
    End Sub
End Class
