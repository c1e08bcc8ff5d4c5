Namespace POSInventoryPOROModule

    ' Receive documents (type 47) made from transfer documents (type 46), at cost
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' These values are stored in document.DocumentStatus, and ClsWebInventory.Documents.Status
        ''' uses the same numbers for its labels.
        ''' </summary>
        Private Const STATUS_DRAFT As Integer = 0
        Private Const STATUS_SAVED As Integer = 1
        Private Const STATUS_APPROVED As Integer = 2
        Private Const STATUS_PARTLY_RECEIVED As Integer = 3
        Private Const STATUS_FULLY_RECEIVED As Integer = 4
        Private Const STATUS_CANCELLED As Integer = 99

        ''' <summary>
        ''' Every command runs on this connection, and the class never opens or closes it. Scalar
        ''' and Execute therefore need it open before any method here is called.
        ''' </summary>
        Private objCnn As MySqlConnection
        ''' <summary>
        ''' The acting staff member: written into the Insert, Update, Approve and Cancel staff
        ''' columns and used to look up role permissions.
        ''' </summary>
        Private staffID As Integer
        ''' <summary>
        ''' The current inventory, used as the ShopID when looking up a staff member's working
        ''' document.
        ''' </summary>
        Private invID As Integer

        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
        End Sub

#Region "Database"
        ' Values are passed as @p0, @p1, ... in the order given
        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As MySqlCommand
            ' values(0) binds to @p0, values(1) to @p1 and so on, so placeholders in the SQL must
            ' follow the argument order. The same placeholder may appear more than once, as @p1
            ' and @p2 do in the inserts of NewRODocumentFromTransfer.
            Dim cmd As New MySqlCommand(sql, objCnn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            ' Column types follow the database, so callers read Object values and rely on VB's
            ' conversions when they assign them to typed fields.
            Using adapter As New MySqlDataAdapter(NewCommand(sql, values))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using cmd = NewCommand(sql, values)
                ' ExecuteScalar gives Nothing when the query returns no row, which is why callers
                ' wrap it in If(..., 0).
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Private Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using cmd = NewCommand(sql, values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
#End Region

#Region "Settings and permissions"
        Public Function GetDocumentTypePropertyData(ByVal documentTypeID As Integer) As DocumentTypeProperty_Data
            Dim result As New DocumentTypeProperty_Data
            ' When the type is missing, the defaults stay: both Booleans False and both numbers 0.
            Dim table = Query("SELECT IsUseCompareForm, CanReceiveAmountUpToPercent, NewDocumentOnlyFromTemplate, CanEditDocDetailOnlyAmount FROM documenttype WHERE DocumentTypeID = @p0", documentTypeID)
            If table.Rows.Count > 0 Then
                ' The flags are stored as integers, and only the value 1 counts as True.
                result.IsUseCompareForm = CInt(table.Rows(0)("IsUseCompareForm")) = 1
                result.CanReceiveAmountUpToPercent = table.Rows(0)("CanReceiveAmountUpToPercent")
                result.NewDocumentOnlyFromTemplate = CInt(table.Rows(0)("NewDocumentOnlyFromTemplate")) = 1
                result.CanEditDocDetailOnlyAmount = table.Rows(0)("CanEditDocDetailOnlyAmount")
            End If
            Return result
        End Function

        ' A permission of the staff's role; column is one of the role table's own names
        Private Function StaffRoleCan(ByVal column As String) As Boolean
            ' A missing staff row gives Nothing, which becomes 0 and so False. The column is
            ' joined into the SQL text because a column name cannot be bound as a parameter.
            Return CInt(If(Scalar("SELECT r." & column & " FROM staffs s JOIN staffrole r ON r.StaffRoleID = s.StaffRoleID WHERE s.StaffID = @p0", staffID), 0)) = 1
        End Function

        Public ReadOnly Property StaffCanPODocument As Boolean
            Get
                Return StaffRoleCan("CanPODocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanApproveDocument As Boolean
            Get
                Return StaffRoleCan("CanApproveDocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanCancelDocument As Boolean
            Get
                Return StaffRoleCan("CanCancelDocument")
            End Get
        End Property

        Public ReadOnly Property CanEditMultipleDocDetail As Boolean
            Get
                Return StaffRoleCan("CanEditMultipleDocDetail")
            End Get
        End Property

        Public ReadOnly Property AuthorizeWindowWhenApproveDocument As Boolean
            Get
                ' Only the first row of setting is read, and an empty setting table gives False.
                Return CInt(If(Scalar("SELECT AuthorizeWindowWhenApproveDocument FROM setting LIMIT 1"), 0)) = 1
            End Get
        End Property

        Private Function VATPercent() As Decimal
            ' The rate is a whole percent, for example 7 for 7%. An empty setting table gives 0,
            ' which makes every line's VAT zero in CalculateLine.
            Return CDec(If(Scalar("SELECT VATPercent FROM setting LIMIT 1"), 0))
        End Function

        ''' <summary>
        ''' When the inventory does not exist, shopName and invCode are left unchanged.
        ''' </summary>
        Public Sub GetInventoryCodeAndName(ByVal selInvID As Integer, ByRef shopName As String, ByRef invCode As String)
            Dim table = Query("SELECT InventoryCode, InventoryName FROM inventory WHERE InventoryID = @p0", selInvID)
            If table.Rows.Count > 0 Then
                invCode = table.Rows(0)("InventoryCode")
                shopName = table.Rows(0)("InventoryName")
            End If
        End Sub
#End Region

#Region "Prices"
        ' Fills the line's discount, net price and VAT from its amount, price, discount and VAT type
        Private Sub CalculateLine(ByVal line As DocDetail_Data, ByVal vat As Decimal)
            ' A percent discount takes priority over an amount. With Amount 2, PricePerUnit 50 and
            ' DiscountPercent 10, gross is 100, discount 10 and net 90, whatever DiscountAmount
            ' holds.
            Dim gross As Decimal = line.Amount * line.PricePerUnit
            If line.DiscountPercent > Decimal.Zero Then
                line.MaterialDiscount = gross * line.DiscountPercent / 100
            Else
                line.MaterialDiscount = line.DiscountAmount
            End If
            line.MaterialNetPrice = gross - line.MaterialDiscount
            Select Case line.MaterialVATType
                ' The net price already contains the VAT, so it is taken out as net * vat / (100 +
                ' vat); a net of 107 at 7 gives 7.
                Case 1 ' included in the price
                    line.MaterialVAT = line.MaterialNetPrice * vat / (100 + vat)
                Case 2 ' added on top
                    ' Here the VAT is charged on top of the net price: a net of 90 at 7 gives 6.3.
                    line.MaterialVAT = line.MaterialNetPrice * vat / 100
                ' Any other type, 0 included, is treated as untaxed.
                Case Else
                    line.MaterialVAT = Decimal.Zero
            End Select
        End Sub

        ' The line total as the table shows it: net + VAT where the VAT is added on top, else net
        Private Function LineTotal(ByVal line As DocDetail_Data) As Decimal
            ' With type 1, a net of 107 stays 107 because its VAT is already inside. With type 2,
            ' a net of 90 and VAT of 6.3 gives 96.3.
            If line.MaterialVATType = 2 Then
                Return line.MaterialNetPrice + line.MaterialVAT
            End If
            Return line.MaterialNetPrice
        End Function

        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal pricePerUnit As Decimal, ByVal discount As Decimal, ByVal isDiscountPercent As Boolean, ByVal vatType As Integer) As Decimal
            ' A temporary line lets a single price preview use the same arithmetic as loaded
            ' documents. The VAT rate is read from the database on every call.
            Dim line As New DocDetail_Data With {.Amount = amount, .PricePerUnit = pricePerUnit, .MaterialVATType = vatType}
            If isDiscountPercent Then
                line.DiscountPercent = discount
            Else
                line.DiscountAmount = discount
            End If
            CalculateLine(line, VATPercent())
            Return LineTotal(line)
        End Function
#End Region

#Region "Load"
        ' Loads header, lines and summary; cancels the old document when it is another draft.
        ' The flag is passed False by the page and not used.
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Moving to another document or shop cancels the previous one, but only while it is
            ' still a draft, because the WHERE requires status 0. Saved or approved old documents
            ' are left alone, and reloading the same document changes nothing.
            If oldDocumentID > 0 AndAlso (oldDocumentID <> documentID OrElse oldShopID <> shopID) Then
                Execute("UPDATE document SET DocumentStatus = @p0, CancelStaffID = @p1 WHERE DocumentID = @p2 AND ShopID = @p3 AND DocumentStatus = @p4", STATUS_CANCELLED, staffID, oldDocumentID, oldShopID, STATUS_DRAFT)
            End If

            ' RefStatus is the referenced transfer's status, or 0 when there is none.
            ' CountNoForCompare counts approved documents of the same type that refer to the same
            ' transfer, including this one once it is approved.
            Dim header = Query("SELECT d.*, t.DocumentTypeName, IFNULL(r.DocumentStatus, 0) AS RefStatus, " &
                "(SELECT COUNT(*) FROM document c WHERE c.RefDocumentID = d.RefDocumentID AND c.RefShopID = d.RefShopID AND c.DocumentTypeID = d.DocumentTypeID AND c.DocumentStatus = @p2) AS CountNoForCompare " &
                "FROM document d JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID " &
                "LEFT JOIN document r ON r.DocumentID = d.RefDocumentID AND r.ShopID = d.RefShopID " &
                "WHERE d.DocumentID = @p0 AND d.ShopID = @p1", documentID, shopID, STATUS_APPROVED)
            If header.Rows.Count = 0 Then
                resultText = "Document not found"
                Return False
            End If

            Dim row = header.Rows(0)
            ' docData is filled in place. Its line list is cleared and its summary replaced, so
            ' lines and totals from an earlier load do not carry over.
            With docData
                .DocumentID = documentID
                .DocumentShopID = shopID
                .DocumentTypeID = row("DocumentTypeID")
                .DocumentTypeName = row("DocumentTypeName")
                .DocumentNumber = row("DocumentNumber")
                .DocumentDate = row("DocumentDate")
                .DocumentStatus = row("DocumentStatus")
                .DocumentFromInventoryID = row("FromInventoryID")
                .DocumentToInventoryID = row("ToInventoryID")
                .DocumentRefID = row("RefDocumentID")
                .DocumentRefShopID = row("RefShopID")
                .DocumentRefNumber = row("DocumentRefNumber")
                .DocumentRefStatus = row("RefStatus")
                .DocumentNote = row("DocumentNote")
                .CountNoForCompare = row("CountNoForCompare")
                .InsertStaffID = row("InsertStaffID")
                .UpdateStaffID = row("UpdateStaffID")
                .ApproveDocStaffID = row("ApproveStaffID")
                .CancelStaffID = row("CancelStaffID")
                .DocDetailList.Clear()
                .DocSummary = New DocSummary_Data
            End With

            ' The rate is read once, so every line of the document uses the same VAT percent.
            Dim vat As Decimal = VATPercent()
            Dim lines = Query("SELECT dd.*, m.MaterialCode, m.MaterialName, u.UnitName, u.UnitSmallAmount FROM docdetail dd " &
                "JOIN material m ON m.MaterialID = dd.MaterialID JOIN materialunit u ON u.UnitID = dd.UnitID " &
                "WHERE dd.DocumentID = @p0 AND dd.ShopID = @p1 ORDER BY dd.DocDetailID", documentID, shopID)
            ' Discount, net and VAT are recomputed from each line's stored amount, price,
            ' discounts and VAT type rather than read back. The results are then added to the
            ' summary, so lines totalling 96.3 and 107 give a GrandTotal of 203.3.
            For Each r As DataRow In lines.Rows
                Dim line As New DocDetail_Data With {.DocDetailID = r("DocDetailID"), .MaterialID = r("MaterialID"), .MaterialCode = r("MaterialCode"),
                    .MaterialName = r("MaterialName"), .UnitID = r("UnitID"), .UnitName = r("UnitName"), .UnitSmallAmount = r("UnitSmallAmount"),
                    .Amount = r("Amount"), .PricePerUnit = r("PricePerUnit"), .DiscountAmount = r("DiscountAmount"), .DiscountPercent = r("DiscountPercent"),
                    .MaterialVATType = r("VATType"), .ReferenceNetPrice = r("ReferenceNetPrice"), .ReferenceProductTax = r("ReferenceProductTax"),
                    .RequestSmallAmount = r("RequestSmallAmount"), .RefDocDetailID = r("RefDocDetailID")}
                CalculateLine(line, vat)
                With docData.DocSummary
                    ' SubTotal is taken before discount and NetPrice after it, while GrandTotal
                    ' adds each line as LineTotal shows it.
                    .SubTotal += line.Amount * line.PricePerUnit
                    .Discount += line.MaterialDiscount
                    .NetPrice += line.MaterialNetPrice
                    .TotalVAT += line.MaterialVAT
                    .GrandTotal += LineTotal(line)
                End With
                docData.DocDetailList.Add(line)
            Next
            Return True
        End Function

        ' Small units of a transfer line received by approved documents, other than the one given
        Private Function ReceivedSmallAmount(ByVal transferDocDetailID As Integer, ByVal exceptDocumentID As Integer, ByVal exceptShopID As Integer) As Decimal
            ' Each receive line is converted to small units through its own unit, so 2 units of 12
            ' count as 24 whatever unit the transfer line uses. The except pair lets a document
            ' leave itself out, and callers pass 0, 0 when they want no exclusion.
            Return CDec(Scalar("SELECT IFNULL(SUM(dd.Amount * u.UnitSmallAmount), 0) FROM docdetail dd JOIN materialunit u ON u.UnitID = dd.UnitID " &
                "JOIN document d ON d.DocumentID = dd.DocumentID AND d.ShopID = dd.ShopID " &
                "WHERE dd.RefDocDetailID = @p0 AND d.DocumentStatus = @p1 AND NOT (d.DocumentID = @p2 AND d.ShopID = @p3)",
                transferDocDetailID, STATUS_APPROVED, exceptDocumentID, exceptShopID))
        End Function

        ' The document with, for each line, the amounts of the transfer line it receives
        Public Function CompareDocument_LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, ByRef compareData As DocumentWithCompareMaterial_Data, ByRef resultText As String) As Boolean
            ' This loads the same way as LoadDocumentDetail, including cancelling an old draft. On
            ' failure the compare list is left untouched.
            If Not LoadDocumentDetail(documentID, shopID, flag, oldDocumentID, oldShopID, compareData.MainDocument, resultText) Then
                Return False
            End If
            ' The list is refilled with one item per line in DocDetailList order, which keeps the
            ' two lists paired by index.
            compareData.CompareWithMaterialList.Clear()
            For Each line In compareData.MainDocument.DocDetailList
                Dim item As New CompareMaterial_Data
                Dim transfer = Query("SELECT dd.Amount * u.UnitSmallAmount AS SmallAmount, dd.RequestSmallAmount FROM docdetail dd " &
                    "JOIN materialunit u ON u.UnitID = dd.UnitID WHERE dd.DocDetailID = @p0", line.RefDocDetailID)
                ' When no transfer line matches, the original and requested amounts stay 0.
                If transfer.Rows.Count > 0 Then
                    item.OriginalSmallAmount = transfer.Rows(0)("SmallAmount")
                    item.RequestSmallAmount = transfer.Rows(0)("RequestSmallAmount")
                End If
                ' The ratio turns small units back into the line's unit: a UnitSmallAmount of 12
                ' gives 1/12, so 24 small units display as 2.
                item.MainMaterialData.UnitRatio = 1 / line.UnitSmallAmount
                item.OriginalDisplayAmount = item.OriginalSmallAmount * item.MainMaterialData.UnitRatio
                ' This is the amount still open for this document: the transfer line's small units
                ' minus what other approved documents received, so 24 minus 10 leaves 14. There is
                ' no floor here, so the result can be negative.
                item.TransferSmallAmount = item.OriginalSmallAmount - ReceivedSmallAmount(line.RefDocDetailID, documentID, shopID)
                ' On this item, UnitSmallAmount holds the open amount computed above rather than a
                ' unit size.
                item.MainMaterialData.UnitSmallAmount = item.TransferSmallAmount
                compareData.CompareWithMaterialList.Add(item)
            Next
            Return True
        End Function

        ' The staff's latest document of the type at this inventory in status 0 or 1
        Private Function FindWorkingDocument(ByVal selStaffID As Integer, ByVal documentTypeID As Integer, ByRef existDoc As Boolean, ByRef documentID As Integer, ByRef resultText As String) As Boolean
            ' When InsertDate ties, the higher DocumentID wins. existDoc tells the caller whether
            ' anything was found, apart from the Boolean result.
            Dim found = Scalar("SELECT DocumentID FROM document WHERE InsertStaffID = @p0 AND DocumentTypeID = @p1 AND ShopID = @p2 AND DocumentStatus IN (@p3, @p4) " &
                "ORDER BY InsertDate DESC, DocumentID DESC LIMIT 1", selStaffID, documentTypeID, invID, STATUS_DRAFT, STATUS_SAVED)
            existDoc = found IsNot Nothing
            If Not existDoc Then
                resultText = "No working document"
                Return False
            End If
            ' found is a database value and is converted to Integer by assignment.
            documentID = found
            Return True
        End Function

        Public Function SearchWorkingDocumentForThisStaff(ByVal selStaffID As Integer, ByVal documentTypeID As Integer, ByRef existDoc As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim documentID As Integer
            ' AndAlso skips the load when nothing is found. Passing 0 as the old document means
            ' the load cancels nothing.
            Return FindWorkingDocument(selStaffID, documentTypeID, existDoc, documentID, resultText) AndAlso LoadDocumentDetail(documentID, invID, False, 0, 0, docData, resultText)
        End Function

        Public Function CompareDocument_SearchWorkingDocumentForThisStaff(ByVal selStaffID As Integer, ByVal documentTypeID As Integer, ByRef existDoc As Boolean, ByRef compareData As DocumentWithCompareMaterial_Data, ByRef resultText As String) As Boolean
            Dim documentID As Integer
            Return FindWorkingDocument(selStaffID, documentTypeID, existDoc, documentID, resultText) AndAlso CompareDocument_LoadDocumentDetail(documentID, invID, False, 0, 0, compareData, resultText)
        End Function
#End Region

#Region "Document"
        ' A draft at invID referencing an approved or partly received transfer, with the transfer's lines
        Public Function NewRODocumentFromTransfer(ByVal documentTypeID As Integer, ByVal refDocumentID As Integer, ByVal refShopID As Integer, ByVal refDocumentStatus As Integer, ByVal selInvID As Integer, ByVal fromInvID As Integer, ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            ' Loading the transfer this way gives its lines with net and VAT already computed, and
            ' those serve as reference values below.
            Dim transfer As New Document_Data
            If Not LoadDocumentDetail(refDocumentID, refShopID, False, 0, 0, transfer, resultText) Then
                Return False
            End If
            If transfer.DocumentStatus <> STATUS_APPROVED AndAlso transfer.DocumentStatus <> STATUS_PARTLY_RECEIVED Then
                resultText = "Only an approved or partly received transfer document can be received"
                Return False
            End If

            ' IDs count per shop: the next ID is the shop's highest plus one, or 1 when it has no
            ' documents. The number is RO plus the ID padded to six digits, so 42 gives RO000042.
            Dim documentID As Integer = CInt(Scalar("SELECT IFNULL(MAX(DocumentID), 0) + 1 FROM document WHERE ShopID = @p0", selInvID))
            ' @p1, selInvID, is used both as ShopID and as ToInventoryID. The document and insert
            ' dates come from the database clock.
            Execute("INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, FromInventoryID, ToInventoryID, " &
                "RefDocumentID, RefShopID, DocumentRefNumber, InsertStaffID, InsertDate) VALUES (@p0, @p1, @p2, @p3, CURDATE(), @p4, @p5, @p1, @p6, @p7, @p8, @p9, NOW())",
                documentID, selInvID, documentTypeID, "RO" & documentID.ToString("000000"), STATUS_DRAFT, fromInvID, refDocumentID, refShopID, transfer.DocumentNumber, staffID)
            For Each line In transfer.DocDetailList
                ' This is the open amount in small units, floored at zero. A transfer line of 3
                ' units of 12, with 30 received, leaves 6, which is stored below as 6 / 12 = 0.5
                ' of the transfer unit.
                Dim toReceive As Decimal = Math.Max(Decimal.Zero, line.Amount * line.UnitSmallAmount - ReceivedSmallAmount(line.DocDetailID, 0, 0))
                ' VATType comes from the material's MaterialTaxType, while the reference columns
                ' keep the transfer line's computed net and VAT. Because rows come from INSERT ...
                ' SELECT, a material missing from the material table inserts no line.
                Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, VATType, ReferenceNetPrice, ReferenceProductTax, RequestSmallAmount, RefDocDetailID) " &
                    "SELECT @p0, @p1, @p2, @p3, @p4, @p5, MaterialTaxType, @p6, @p7, @p8, @p9 FROM material WHERE MaterialID = @p2",
                    documentID, selInvID, line.MaterialID, line.UnitID, toReceive / line.UnitSmallAmount, line.PricePerUnit, line.MaterialNetPrice, line.MaterialVAT, line.RequestSmallAmount, line.DocDetailID)
            Next
            ' Reloading fills docData from the stored rows, so it includes the new lines' IDs and
            ' computed totals.
            Return LoadDocumentDetail(documentID, selInvID, False, 0, 0, docData, resultText)
        End Function

        Private Function IsDocumentStatus(ByVal docData As Document_Data, ByVal ParamArray statuses() As Integer) As Boolean
            ' The check reads the in-memory status, not the database row, so docData must be
            ' current.
            Return statuses.Contains(docData.DocumentStatus)
        End Function

        Public Function SaveROFromTransferDocumentDataIntoDB(ByVal docData As Document_Data, ByVal documentDate As Date, ByVal note As String, ByVal refNumber As String, ByRef resultText As String) As Boolean
            ' Saving turns a draft into a saved document, and saving an already saved one only
            ' updates its header fields.
            If Not IsDocumentStatus(docData, STATUS_DRAFT, STATUS_SAVED) Then
                resultText = "The document can not be saved in this status"
                Return False
            End If
            Execute("UPDATE document SET DocumentDate = @p0, DocumentNote = @p1, DocumentRefNumber = @p2, UpdateStaffID = @p3, DocumentStatus = @p4 WHERE DocumentID = @p5 AND ShopID = @p6",
                documentDate, note, refNumber, staffID, STATUS_SAVED, docData.DocumentID, docData.DocumentShopID)
            ' The in-memory copy is kept in step with the row, so later status checks on docData
            ' see the new state.
            docData.DocumentDate = documentDate
            docData.DocumentNote = note
            docData.DocumentRefNumber = refNumber
            docData.UpdateStaffID = staffID
            docData.DocumentStatus = STATUS_SAVED
            Return True
        End Function

        Public Function CancelDocument(ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            If Not IsDocumentStatus(docData, STATUS_DRAFT, STATUS_SAVED) Then
                resultText = "The document can not be cancelled in this status"
                Return False
            End If
            ' Unlike the old-draft cancel in LoadDocumentDetail, this also cancels documents that
            ' are already saved.
            Execute("UPDATE document SET DocumentStatus = @p0, CancelStaffID = @p1 WHERE DocumentID = @p2 AND ShopID = @p3", STATUS_CANCELLED, staffID, docData.DocumentID, docData.DocumentShopID)
            docData.DocumentStatus = STATUS_CANCELLED
            docData.CancelStaffID = staffID
            Return True
        End Function

        ' A date after today is refused; a date before the transfer's is moved to the transfer's date
        Public Function Document_CheckValidDateForApproveDocument(ByVal docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
            ' Only the date part is compared, so any time during today passes.
            If docData.DocumentDate.Date > Today Then
                resultText = "The document date is after today"
                Return False
            End If
            newDocumentDate = docData.DocumentDate
            Dim transferDate = Scalar("SELECT DocumentDate FROM document WHERE DocumentID = @p0 AND ShopID = @p1", docData.DocumentRefID, docData.DocumentRefShopID)
            ' When no transfer row is found, the date is left as it is.
            If transferDate IsNot Nothing AndAlso CDate(transferDate) > newDocumentDate Then
                newDocumentDate = transferDate
            End If
            Return True
        End Function

        ' Approves the document; the transfer becomes fully received when each of its lines is, else partly received
        Public Function ApproveROFromTransferDocumentData(ByVal docData As Document_Data, ByVal documentDate As Date, ByRef resultText As String) As Boolean
            ' Drafts must be saved first, and approved or cancelled documents are refused.
            If Not IsDocumentStatus(docData, STATUS_SAVED) Then
                resultText = "Only a saved document can be approved"
                Return False
            End If
            ' The date stored is the caller's documentDate, which may differ from docData's, so
            ' docData is updated to match afterwards.
            Execute("UPDATE document SET DocumentStatus = @p0, ApproveStaffID = @p1, DocumentDate = @p2 WHERE DocumentID = @p3 AND ShopID = @p4",
                STATUS_APPROVED, staffID, documentDate, docData.DocumentID, docData.DocumentShopID)
            docData.DocumentStatus = STATUS_APPROVED
            docData.ApproveDocStaffID = staffID
            docData.DocumentDate = documentDate

            Dim transfer As New Document_Data
            ' If the transfer cannot be loaded, its status is left as it is and True is still
            ' returned, although resultText may already hold the load's message.
            If docData.DocumentRefID > 0 AndAlso LoadDocumentDetail(docData.DocumentRefID, docData.DocumentRefShopID, False, 0, 0, transfer, resultText) Then
                Dim transferStatus As Integer = STATUS_FULLY_RECEIVED
                For Each line In transfer.DocDetailList
                    ' This document's receipt counts too, because the update above ran first. One
                    ' line still short is enough for partly received, and a transfer with no lines
                    ' becomes fully received.
                    If ReceivedSmallAmount(line.DocDetailID, 0, 0) < line.Amount * line.UnitSmallAmount Then
                        transferStatus = STATUS_PARTLY_RECEIVED
                    End If
                Next
                Execute("UPDATE document SET DocumentStatus = @p0 WHERE DocumentID = @p1 AND ShopID = @p2", transferStatus, transfer.DocumentID, transfer.DocumentShopID)
            End If
            Return True
        End Function
#End Region

#Region "Lines"
        Private Function CanChangeLines(ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            ' Only saved documents accept line changes; drafts, approved and cancelled documents
            ' are refused.
            If IsDocumentStatus(docData, STATUS_SAVED) Then
                Return True
            End If
            resultText = "Lines can be changed on a saved document only"
            Return False
        End Function

        Public Function AddDocDetailForRODocument(ByVal docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            If Not CanChangeLines(docData, resultText) Then
                Return False
            End If
            ' docData.DocDetailList is not updated here, so a reload is needed to see the new line
            ' and totals.
            Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, VATType) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                docData.DocumentID, docData.DocumentShopID, materialID, unitID, amount, pricePerUnit, discountAmount, discountPercent, vatType)
            Return True
        End Function

        ' Updates the line at indexList in DocDetailList
        Public Function UpdateDocDetailForRODocument(ByVal docData As Document_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            If Not CanChangeLines(docData, resultText) Then
                Return False
            End If
            Execute("UPDATE docdetail SET MaterialID = @p0, UnitID = @p1, Amount = @p2, PricePerUnit = @p3, DiscountAmount = @p4, DiscountPercent = @p5, VATType = @p6 WHERE DocDetailID = @p7",
                materialID, unitID, amount, pricePerUnit, discountAmount, discountPercent, vatType, docData.DocDetailList(indexList).DocDetailID)
            Return True
        End Function

        Public Function DeleteDocDetail(ByVal docDetailIDs() As Integer, ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            If Not CanChangeLines(docData, resultText) Then
                Return False
            End If
            For Each docDetailID In docDetailIDs
                ' The document and shop conditions skip IDs that belong to other documents. An
                ' empty array deletes nothing and still returns True.
                Execute("DELETE FROM docdetail WHERE DocDetailID = @p0 AND DocumentID = @p1 AND ShopID = @p2", docDetailID, docData.DocumentID, docData.DocumentShopID)
            Next
            Return True
        End Function

        Public Function Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As Document_Data, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            ' Every material with this code is appended to the caller's list, with AddAmount
            ' starting at 1.
            For Each r As DataRow In Query("SELECT MaterialID, MaterialName, MaterialTaxType FROM material WHERE MaterialCode = @p0", materialCode).Rows
                materialList.Add(New ListMaterialDetail_Data With {.MaterialID = r("MaterialID"), .MaterialName = r("MaterialName"), .AddAmount = 1, .MaterialTaxType = r("MaterialTaxType")})
            Next
            ' The whole list is counted, so a list that already held items returns True even when
            ' the code matched nothing.
            If materialList.Count = 0 Then
                resultText = "No Data"
                Return False
            End If
            Return True
        End Function

        ' The material's units, smallest first. The flag is passed False by the page and not used.
        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal flag As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim result As New List(Of MaterialUnitForDocDetail_Data)
            ' Units come smallest first. UnitLargeID and UnitLargeName hold each unit's own ID and
            ' name, whatever its size.
            For Each r As DataRow In Query("SELECT UnitID, UnitName, DefaultPrice, IsDefault FROM materialunit WHERE MaterialID = @p0 ORDER BY UnitSmallAmount", materialID).Rows
                result.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = r("UnitID"), .UnitLargeName = r("UnitName"), .DefaultPrice = r("DefaultPrice"), .IsDefault = CInt(r("IsDefault")) = 1})
            Next
            Return result
        End Function
#End Region

    End Class

End Namespace
