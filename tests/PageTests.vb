''' <summary>One test for each of the page's jobs (shared/JOBS.md), through the running site.</summary>
Public Class PageTests

    ''' <summary>
    ''' The quoted slashes keep '/' as the separator in any culture, matching the day/month/year
    ''' text the page shows.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("dd'/'MM'/'yyyy")

    <Fact>
    Public Sub OpenPageListsStoredEntriesAndSettings()
        ' Saving first guarantees the list has an entry to find; a large hidHeight brings the
        ' closed list back with every entry on one page.
        Dim stockId As String = New StockPage().SaveOpeningStock(StockPage.NewBagNo())
        Dim rows As List(Of String()) = New StockPage().Click("btnClose", "hidHeight", "100000").GridRows()
        ' The first column numbers the rows from 1 without gaps.
        Assert.Equal(Enumerable.Range(1, rows.Count).Select(Function(n) n.ToString()), rows.Select(Function(r) r(0)))
        Assert.Contains(rows, Function(r) r(1) = stockId)
        Dim page As New StockPage
        ' A fresh form, before any postback, already carries today's entry date, the generation
        ' type and the mandatory-field script.
        Assert.Equal(Today, page.Value("txtEntryDate"))
        Assert.Equal("M", page.Value("hidbaggentype"))
        Assert.Contains("txtComponentRack').addClass('Mandatory')", page.Html)
    End Sub

    <Fact>
    Public Sub AddBagLine()
        Dim bagNo As String = StockPage.NewBagNo()
        ' A valid line raises no message and appears once with hidSaved "1"; a line loaded from a
        ' stored entry has it blank, as OpenStoredEntry shows.
        Dim page As StockPage = New StockPage().AddBag(bagNo, "DRPcategory", "O")
        Assert.Empty(page.Messages())
        Assert.Equal({bagNo}, page.Values("hidBagNo"))
        Assert.Equal({"1"}, page.Values("hidSaved"))
    End Sub

    <Fact>
    Public Sub EditBagLine()
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "O")
        ' Editing loads the line back into the footer, and adding again replaces that line instead
        ' of appending, so one line remains, flagged in hidEdit.
        page.Click(page.Names("btnEditRow")(0))
        Assert.Equal("L1", page.Value("txtLotNo"))
        page.Click("imgAdd", "txtLotNo", "L2")
        Assert.Equal({"L2"}, page.Values("hidLotNo"))
        Assert.Equal({"1"}, page.Values("hidEdit"))
    End Sub

    <Fact>
    Public Sub RemoveBagLine()
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "O")
        ' Removing the only line leaves no bag fields on the page.
        page.Click(page.Names("btnDeleteRow")(0))
        Assert.Empty(page.Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub SaveEntry()
        Dim bagNo As String = StockPage.NewBagNo()
        Dim page As New StockPage
        Dim stockId As String = page.SaveOpeningStock(bagNo)
        ' A successful save resets the form: category back to "0" and no lines.
        Assert.Equal("0", page.Value("DRPcategory"))
        Assert.Empty(page.Values("hidBagNo"))
        page.Click("btnSearch", "txtStockIDSearch", stockId)
        ' After the row number, the found row lists ID, category text, entry date and technician
        ' name.
        Assert.Equal({stockId, "Opening Stock", Today, "Anita Rao"}, page.GridRows().Single().Skip(1).Take(4))
    End Sub

    <Fact>
    Public Sub SearchStoredEntries()
        Dim page As New StockPage
        Dim stockId As String = page.SaveOpeningStock(StockPage.NewBagNo())
        ' The filters combine, and the technician filter takes a lower-case fragment of the name.
        page.Click("btnSearch", "txtStockIDSearch", stockId, "txtEntryDateSearch", Today, "txtLabTechSearch", "anita")
        Assert.Equal(stockId, page.GridRows().Single()(1))
    End Sub

    <Fact>
    Public Sub CloseSearch()
        Dim page As New StockPage
        Dim stockId As String = page.SaveOpeningStock(StockPage.NewBagNo())
        page.Click("btnSearch", "txtStockIDSearch", "999999")
        ' Close empties the search box and lists every entry again, not only the last search's
        ' result.
        page.Click("btnClose", "hidHeight", "100000")
        Assert.Equal("", page.Value("txtStockIDSearch"))
        Assert.Contains(page.GridRows(), Function(r) r(1) = stockId)
    End Sub

    <Fact>
    Public Sub PageThroughList()
        Dim page As New StockPage
        page.SaveOpeningStock(StockPage.NewBagNo())
        page.SaveOpeningStock(StockPage.NewBagNo())
        Dim stockId As String = page.SaveOpeningStock(StockPage.NewBagNo())
        page.Click("btnClose", "hidHeight", "2")
        ' With hidHeight "2" each grid page holds two rows, so page 2 shows rows 3 and 4.
        page.Raise("grdSearchDetails", "Page$2")
        Assert.Equal({"3", "4"}, page.GridRows().Select(Function(r) r(0)))
        ' Paging leaves "0" in hidEditval, and the next save inserts a new entry.
        Assert.NotEqual(stockId, page.SaveOpeningStock(StockPage.NewBagNo()))
    End Sub

    <Fact>
    Public Sub OpenStoredEntry()
        Dim bagNo As String = StockPage.NewBagNo()
        Dim page As New StockPage
        Dim stockId As String = page.SaveOpeningStock(bagNo)
        page.Click("btnSearch", "txtStockIDSearch", stockId)
        ' Opening an entry loads its header and lines and puts its stock ID in hidEditval, so the
        ' next save updates it.
        page.Click("btnEditItem")
        Assert.Contains("Selected Stock ID : " & stockId, page.Html)
        Assert.Equal({"O", Today, "Anita Rao", "T1", stockId}, {page.Value("DRPcategory"), page.Value("txtEntryDate"), page.Value("txtLabTech"), page.Value("hidLabTech"), page.Value("hidEditval")})
        Assert.Equal({bagNo}, page.Values("hidBagNo"))
        ' Stored lines come back with a blank hidSaved and the bleeding time as the 12-hour text
        ' the details query produces.
        Assert.Equal({"", "350", "01/12/2026 09:30:00 AM"}, {page.Value("hidSaved"), page.Value("hidBloodVolume"), page.Value("hidBleededDate")})
    End Sub

    <Fact>
    Public Sub ClearForm()
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "O", "txtLabTech", "Anita Rao")
        ' Clearing resets category, entry date and technician, even after the date was changed,
        ' and drops every line.
        page.Click("btnRegClear", "txtEntryDate", "01/01/2026")
        Assert.Equal({"0", Today, ""}, {page.Value("DRPcategory"), page.Value("txtEntryDate"), page.Value("txtLabTech")})
        Assert.Empty(page.Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub SwitchBetweenFormAndList()
        ' The list view offers only Add New; the form view offers View Stock and Save instead.
        Dim page As StockPage = New StockPage().Click("btnViewStock")
        Assert.Equal({"btnAddNew"}, {"btnAddNew", "btnViewStock", "btnRegistration"}.Where(Function(b) page.Names(b).Any()))
        page.Click("btnAddNew")
        Assert.Equal({"btnViewStock", "btnRegistration"}, {"btnAddNew", "btnViewStock", "btnRegistration"}.Where(Function(b) page.Names(b).Any()))
    End Sub

    <Fact>
    Public Sub PickersOfferTheDatabaseLists()
        ' Each picker item carries the master list's Code in data-code and its Info1 and Info2 in
        ' data-info1 and data-info2, such as a component's expiry days.
        Dim html As String = New StockPage().Html
        For Each pick As String In {"dlLabTech.*value='Anita Rao' data-code='T1'", "dlSupplier.*value='City Blood Centre' data-code='S1' data-info1='12 Main Road' data-info2='0471 555 0101'",
                                    "dlBloodGroup.*value='A\+' data-code='1'", "dlComponent.*value='RBC' data-code='1' data-info1='42'",
                                    "dlType.*value='SAGM' data-code='1'", "dlRack.*value='Rack A' data-code='1'"}
            Assert.Matches(pick, html)
        Next
    End Sub
End Class
