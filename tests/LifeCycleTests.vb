' The document's life cycle: create from a transfer, save, approve, cancel
Public Class LifeCycleTests
    ''' <summary>
    ''' Signs in once per test instance. The site's cookie container keeps the sign-in for every
    ''' request the test makes through this field.
    ''' </summary>
    Private site As Site = Site.SignedIn()
    ''' <summary>
    ''' Query that creates a receive document from transfer 1 of shop 2. Tests build variants of it
    ''' with Replace, so its parts must keep this exact spelling.
    ''' </summary>
    Private Const CreateFromTransfer1 As String = "&Action=4&DocumentID=1&DocumentShopID=2&DocumentStatus=2&InvID=1&RefDocumentShopID=2"
    ''' <summary>
    ''' The created draft is expected as DocumentID 1 in shop 1, which is where the create redirect
    ''' points.
    ''' </summary>
    Private Const Document1 As String = "&Action=2&DocumentID=1&DocumentShopID=1"

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts from the reset seed with
        ' the compare form switched on.
        Site.Reset(True)
    End Sub

    ''' <summary>
    ''' Statuses these tests read: 1 saved, 2 approved, 99 cancelled, and for the transfer 3 partly
    ''' received and 4 fully received.
    ''' </summary>
    Private Function Status(ByVal documentID As Integer, ByVal shopID As Integer) As Integer
        Return Site.Execute("SELECT DocumentStatus FROM document WHERE DocumentID = @p0 AND ShopID = @p1", documentID, shopID)
    End Function

    <Fact>
    Public Sub CreateMakesADraftWithTheTransferLines()
        Dim created = site.Get(Site.Page & CreateFromTransfer1)
        Assert.Equal(302, created.Status)
        ' Creating ends in a redirect to the new document opened with Action=2, so the test
        ' follows the Location rather than reading a page.
        Assert.Contains("Action=2&DocumentID=1&DocumentShopID=1&", created.Location)

        Dim page = site.Get(Site.Page & Document1)
        Assert.Equal("Draft", page.Text("lbDocumentStatus"))
        Assert.Equal("TR000001", page.Text("lbDocumentRef"))
        Assert.Equal("INV01", page.Value("txtInv"))
        Assert.Contains(">Sugar<", page.Html)
        Assert.Contains(">Rice<", page.Html)
        ' The draft copies the quantities still to receive: 2 boxes of sugar plus 5 of rice make
        ' the 7. CDec turns whatever numeric type the provider returns into a Decimal for the
        ' comparison.
        Assert.Equal(7D, CDec(Site.Execute("SELECT SUM(Amount) FROM docdetail WHERE DocumentID = 1 AND ShopID = 1")))
    End Sub

    <Fact>
    Public Sub CreateRefusesACancelledOrFullyReceivedTransfer()
        ' The loop does not reset between rounds. The second UPDATE simply replaces the status,
        ' and after each refusal no receive document (type 47) may exist.
        For Each refused In {99, 4}
            Site.Execute("UPDATE document SET DocumentStatus = @p0 WHERE DocumentID = 1 AND ShopID = 2", refused)
            Dim page = site.Get(Site.Page & CreateFromTransfer1)
            Assert.Equal(200, page.Status)
            Assert.Equal("Only an approved or partly received transfer document can be received", page.Text("msgResponse"))
            Assert.Equal(0L, Site.Execute("SELECT COUNT(*) FROM document WHERE DocumentTypeID = 47"))
        Next
    End Sub

    <Fact>
    Public Sub SaveStoresTheHeaderAndMakesTheDraftSaved()
        site.Get(Site.Page & CreateFromTransfer1)
        ' Save posts the header fields. The draft must become status 1, and the invoice field ends
        ' up in DocumentRefNumber.
        Dim saved = site.PostBack(Site.Page & Document1, "btnSave", Site.Changes("txtInvoice", "INV-77", "txtNote", "two boxes short"))
        Assert.Equal(302, saved.Status)
        Assert.Equal(1, Status(1, 1))
        Assert.Equal("INV-77", Site.Execute("SELECT DocumentRefNumber FROM document WHERE DocumentID = 1 AND ShopID = 1"))

        Dim page = site.Get(Site.Page & Document1)
        Assert.Equal("Saved", page.Text("lbDocumentStatus"))
        Assert.Equal("two boxes short", page.Value("txtNote"))
        ' Once the document is saved, the approve button must not be hidden and print must not be
        ' disabled; each pattern is checked inside the button's own tag.
        Assert.DoesNotMatch("id=""btnAppove""[^>]*display:none", page.Html)
        Assert.DoesNotMatch("id=""btnPrint""[^>]*disabled", page.Html)
    End Sub

    <Fact>
    Public Sub ApproveReceivesTheTransferInFull()
        ' A saved document holding every transfer line at its full amount is approved, so the
        ' transfer (1, 2) must move to status 4.
        Dim approved = site.PostBack(Site.InsertDocument(1, Today, True) & "&Action=2", "btnAppove")
        Assert.Equal(302, approved.Status)
        Assert.Equal(2, Status(5, 1))
        ' The approving staff comes from StaffID=1 in the page address.
        Assert.Equal(1, Site.Execute("SELECT ApproveStaffID FROM document WHERE DocumentID = 5 AND ShopID = 1"))
        Assert.Equal(4, Status(1, 2))
    End Sub

    <Fact>
    Public Sub PartReceiptLeavesTheRestToReceive()
        Dim url = Site.InsertDocument(1, Today, True) & "&Action=2"
        ' Receives 1 of the 2 boxes of sugar while the rice stays complete, so the transfer
        ' becomes partly received (3) and not 4.
        Site.Execute("UPDATE docdetail SET Amount = 1 WHERE DocumentID = 5 AND ShopID = 1 AND MaterialID = 1")
        site.PostBack(url, "btnAppove")
        Assert.Equal(3, Status(1, 2))

        ' the next receipt of the transfer gets the box still to receive, and nothing of the rice
        site.Get(Site.Page & CreateFromTransfer1.Replace("DocumentStatus=2", "DocumentStatus=3"))
        ' The next receipt, document 6, gets 2 − 1 = 1 box of sugar and 5 − 5 = 0 rice.
        Assert.Equal(1D, CDec(Site.Execute("SELECT Amount FROM docdetail WHERE DocumentID = 6 AND ShopID = 1 AND MaterialID = 1")))
        Assert.Equal(0D, CDec(Site.Execute("SELECT Amount FROM docdetail WHERE DocumentID = 6 AND ShopID = 1 AND MaterialID = 2")))
        ' in the compare form the row shows the request, what is still to receive and the amount received
        site.PostBack(Site.Page & "&Action=2&DocumentID=6&DocumentShopID=1", "btnSave")
        Dim page = site.Get(Site.Page & "&Action=2&DocumentID=6&DocumentShopID=1")
        Assert.Contains("Sugar</td> <td style=""text-align:center;"">2.00</td> <td style=""text-align:center;"">1.00</td><td style=""text-align:center;"">1.00<input", page.Html)
    End Sub

    <Fact>
    Public Sub ApproveRefusesADocumentWithoutLines()
        ' Without lines, approving only raises the alert and the document stays saved at status 1.
        Dim page = site.PostBack(Site.InsertDocument(1, Today, False) & "&Action=2", "btnAppove")
        Assert.Contains("alert('This document has no lines: add a line before approving.')", page.Html)
        Assert.Equal(1, Status(5, 1))
    End Sub

    <Fact>
    Public Sub ApproveRefusesAFutureDateAndMovesAnEarlyOneToTheTransferDate()
        ' A date one day ahead is refused and the status stays 1.
        Dim page = site.PostBack(Site.InsertDocument(1, Today.AddDays(1), True) & "&Action=2", "btnAppove")
        Assert.Contains("alert('The document date is after today')", page.Html)
        Assert.Equal(1, Status(5, 1))

        ' InsertDocument always uses id 5 in shop 1, so the first document must be cleared before
        ' inserting again.
        Site.Reset(True)
        site.PostBack(Site.InsertDocument(1, Today.AddDays(-10), True) & "&Action=2", "btnAppove")
        Assert.Equal(2, Status(5, 1))
        ' A date ten days back is moved to three days back, the date the expectation ties to the
        ' seeded transfer.
        Assert.Equal(Today.AddDays(-3), Site.Execute("SELECT DocumentDate FROM document WHERE DocumentID = 5 AND ShopID = 1"))
    End Sub

    <Fact>
    Public Sub CancelEndsTheDocumentAndGoesToTheMenu()
        Dim cancelled = site.PostBack(Site.InsertDocument(1, Today, True) & "&Action=2", "btnCancelDocment")
        Assert.Equal(302, cancelled.Status)
        ' Cancelling redirects to the menu, carrying the language, staff, role and inventory ids
        ' from the page address.
        Assert.Contains("/default.aspx?a=1&LangID=1&StaffID=1&StaffRoleID=1&InvenID=1", cancelled.Location)
        Assert.Equal(99, Status(5, 1))
        Assert.Equal(1, Site.Execute("SELECT CancelStaffID FROM document WHERE DocumentID = 5 AND ShopID = 1"))
    End Sub

    <Fact>
    Public Sub CancelRefusesAnApprovedDocument()
        ' An approved document (status 2) is refused with the message and keeps its status.
        Dim page = site.PostBack(Site.InsertDocument(2, Today, True) & "&Action=2", "btnCancelDocment")
        Assert.Equal("The document can not be cancelled in this status", page.Text("msgResponse"))
        Assert.Equal(2, Status(5, 1))
    End Sub

    <Fact>
    Public Sub DraftLeftBehindIsCancelled()
        site.Get(Site.Page & CreateFromTransfer1)
        ' Opening the page with no document ids cancels the draft just created, document (1, 1),
        ' and shows the empty state "-".
        Dim page = site.Get(Site.Page)
        Assert.Equal(99, Status(1, 1))
        Assert.Equal("-", page.Text("lbDocumentStatus"))

        ' The draft from transfer 2 takes the next id in shop 1, which is 2, because draft 1 still
        ' exists as cancelled.
        site.Get(Site.Page & CreateFromTransfer1.Replace("DocumentID=1&DocumentShopID=2", "DocumentID=2&DocumentShopID=2"))
        Site.InsertDocument(1, Today, True)
        ' Opening document 5 with OldDocumentID and OldDocumentShopID set must cancel that old
        ' draft, (2, 1).
        site.Get(Site.Page & "&Action=1&DocumentID=5&DocumentShopID=1&OldDocumentID=2&OldDocumentShopID=1")
        Assert.Equal(99, Status(2, 1))
    End Sub
End Class
