Namespace POSInventoryPOROModule

    ''' <summary>
    ''' The header, lines and totals of a document, filled by LoadDocumentDetail; its strings start
    ''' empty rather than Nothing.
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeID As Integer
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        Public DocumentDate As Date
        ''' <summary>
        ''' One of the module's status codes: 0, 1, 2, 3, 4 or 99.
        ''' </summary>
        Public DocumentStatus As Integer
        Public DocumentFromInventoryID As Integer
        Public DocumentToInventoryID As Integer
        ''' <summary>
        ''' Together with DocumentRefShopID, this identifies the transfer document that this one
        ''' receives.
        ''' </summary>
        Public DocumentRefID As Integer
        Public DocumentRefShopID As Integer
        Public DocumentRefNumber As String = ""
        Public DocumentRefStatus As Integer
        Public DocumentNote As String = ""
        ' Approved receive documents of the same transfer
        Public CountNoForCompare As Integer
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        Public DocDetailList As New List(Of DocDetail_Data)
        Public DocSummary As New DocSummary_Data
    End Class

    ''' <summary>
    ''' Amount, price, discounts and VAT type come from the database. MaterialDiscount,
    ''' MaterialNetPrice and MaterialVAT are not read back but worked out by CalculateLine.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        ' Small units in the line's unit
        Public UnitSmallAmount As Decimal
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public DiscountAmount As Decimal
        ''' <summary>
        ''' When positive, this replaces DiscountAmount in CalculateLine.
        ''' </summary>
        Public DiscountPercent As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialNetPrice As Decimal
        Public MaterialVAT As Decimal
        ''' <summary>
        ''' 1 means VAT included in the price, 2 means VAT added on top, and any other value means
        ''' no VAT.
        ''' </summary>
        Public MaterialVATType As Integer
        ''' <summary>
        ''' These hold the transfer line's computed net price and VAT, copied when the line is
        ''' created from a transfer.
        ''' </summary>
        Public ReferenceNetPrice As Decimal
        Public ReferenceProductTax As Decimal
        Public RequestSmallAmount As Decimal
        ' The transfer line this line receives
        Public RefDocDetailID As Integer
    End Class

    ''' <summary>
    ''' The sums over a document's lines, rebuilt from zero on every LoadDocumentDetail.
    ''' </summary>
    Public Class DocSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
        Public GrandTotal As Decimal
    End Class

    Public Class DocumentWithCompareMaterial_Data
        Public MainDocument As New Document_Data
        ' One item a line of MainDocument, in the same order
        Public CompareWithMaterialList As New List(Of CompareMaterial_Data)
    End Class

    ' Amounts in small units
    Public Class CompareMaterial_Data
        ''' <summary>
        ''' This is the transfer line's amount; OriginalDisplayAmount is the same amount in this
        ''' line's unit, and TransferSmallAmount is what is still open after other approved
        ''' receipts.
        ''' </summary>
        Public OriginalSmallAmount As Decimal
        Public OriginalDisplayAmount As Decimal
        Public TransferSmallAmount As Decimal
        Public RequestSmallAmount As Decimal
        Public MainMaterialData As New CompareMaterialUnit_Data
    End Class

    Public Class CompareMaterialUnit_Data
        ' 1 / small units in the line's unit
        Public UnitRatio As Decimal
        Public UnitSmallAmount As Decimal
    End Class

    ''' <summary>
    ''' When the document type is not found, the defaults stay.
    ''' </summary>
    Public Class DocumentTypeProperty_Data
        Public IsUseCompareForm As Boolean
        Public CanReceiveAmountUpToPercent As Decimal
        Public NewDocumentOnlyFromTemplate As Boolean
        Public CanEditDocDetailOnlyAmount As Integer
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        ''' <summary>
        ''' Set to 1 when the material is found by its code.
        ''' </summary>
        Public AddAmount As Decimal
        Public MaterialTaxType As Integer
    End Class

    Public Class MaterialUnitForDocDetail_Data
        ''' <summary>
        ''' Holds each unit of the material, smallest first, not only the larger ones.
        ''' </summary>
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

End Namespace
