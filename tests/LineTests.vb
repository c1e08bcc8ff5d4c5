' The document's lines: material by code, units, add, edit, delete
Public Class LineTests
    ''' <summary>
    ''' One signed-in site per test, so every request shares its authentication cookie.
    ''' </summary>
    Private site As Site = Site.SignedIn()

    Public Sub New()
        ' With the compare form off, lines show in the normal form; the compare-form test resets
        ' to True itself.
        Site.Reset(False)
    End Sub

    Private Function Lines() As Long
        ' COUNT(*) comes back as a Long, so the tests compare against 1L and 2L.
        Return Site.Execute("SELECT COUNT(*) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1")
    End Function

    <Fact>
    Public Sub MaterialByCodeFillsTheEditRow()
        Dim url = Site.InsertDocument(1, Today, False) & "&Action=2"
        ' Posting with txtCode as the event target runs the code-change handling. M001 fills sugar
        ' at 1 piece for 10.00 with VAT type 2, which adds VAT on top: 10 × 1.07 = 10.70.
        Dim page = site.PostBack(url, "txtCode", Site.Changes("txtCode", "M001"))
        Assert.Equal("Sugar", page.Text("lbMaterialName"))
        Assert.Equal("1.00", page.Value("txtAmount"))
        Assert.Equal("1", page.Value("ddlUnit"))
        Assert.Contains("<option value=""2"">Box</option>", page.Html)
        Assert.Equal("10.00", page.Value("txtPricePerUnit"))
        Assert.Equal("2", page.Value("ddlVAT"))
        Assert.Equal("10.70", page.Text("lbTotal"))

        ' An unknown code shows "No Data" in the name label.
        Assert.Equal("No Data", site.PostBack(url, "txtCode", Site.Changes("txtCode", "M999")).Text("lbMaterialName"))

        ' The same lookup works through the query string with selMaterial=1 and MaterialCode, on a
        ' plain GET.
        page = site.Get(url & "&selMaterial=1&MaterialCode=M002")
        Assert.Equal("Rice", page.Text("lbMaterialName"))
        Assert.Equal("40.00", page.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub UnitChangeShowsThePriceOfTheUnit()
        Dim page = site.PostBack(Site.InsertDocument(1, Today, False) & "&Action=2", "txtCode", Site.Changes("txtCode", "M001"))
        ' Posting from the returned page keeps its view state and the code just entered. Choosing
        ' unit 2, the box, changes the unit price to 110.00.
        page = site.PostBack(page, "ddlUnit", Site.Changes("ddlUnit", "2"))
        Assert.Equal("110.00", page.Value("txtPricePerUnit"))
    End Sub

    <Fact>
    Public Sub AddLineWithAPercentDiscount()
        Dim url = Site.InsertDocument(1, Today, False) & "&Action=2"
        Dim page = site.PostBack(url, "txtCode", Site.Changes("txtCode", "M001"))
        page = site.PostBack(page, "ddlUnit", Site.Changes("ddlUnit", "2"))
        ' The amount, the discount and ddlDiscount 2, the percent choice, are posted together with
        ' the save. Success is a redirect, not a page.
        Dim added = site.PostBack(page, "btnSaveMaterial", Site.Changes("txtAmount", "2", "txtDiscount", "10", "ddlDiscount", "2"))
        Assert.Equal(302, added.Status)

        page = site.Get(url)
        ' 2 boxes at 110 less 10 percent, 7 percent VAT on top
        Assert.Contains("Sugar</td><td style=""text-align:center;"">2.00</td><td style=""text-align:left;"">Box</td><td style=""text-align:right;"">110.00</td><td style=""text-align:right;"">22.00</td><td style=""text-align:center;"">V</td><td style=""text-align:right;"">211.86</td>", page.Html)
        ' Worked numbers: 2 × 110 = 220 subtotal; 10 percent off leaves 198; 7 percent of 198 is
        ' 13.86; 198 + 13.86 = 211.86.
        Assert.Equal("220.00", page.Text("lbSubTotal"))
        Assert.Equal("13.86", page.Text("lbTotalVAT"))
        Assert.Equal("211.86", page.Text("lbGrandTotal"))

        ' editing it shows the percent and the same total
        page = site.Get(url.Replace("Action=2", "Action=3&ModeEdit=1&DocDetailID=" & Site.Execute("SELECT MAX(DocDetailID) FROM docdetail")))
        Assert.Equal("2", page.Value("ddlDiscount"))
        Assert.Equal("211.86", page.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub EditInTheCompareFormKeepsWithinTheTransferAmount()
        ' The 10 percent receiving limit is checked in the compare form, so this test turns it on.
        Site.Reset(True)
        Site.InsertDocument(1, Today, True)
        Dim sugar = Site.Execute("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1 AND MaterialID = 1")
        Dim edit = Site.Page & "&Action=3&ModeEdit=1&DocDetailID=" & sugar & "&DocumentID=5&DocumentShopID=1"
        ' Switches sugar's discount from 10 off the amount to 10 percent, so the edit row must
        ' show the percent choice and 220 − 22 = 198 plus 7 percent, which is 211.86.
        Site.Execute("UPDATE docdetail SET DiscountAmount = 0, DiscountPercent = 10 WHERE DocDetailID = @p0", sugar)
        Dim page = site.Get(edit)
        Assert.Equal("2.00", page.Value("txtAmount"))
        Assert.Equal("2", page.Value("ddlDiscount"))
        Assert.Equal("211.86", page.Text("lbTotal"))

        ' 2 boxes transferred, up to 10 percent more may be received
        page = site.PostBack(page, "btnSaveMaterial", Site.Changes("txtAmount", "2.3"))
        ' The limit is 2 × 1.10 = 2.2, so 2.3 raises the alert and the stored amount stays 2.
        Assert.Contains("alert('Receiving is not allowed over 10 % of the transferred amount')", page.Html)
        Assert.Equal(2D, CDec(Site.Execute("SELECT Amount FROM docdetail WHERE DocDetailID = @p0", sugar)))

        ' A fresh Get gives a clean form. 2.2 is exactly the limit and is saved, and the percent
        ' discount survives the edit.
        Dim saved = site.PostBack(site.Get(edit), "btnSaveMaterial", Site.Changes("txtAmount", "2.2"))
        Assert.Equal(302, saved.Status)
        Assert.Equal(2.2D, CDec(Site.Execute("SELECT Amount FROM docdetail WHERE DocDetailID = @p0", sugar)))
        Assert.Equal(10D, CDec(Site.Execute("SELECT DiscountPercent FROM docdetail WHERE DocDetailID = @p0", sugar)))

        ' Cancelling the edit redirects back to the document with Action=2.
        Assert.Contains("Action=2&DocumentID=5&DocumentShopID=1&", site.PostBack(edit, "btnCancelMaterial").Location)

        ' a line deleted meanwhile, in another window, is not saved, and the page says why
        Dim rice = Site.Execute("SELECT MAX(DocDetailID) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1")
        page = site.Get(edit.Replace("DocDetailID=" & sugar, "DocDetailID=" & rice))
        Site.Execute("DELETE FROM docdetail WHERE DocDetailID = @p0", rice)
        ' The edit form still points at a row that no longer exists, so saving must fail with a
        ' message and not write anything.
        Assert.Contains("out of range", site.PostBack(page, "btnSaveMaterial", Nothing).Text("msgResponse"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTickedLines()
        Dim url = Site.InsertDocument(1, Today, True) & "&Action=2"
        Dim sugar = Site.Execute("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1 AND MaterialID = 1")
        ' The ticked DocDetailID goes out as chk=<id>, as a checked box would post it. Deleting
        ' sugar leaves rice alone, whose 200 less 10 gives 190.00 with no VAT added on top.
        Dim deleted = site.PostBack(site.Get(url), "btnDelete", Nothing, sugar.ToString())
        Assert.Equal(302, deleted.Status)
        Assert.Equal(1L, Lines())
        Assert.Equal("190.00", site.Get(url).Text("lbGrandTotal"))
    End Sub

    <Fact>
    Public Sub LinesOfAnApprovedDocumentStayAsTheyAre()
        Dim url = Site.InsertDocument(2, Today, True) & "&Action=2"
        ' On an approved document (status 2) the lookup of M003 still works, but saving it returns
        ' a page (200) with the alert, not a redirect.
        Dim page = site.PostBack(url, "txtCode", Site.Changes("txtCode", "M003"))
        Dim added = site.PostBack(page, "btnSaveMaterial", Nothing)
        Assert.Equal(200, added.Status)
        Assert.Contains("alert('Lines can be changed on a saved document only')", added.Html)
        Assert.Equal(2L, Lines())

        Dim sugar = Site.Execute("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1")
        ' Deleting is refused too, now through msgResponse, and both lines stay.
        page = site.PostBack(site.Get(url), "btnDelete", Nothing, sugar.ToString())
        Assert.Equal("Lines can be changed on a saved document only", page.Text("msgResponse"))
        Assert.Equal(2L, Lines())
    End Sub
End Class
