''' <summary>The rules that the jobs rest on: AddRow's checks, the save's checks and modes, and the search.</summary>
Public Class RulesTests

    ''' <summary>
    ''' Each row spoils one field of an otherwise valid line; the page must answer with exactly that
    ''' message and add nothing. An expiry of today itself is refused.
    ''' </summary>
    <Theory>
    <InlineData("txtBloodGroupName", "", "Please select any blood group")>
    <InlineData("txtComponentName", "RBC", "Please select type")>
    <InlineData("txtComponentBloodVolume", "0", "Blood volume cannot be zero")>
    <InlineData("txtComponentExpiryDate", "today", "Expiry date cannot be less than today")>
    <InlineData("txtComponentRack", "", "Please enter Rack#")>
    Public Sub AddRowRefusesAnIncompleteLine(ByVal field As String, ByVal value As String, ByVal message As String)
        ' Attribute arguments must be constants, so "today" is turned into today's date here.
        If value = "today" Then value = Date.Today.ToString("dd'/'MM'/'yyyy")
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "O", field, value)
        Assert.Equal({message}, page.Messages())
        Assert.Empty(page.Values("hidBagNo"))
    End Sub

    <Theory>
    <InlineData("O", "Bag Already Exist")>
    <InlineData("B", "Entered Bag Number Already Exists")>
    Public Sub AddRowRefusesAStoredBag(ByVal category As String, ByVal message As String)
        ' A bag number stored in any entry is refused, with different wording for O (opening
        ' stock) and B (bulk).
        Dim bagNo As String = StockPage.NewBagNo()
        Call New StockPage().SaveOpeningStock(bagNo)
        Dim page As StockPage = New StockPage().AddBag(bagNo, "DRPcategory", category)
        Assert.Equal({message}, page.Messages())
        Assert.Empty(page.Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub AddRowRefusesABagTwiceInTheList()
        Dim bagNo As String = StockPage.NewBagNo()
        ' The second add of the same number is refused while the first line stays.
        Dim page As StockPage = New StockPage().AddBag(bagNo, "DRPcategory", "O").AddBag(bagNo, "DRPcategory", "O")
        Assert.Equal({"Bag already added"}, page.Messages())
        Assert.Equal({bagNo}, page.Values("hidBagNo"))
    End Sub

    <Theory>
    <InlineData("0", "", "Please select category")>
    <InlineData("B", "", "Supplier Not Properly Set, Reselect Supplier")>
    Public Sub SaveRefusesMissingHeaderData(ByVal category As String, ByVal supplierCode As String, ByVal message As String)
        ' The save checks the header before storing anything: category "0" means none chosen, and
        ' a bulk entry needs a supplier code, not just a name; the unsaved line stays.
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "O")
        page.Click("btnRegistration", "DRPcategory", category, "txtLabTech", "Anita Rao", "hidLabTech", "T1", "txtSupplier", "City Blood Centre", "hidSupplier", supplierCode)
        Assert.Equal({message}, page.Messages())
        Assert.Single(page.Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub BulkStockIsSavedAsBulkAndFoundBySupplier()
        Dim page As StockPage = New StockPage().AddBag(StockPage.NewBagNo(), "DRPcategory", "B")
        ' A bulk entry is listed as Bulk Stock and found by lower-case fragments of the supplier
        ' and technician names.
        page.Click("btnRegistration", "DRPcategory", "B", "txtLabTech", "John Mathew", "hidLabTech", "T2", "txtSupplier", "City Blood Centre", "hidSupplier", "S1")
        Assert.Equal({"Success"}, page.Messages())
        page.Click("btnSearch", "txtSupplierSearch", "blood cen", "txtLabTechSearch", "mathew")
        Assert.All(page.GridRows(), Sub(r) Assert.Equal({"Bulk Stock", "John Mathew", "City Blood Centre"}, {r(2), r(4), r(5)}))
        ' Opening the newest match fills the supplier's address and phone from the supplier record
        ' the list query joins in.
        page.Click(page.Names("btnEditItem").Last())
        Assert.Equal({"12 Main Road", "0471 555 0101"}, {page.Value("txtSupplerAddress"), page.Value("txtMobPhone")})
    End Sub

    ''' <summary>Opens a stored entry from the list by its stock ID.</summary>
    Private Shared Function Open(ByVal stockId As String) As StockPage
        ' The stock ID search gives one row, so the single edit button opens that entry.
        Return New StockPage().Click("btnSearch", "txtStockIDSearch", stockId).Click("btnEditItem")
    End Function

    <Fact>
    Public Sub SavingAnOpenedEntryUpdatesIt()
        Dim first As String = StockPage.NewBagNo(), second As String = StockPage.NewBagNo()
        Dim stockId As String = New StockPage().SaveOpeningStock(first)
        Dim page As StockPage = Open(stockId).AddBag(second)
        page.Click("btnRegistration", "hidHeight", "100000")
        Assert.Equal({"Success"}, page.Messages())
        ' The highest ID in the list is still this entry's, so the save updated it instead of
        ' inserting another; both bags return in their order.
        Assert.Equal(stockId, page.GridRows().Max(Function(r) CInt(r(1))).ToString())
        Assert.Equal({first, second}, Open(stockId).Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub SaveDeletesARemovedStoredBag()
        Dim kept As String = StockPage.NewBagNo(), removed As String = StockPage.NewBagNo()
        Dim stockId As String = New StockPage().SaveOpeningStock(kept, removed)
        Dim page As StockPage = Open(stockId)
        ' The second line is removed from the stored entry before saving.
        page.Click(page.Names("btnDeleteRow")(1)).Click("btnRegistration")
        Assert.Equal({"Success"}, page.Messages())
        Assert.Equal({kept}, Open(stockId).Values("hidBagNo"))
        ' After the delete the bag number is free again, so adding it on a new form raises no
        ' message.
        Assert.Empty(New StockPage().AddBag(removed, "DRPcategory", "O").Messages())
    End Sub

    <Fact>
    Public Sub AnEditedStoredLineIsSaved()
        Dim bagNo As String = StockPage.NewBagNo()
        Dim stockId As String = New StockPage().SaveOpeningStock(bagNo)
        Dim page As StockPage = Open(stockId)
        page.Click(page.Names("btnEditRow")(0))
        Assert.Null(page.Value("txtComponentBagNo")) ' locked: disabled, so not sent
        ' Lot number and volume change while the bag number stays, as the stored line is updated
        ' under its original number.
        page.Click("imgAdd", "txtLotNo", "L7", "txtComponentBloodVolume", "275")
        Assert.Empty(page.Messages())
        page.Click("btnRegistration")
        Assert.Equal({"Success"}, page.Messages())
        page = Open(stockId)
        ' Reopening reads the stored values, showing the edit reached the database.
        Assert.Equal({bagNo, "L7", "275"}, {page.Value("hidBagNo"), page.Value("hidLotNo"), page.Value("hidBloodVolume")})
    End Sub

    <Theory>
    <InlineData("txtStockIDSearch", "0")>
    <InlineData("txtEntryDateSearch", "01/01/2001")>
    <InlineData("txtLabTechSearch", "nobody")>
    <InlineData("txtSupplierSearch", "nowhere")>
    Public Sub SearchWithNoMatchSaysSo(ByVal field As String, ByVal value As String)
        ' Each filter alone, with a value nothing here matches, gives an empty grid and one
        ' message.
        Dim page As StockPage = New StockPage().Click("btnSearch", field, value)
        Assert.Empty(page.GridRows())
        Assert.Equal({"No data exists"}, page.Messages())
    End Sub

    <Fact>
    Public Sub SearchWithABadDateWarnsAndStillLists()
        Dim page As New StockPage
        Dim stockId As String = page.SaveOpeningStock(StockPage.NewBagNo())
        ' An unparsable date such as month 31 is reported, yet the search still runs on the other
        ' filters, so the entry is found by its ID.
        page.Click("btnSearch", "txtEntryDateSearch", "31/31/2026", "txtStockIDSearch", stockId)
        Assert.Equal({"Invalid Entry Date"}, page.Messages())
        Assert.Equal(stockId, page.GridRows().Single()(1))
    End Sub
End Class
