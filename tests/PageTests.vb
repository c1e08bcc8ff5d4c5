' Opening the page: the guard, the empty state, a document in both forms, the popups
Public Class PageTests
    ''' <summary>
    ''' A signed-in site per test; the guard test uses its own unsigned Site where it needs one.
    ''' </summary>
    Private site As Site = Site.SignedIn()

    Public Sub New()
        ' Each test starts with the compare form on; tests that need the normal form reset to
        ' False themselves.
        Site.Reset(True)
    End Sub

    <Fact>
    Public Sub GuardSendsToLogoutWhenNotSignedInOrWithoutStaff()
        ' A new Site has an empty cookie container, so it is not signed in and the guard redirects
        ' it to the sign-out page.
        Dim anonymous = New Site().Get(Site.Page)
        Assert.Equal(302, anonymous.Status)
        Assert.EndsWith("/logout.aspx", anonymous.Location)

        ' Even when signed in, an address without StaffID is sent to the sign-out page.
        Dim noStaff = site.Get(Site.Page.Replace("&StaffID=1", ""))
        Assert.Equal(302, noStaff.Status)
        Assert.EndsWith("/logout.aspx", noStaff.Location)
    End Sub

    <Fact>
    Public Sub EmptyStateOpensTheTransferSearch()
        Dim page = site.Get(Site.Page)
        Assert.Equal("-", page.Text("lbDocumentStatus"))
        ' With no document, the page writes a script opening the transfer search with Action=7 and
        ' DocumentID=0.
        Assert.Contains("window.open('SearchTranferOrRequestDocument.aspx?Action=7&RequestFormID=ReceiveFromTransferWithCostDocument&DocumentID=0", page.Html)
        Assert.Equal("Status", page.Text("lb1"))
    End Sub

    <Fact>
    Public Sub SavedDocumentShowsInTheNormalForm()
        ' The normal form needs the compare flag off before the page is read, since the
        ' constructor switched it on.
        Site.Reset(False)
        Dim page = site.Get(Site.InsertDocument(1, Today, True).Replace("&DocumentID", "&Action=1&DocumentID"))
        Assert.Equal("Saved", page.Text("lbDocumentStatus"))
        Assert.Equal("RO000005", page.Text("lbDocumentNumber"))
        Assert.Equal("INV02", page.Value("txtFromInv"))
        Assert.Equal("first note", page.Value("txtNote"))
        ' 2 boxes × 110 = 220, less the 10 discount that InsertDocument puts on each line, is 210;
        ' 210 × 1.07 = 224.70.
        Assert.Contains(">M001</a></td> <td style=""text-align:left;"">Sugar</td><td style=""text-align:center;"">2.00</td><td style=""text-align:left;"">Box</td><td style=""text-align:right;"">110.00</td><td style=""text-align:right;"">10.00</td><td style=""text-align:center;"">V</td><td style=""text-align:right;"">224.70</td>", page.Html)
        ' Subtotal 220 + 200 = 420, discount 10 + 10 = 20, net 400. VAT 27.13 is 14.70 on sugar
        ' plus 190 × 7 / 107 ≈ 12.43 held inside rice's 190, and 224.70 + 190 = 414.70.
        Assert.Equal("420.00", page.Text("lbSubTotal"))
        Assert.Equal("20.00", page.Text("lbDiscount"))
        Assert.Equal("400.00", page.Text("lbNetPrice"))
        Assert.Equal("27.13", page.Text("lbTotalVAT"))
        Assert.Equal("414.70", page.Text("lbGrandTotal"))
        Assert.Contains("Created by: </span><span>Anna  Manager</span>", page.Html)
        Assert.Contains("Updated by: </span><span>Ben  Clerk</span>", page.Html)
        ' In the normal form the request column header is hidden.
        Assert.Contains("id=""thRequestAmount"" style=""display:none;""", page.Html)
    End Sub

    <Fact>
    Public Sub SavedDocumentShowsInTheCompareForm()
        Dim page = site.Get(Site.InsertDocument(1, Today, True).Replace("&DocumentID", "&Action=1&DocumentID"))
        ' request 24 pieces = 2 boxes; transferred 2 boxes; received 2 boxes; transfer total 220.00, received total 224.70
        Assert.Contains("Sugar</td> <td style=""text-align:center;"">2.00</td> <td style=""text-align:center;"">2.00</td><td style=""text-align:center;"">2.00<input name=""hdf_m_0""", page.Html)
        ' 220.00 is the ReferenceNetPrice InsertDocument copies (2 × 110); 224.70 is the received
        ' line total.
        Assert.Contains("<td style=""text-align:right;"">220.00</td><td style=""text-align:right;"">224.70</td>", page.Html)
        Assert.Contains("checkbl.gif", page.Html)
        Assert.DoesNotContain("id=""thRequestAmount"" style=""display:none;""", page.Html)
        Assert.Equal("414.70", page.Text("lbGrandTotal"))

        ' a partly received transfer adds the received column, on the rows below the edited line too
        Site.Execute("UPDATE document SET DocumentStatus = 3 WHERE DocumentID = 1 AND ShopID = 2")
        Dim sugar = Site.Execute("SELECT MIN(DocDetailID) FROM docdetail WHERE DocumentID = 5 AND ShopID = 1")
        page = site.Get(Site.Page & "&Action=3&ModeEdit=1&DocDetailID=" & sugar & "&DocumentID=5&DocumentShopID=1")
        Assert.Contains("Rice</td><td style=""text-align:center;"">6.00</td> <td style=""text-align:center;"">5.00</td> <td style=""text-align:center;"">0</td><td style=""text-align:center;"">5.00<input", page.Html)
    End Sub

    <Fact>
    Public Sub PopupButtonsOpenTheirPagesWithTheDocument()
        ' Every popup button's postback must answer with a window.open script carrying the
        ' document and staff ids in this order.
        Dim url = Site.InsertDocument(1, Today, True).Replace("&DocumentID", "&Action=2&DocumentID")
        Dim ids = "DocumentID=5&DocumentShopID=1&LangID=1&StaffID=1"
        Dim page = site.Get(url)
        Assert.Contains("window.open('SearchTranferOrRequestDocument.aspx?Action=8&RequestFormID=ReceiveFromTransferWithCostDocument&" & ids, site.PostBack(page, "btnSeachDocument", Nothing).Html)
        Assert.Contains("window.open('SearchTranferOrRequestDocument.aspx?Action=7&RequestFormID=ReceiveFromTransferWithCostDocument&" & ids, site.PostBack(page, "btnCreateDocument", Nothing).Html)
        Assert.Contains("window.open('Report/CRReportReceiveTransferWithCost.aspx?" & ids, site.PostBack(page, "btnPrint", Nothing).Html)
        ' In the compare form the print address also ends with UseCompareForm=1.
        Assert.Contains("&UseCompareForm=1'", site.PostBack(page, "btnPrint", Nothing).Html)
        Assert.Contains("window.open('DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=ReceiveFromTransferWithCostDocument&" & ids.Replace("&LangID", "&DisplayPrice=1&LangID"), site.PostBack(page, "cmdEditMultipleDocDetail", Nothing).Html)

        ' The material search button is checked in the normal form, which needs a reset and the
        ' document inserted again.
        Site.Reset(False)
        Site.InsertDocument(1, Today, True)
        page = site.Get(url)
        Assert.Contains("window.open('SearchMaterials.aspx?Action=2&RequestFormID=ReceiveFromTransferWithCostDocument&" & ids, site.PostBack(page, "btnSearchMaterial", Nothing).Html)
    End Sub

    <Fact>
    Public Sub EditMultipleIsHiddenWithoutThePermission()
        Site.InsertDocument(1, Today, True)
        ' Staff 2 with role 2 gets the edit-multiple button hidden and the approve button
        ' disabled.
        Dim page = site.Get(Site.Page.Replace("StaffID=1&StaffRoleID=1", "StaffID=2&StaffRoleID=2") & "&Action=2&DocumentID=5&DocumentShopID=1")
        Assert.Contains("id=""cmdEditMultipleDocDetail"" type=""button"" style=""display:none;""", page.Html)
        Assert.Contains("id=""btnAppove"" type=""button"" onclick=""if (! confirm(&#39;Approve this document?&#39;)) return false;__doPostBack(&#39;btnAppove&#39;,&#39;&#39;)"" disabled=""disabled""", page.Html)
    End Sub
End Class
