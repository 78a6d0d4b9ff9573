Imports Xunit

''' <summary>The rules the jobs rest on, through the page.</summary>
<Collection("site")>
Public Class RuleTests

    <Fact>
    Public Sub Viv1UserSeesOnlyRowsAddressedToTheUserOrTheGroup()
        Dim b As New Browser()
        b.SignIn("Иванов")
        ' This user's own name is in pop2 of row 1, and the group name, linked by g1, is in pop1
        ' of row 2; row 3 names neither, so it stays hidden.
        Assert.Equal({"2", "1"}, b.RowIds())
        b.Choose("DropDownList3", "Не исполненные")
        Assert.Equal({"1"}, b.RowIds())
        b.Choose("DropDownList3", "Исполненные")
        Assert.Equal({"2"}, b.RowIds())
        b = New Browser()
        b.SignIn("Кузнецов")
        ' A viv 1 user with no group sees only row 3, the row whose pop2 holds that name.
        Assert.Equal({"3"}, b.RowIds())
    End Sub

    <Fact>
    Public Sub NumberColumnSortsAsNumberOrAsTextByTheOrganisationsPrefixes()
        Dim b As New Browser()
        b.SignIn("Петров")
        ' Organisation 2 has no prefix in rekv, so its number column sorts by nmm; organisation 5
        ' has the prefix ВХ-, and its header offers nmestonah instead.
        Assert.Contains("Sort$nmm", b.Page)
        b.Choose("DropDownList2", "Организация Б")
        b.Get("Default.aspx")
        Assert.Contains("Sort$nmestonah", b.Page)
        b.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Sort$nmestonah")
        ' As text, ВХ-10 sorts before ВХ-9, so row 4 comes before row 5; a numeric sort would give
        ' 5, 4.
        Assert.Equal({"4", "5"}, b.RowIds())
    End Sub

    <Fact>
    Public Sub CardsShowPeriodCodesRecipientsAndTheFilePanelOnlyWithAFile()
        Dim b As New Browser()
        b.SignIn("Петров")
        b.Get("Default.aspx?id=2")
        ' Rows 2 and 4 store period codes 3 and 0, which come out as these words, and ktr 0 shows
        ' as Нет.
        Assert.Equal("Ежегодно", b.Label("Periodvx"))
        Assert.Equal("Нет", b.Label("Ktrvx"))
        ' Row 2's foto2 is empty, so the card has no button for a main file.
        Assert.DoesNotContain("Button9", b.Page)
        b.Get("Default.aspx?id=4")
        Assert.Equal("Разово", b.Label("Periodvx"))
        b.Choose("DropDownList1", "Исходящие")
        b.Get("Default.aspx?id=1")
        Assert.Equal("Получатель А, Получатель Б", b.Label("Polis"))
        Assert.Equal("Ежеквартально", b.Label("Periodis"))
        Assert.Equal("Да", b.Label("Konis"))
        b.Choose("DropDownList1", "Внутренние")
        b.Get("Default.aspx?id=1")
        Assert.Equal("Бухгалтерия", b.Label("Polvnu"))
        Assert.Equal("Всем отделам", b.Label("Rasprvnu"))
        ' The internal row stores period 7, and the card shows an empty label for it.
        Assert.Equal("", b.Label("Periodvn"))
        Assert.Equal("ВН-1", b.Label("Nomervnu"))
    End Sub

    <Fact>
    Public Sub Viv1UserOpensNoDocumentOrFileNotAddressedToTheUser()
        Dim b As New Browser()
        b.SignIn("Иванов")
        ' Row 3 is addressed to another user, so instead of its card the page shows this user's
        ' list.
        b.Get("Default.aspx?id=3")
        Assert.DoesNotContain("Nomervx", b.Page)
        Assert.Equal({"2", "1"}, b.RowIds())
        b.Get("Default.aspx?id=2")
        Assert.Equal("9", b.Label("Nomervx"))
        ' These file rows belong to row 3, so none of their pages offers an open button.
        For Each link In {"if=17", "ip=18", "ig=19"}
            b.Get("Default.aspx?" & link)
            Assert.DoesNotContain("Открыть файл", b.Page)
        Next
    End Sub
End Class
