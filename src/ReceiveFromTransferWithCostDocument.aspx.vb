Imports System.Data
Imports System.Configuration
Imports POSInventoryPOROModule

Public Class Inventory_ReceiveFromTransferWithCostDocument
    Inherits System.Web.UI.Page

    Protected WithEvents menu As UserControl_Menu
    Protected WithEvents lt As System.Web.UI.WebControls.Label
    Protected WithEvents btnCreateDocument As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSeachDocument As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnTemplate As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnAppove As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelDocment As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPreview As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPrint As System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' Holds the ID of the document on screen. LoadNewDocument, CreateNewDocument and
    ''' CheckForWorkingDocument write it. The redirects, popup URLs and edit links built by
    ''' DisableButton and ShowReport read it, so it has to be written before those methods run.
    ''' </summary>
    Protected WithEvents hdfDocumentID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Shop part of the document key. It is always written together with hdfDocumentID, and every
    ''' redirect and popup URL passes the pair as DocumentID and DocumentShopID.
    ''' </summary>
    Protected WithEvents hdfDocumentShopID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Position (0-based) in DocDetailList of the row being edited, not its DocDetailID.
    ''' ShowReport_NormalDocument and ShowReport_CompareDocument write it when they match the
    ''' selected row. btnSaveMaterial passes it to UpdateMaterialInDocDetial as indexList.
    ''' </summary>
    Protected WithEvents hdfIndexList As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Exposes the authorize-window setting (1 or 0) to the rendered page. The server-side logic in
    ''' DisableButton uses the field propertyAuthoizeWindows instead.
    ''' </summary>
    Protected WithEvents hdfAuthoizeWindows As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbDocumentName As System.Web.UI.WebControls.Label
    Protected WithEvents lb1 As System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentNumber As System.Web.UI.WebControls.Label
    Protected WithEvents lb5 As System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentRef As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtFromInv As System.Web.UI.WebControls.TextBox
    Protected WithEvents lb7 As System.Web.UI.WebControls.Label
    Protected WithEvents txtInvoice As System.Web.UI.WebControls.TextBox
    Protected WithEvents lb3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtInv As System.Web.UI.WebControls.TextBox
    Protected WithEvents lb6 As System.Web.UI.WebControls.Label
    Protected WithEvents txtNote As System.Web.UI.WebControls.TextBox
    Protected WithEvents lb4 As System.Web.UI.WebControls.Label
    Protected WithEvents RdoDocs_DdlDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdEditMultipleDocDetail As System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' Container for the select-all checkbox that DisplayDocumentHeaderAndSummary writes as raw
    ''' HTML.
    ''' </summary>
    Protected WithEvents chk As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lh1 As System.Web.UI.WebControls.Label
    Protected WithEvents lh2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblRequestAmount As System.Web.UI.WebControls.Label
    Protected WithEvents thRequestAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblTransferOriginalAmount As System.Web.UI.WebControls.Label
    Protected WithEvents thTransferOriginalAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblTransferAmount As System.Web.UI.WebControls.Label
    Protected WithEvents thTransferAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lh5 As System.Web.UI.WebControls.Label
    Protected WithEvents lh4 As System.Web.UI.WebControls.Label
    Protected WithEvents lh6 As System.Web.UI.WebControls.Label
    Protected WithEvents lh7 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTransferTotalPrice As System.Web.UI.WebControls.Label
    Protected WithEvents thTransferTotalPrice As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lh8 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Receives the HTML table rows that come before the row being edited. When no row is selected,
    ''' it receives all rows.
    ''' </summary>
    Protected WithEvents tr1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelMaterial As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents txtCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearchMaterial As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents lbMaterialName As System.Web.UI.WebControls.Label
    Protected WithEvents lbRequestAmount As System.Web.UI.WebControls.Label
    Protected WithEvents tdRequestAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblOriginalTransferAmount As System.Web.UI.WebControls.Label
    Protected WithEvents tdTransferOriginalAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTransferAmount As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Transfer quantity of the row being edited in the compare form. btnSaveMaterial multiplies it
    ''' by (100 + CanReceiveAmountUpToPercent) / 100 to get the largest quantity it will accept.
    ''' </summary>
    Protected WithEvents hdfCompareTransferAmount As System.Web.UI.WebControls.HiddenField
    Protected WithEvents tdTransferAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlUnit As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPricePerUnit As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDiscount As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlDiscount As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlVAT As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotalTransfer As System.Web.UI.WebControls.Label
    Protected WithEvents tdTotalTransfer As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotal As System.Web.UI.WebControls.Label
    Protected WithEvents btnSaveMaterial As System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' The next three hidden fields are written only at the end of UnitName. They carry the
    ''' material, the chosen unit and the edited line (-1 or 0 when none) into the postback of
    ''' btnSaveMaterial and ddlUnit_SelectedIndexChanged.
    ''' </summary>
    Protected WithEvents hdfMaterialID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfMaterialUnitID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocDetailID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Inline edit row. It is hidden whenever the document status is not 1. In the compare form it
    ''' is shown only while an existing line is selected, so new lines cannot be typed there.
    ''' </summary>
    Protected WithEvents trEdit As System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Receives the HTML table rows that come after the row being edited. It stays empty when no
    ''' row is selected.
    ''' </summary>
    Protected WithEvents tr2 As System.Web.UI.WebControls.Label
    Protected WithEvents lf1 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentSubTotal As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbSubTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lf2 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentDiscount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbDiscount As System.Web.UI.WebControls.Label
    Protected WithEvents lf3 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentNetPrice As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbNetPrice As System.Web.UI.WebControls.Label
    Protected WithEvents lf4 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentTotalVAT As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotalVAT As System.Web.UI.WebControls.Label
    Protected WithEvents lf5 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentGrandTotal As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbGrandTotal As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Receives the tfoot HTML that DisplayDocumentHeaderAndSummary builds, with the created,
    ''' updated, approved and cancelled staff names.
    ''' </summary>
    Protected WithEvents ft As System.Web.UI.WebControls.Label
    Protected WithEvents responseText As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As System.Web.UI.WebControls.Label
    Protected WithEvents hfd_action_button As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Footer1 As UserControl_Footer
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Database helper. Page_Load also uses it to open the MySQL connection that replaces objCnn
    ''' below.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Replaced in Page_Load by the connection from EstablishConnection, and closed in Page_Unload.
    ''' Every inventory, staff and language lookup on this page runs over it.
    ''' </summary>
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    ''' <summary>
    ''' Document data used when the document type does not use the compare form. It is rebuilt on
    ''' every request, so each handler fills it again through LoadNewDocument before using it.
    ''' </summary>
    Dim docROData As Document_Data
    ''' <summary>
    ''' Compare-form counterpart of docROData. Its MainDocument is the document itself.
    ''' CompareWithMaterialList is read by the same index k as MainDocument.DocDetailList.
    ''' </summary>
    Dim docROCompareData As DocumentWithCompareMaterial_Data
    ''' <summary>
    ''' Settings of the document type, loaded in InitialDocumentFormFromDocumentTypeProperty. Almost
    ''' every method reads IsUseCompareForm from it to choose between docROData and
    ''' docROCompareData, so it has to be loaded before anything else in Page_Load.
    ''' </summary>
    Dim docTypeProperty As DocumentTypeProperty_Data
    Dim xUtilsFunc As New POSMySQL.POSControl.UtilityFunction
    Dim formatObject As New POSMySQL.POSControl.FormatClass
    ''' <summary>
    ''' A decimal zero kept only so it can be formatted with the quantity and currency formats when
    ''' fields are cleared.
    ''' </summary>
    Dim Zero As Decimal = 0
    ''' <summary>
    ''' Back-end module that loads, saves, approves and cancels documents and computes line totals.
    ''' It is created in Page_Load with the staff, inventory and language taken from the query
    ''' string.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Fixed en-US culture used for every ToString of quantities and prices, so numbers render with
    ''' a period as the decimal separator whatever the server culture is.
    ''' </summary>
    Dim InvC As System.Globalization.CultureInfo
    ''' <summary>
    ''' InvId, langID, staffID and staffRoleID start with defaults. Page_Load overwrites them from
    ''' the query string before any other method reads them.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    Dim langID As Integer = 1
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    ''' <summary>
    ''' Year range passed to DropDownListDate.Year. Page_Init reads it from the app settings.
    ''' </summary>
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer
    ''' <summary>
    ''' Reused for each language group that SetLanguage loads. Entries are read by index, so the
    ''' order in the resource file decides which text lands on which control.
    ''' </summary>
    Dim ListLangData As New List(Of pRoMiSeLanguage.Language_Data)
    ''' <summary>
    ''' Query-string tail appended to every URL this page builds, so the next request gets the same
    ''' language, staff, role, document types and inventory.
    ''' </summary>
    Dim pms_url As String = ""
    ''' <summary>
    ''' Confirmation and alert texts that SetLanguage fills from language group 5. DisableButton
    ''' puts them into the onclick confirm scripts.
    ''' </summary>
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckMaterial As String = ""
    ''' <summary>
    ''' Alert text shown when a received quantity is over the allowed percentage of the transfer.
    ''' SetLanguage builds it from two language texts around the percentage.
    ''' </summary>
    Dim msgReceiveUpToAmount As String = ""
    ''' <summary>
    ''' Defaults only. Page_Load redirects to logout unless the query string supplies numeric values
    ''' for both DocumentTypeID and TranferDocumentTypeID.
    ''' </summary>
    Dim DocumentTypeID As Integer = 47
    Dim TranferDocumentTypeID As Integer = 46
    ''' <summary>
    ''' 1 when approve and cancel go through a password pop-up, otherwise 0. It is set in
    ''' InitialDocumentFormFromDocumentTypeProperty, which runs before DisableButton reads it.
    ''' </summary>
    Dim propertyAuthoizeWindows As Integer = 0
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' A missing or non-numeric setting falls back to 5. For example, an absent
        ' StartYearInCombo gives 5, while "3" gives 3.
        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = ConfigurationManager.AppSettings("StartYearInCombo")
        Else
            startYearInCombo = 5
        End If

        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = ConfigurationManager.AppSettings("EndYearInCombo")
        Else
            endYearInCombo = 5
        End If
    End Sub
    ''' <summary>
    ''' Every request rebuilds the page state from scratch. It validates the query string, opens the
    ''' connection, loads the document-type settings and labels, and then, on first display only,
    ''' dispatches on the Action parameter to show, reload, edit or create a document. Postbacks
    ''' leave the dispatch to the control event handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.User.Identity.IsAuthenticated Then
            'Set Anti double click
            ClsWebInventory.Documents.ClickOnceButton(Me.Page, btnSaveMaterial)

            ' The connection must be open before the inventory module, the language lookup and
            ' FormatParam below use objCnn.
            objCnn = objDB.EstablishConnection

            ' Uses And, not AndAlso, so IsNumeric is evaluated even when the value is missing.
            ' IsNumeric returns False for Nothing, so a missing value redirects instead of
            ' failing. Each of the five checks below follows the same pattern.
            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = Request.QueryString("LangID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = Request.QueryString("StaffID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = Request.QueryString("StaffRoleID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("DocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = Request.QueryString("DocumentTypeID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("TranferDocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then
                TranferDocumentTypeID = Request.QueryString("TranferDocumentTypeID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' Example: LangID 1, StaffID 5, StaffRoleID 2, DocumentTypeID 47,
            ' TranferDocumentTypeID 46 and InvenID 3 give
            ' "&LangID=1&StaffID=5&StaffRoleID=2&DocumentTypeID=47&TranferDocumentTypeID=46&InvenID=3".
            ' InvenID is copied from the query string unchecked.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            Dim ErrorText As String = ""
            Dim n_Shops As New List(Of ClsWebInventory.Shop_Data)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, n_Shops, ErrorText)

            ' InvenID is not validated above. It becomes the inventory for the back-end module
            ' created next.
            InvId = CInt(Request.QueryString("InvenID"))
            ' Fresh empty objects each request. Until LoadNewDocument or CheckForWorkingDocument
            ' fills them, their lists are empty and their fields hold defaults.
            docROData = New Document_Data
            docROCompareData = New DocumentWithCompareMaterial_Data
            '-- Set InvenID From QueryString to POSInventoryPOROModule
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            '-- Check Initial Document Form From DocumentType Property
            InitialDocumentFormFromDocumentTypeProperty()

            ' Must come after InitialDocumentFormFromDocumentTypeProperty, because SetLanguage
            ' reads docTypeProperty.IsUseCompareForm to choose the quantity column captions.
            SetLanguage()
            '--- Launguage format ---
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            ' Set here, before any ShowReport call formats numbers with it.
            InvC = New System.Globalization.CultureInfo("en-US")

            ' Postbacks do nothing more here. The handlers for the control that posted back reload
            ' the document themselves.
            If Page.IsPostBack Then
            Else
                '-- Show RdoDay,Month,Year
                ShowYear(0)
                ' ShowYear(0) fills the full year list so the current year can be selected.
                ' DisplayDocumentHeaderAndSummary later narrows the list to the document's own
                ' date once a saved document is shown.
                RdoDocs_DdlYear.SelectedValue = Now.Year

                ShowMonth(0)
                RdoDocs_DdlMonth.SelectedValue = Now.Month

                ShowDay(0)
                RdoDocs_DdlDay.SelectedValue = Now.Day

                '-- Check Action In Qs
                If Request.QueryString("Action") IsNot Nothing Then
                    ' Action 1 shows a document, 2 shows it again after a change, 3 opens a line
                    ' for editing (only with ModeEdit) and 4 creates a document from a transfer. A
                    ' non-numeric Action shows nothing here, and other numbers fall through with
                    ' no action.
                    If IsNumeric(Request.QueryString("Action")) Then
                        '-- Show Doc On Screen
                        If Request.QueryString("Action") = 1 Then
                            '-- Load New Document (No New Document ) --
                            If CDbl(Request.QueryString("DocumentID")) > 0 Then
                                ' Shows the document only when DocumentID is positive. A failed
                                ' load or a DocumentID of 0 falls back to the staff member's
                                ' working document.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), ErrorText) Then
                                    '-- Set All Control Status And Function from Doc Status 
                                    DisableButton()
                                    '-- Show And Set Label And HiddenField To Header
                                    ShowReport(FocusControl.Initail)
                                Else
                                    ' Falls back to the staff member's working document, or an
                                    ' empty one, so the page always has something to show.
                                    CheckForWorkingDocument(staffID, ErrorText)
                                End If
                            Else
                                CheckForWorkingDocument(staffID, ErrorText)
                            End If
                        ElseIf Request.QueryString("Action") = 2 Then
                            '-- After Save New Document Set Action=2 And Load New Document With DocumentID and  Document Shop
                            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), ErrorText) Then
                                ' Action 2 is where every successful save, add, update and delete
                                ' redirects to. Focus goes to the material code box unless a line
                                ' is being edited.
                                DisableButton()
                                ShowReport(FocusControl.Initail)
                                If Request.QueryString("ModeEdit") IsNot Nothing Then
                                Else
                                    txtCode.Focus()
                                End If
                            Else
                                msgResponse.Text = ErrorText
                                CheckForWorkingDocument(staffID, ErrorText)
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then
                            '-- Edit Material In Document Detail ---
                            If Request.QueryString("ModeEdit") IsNot Nothing Then
                                '-- After Save New Document Set Action=2 And Load New Document With DocumentID and  Document Shop
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, ErrorText) Then
                                    ' OldDocumentID and OldDocumentShopID are passed as 0 here,
                                    ' unlike Action 1 and 2, which forward them from the query
                                    ' string.
                                    DisableButton()
                                    ShowReport(FocusControl.Initail)
                                Else
                                    msgResponse.Text = ErrorText
                                    CheckForWorkingDocument(staffID, ErrorText)
                                End If
                            End If
                        ElseIf Request.QueryString("Action") = 4 Then
                            '-- Action = 4 is a Create Document from Transfer Document ---
                            If CreateNewDocument(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), Request.QueryString("DocumentStatus"), Request.QueryString("InvID"), Request.QueryString("RefDocumentShopID"), ErrorText) Then
                                ' After a successful create, the page redirects to Action 2 with
                                ' the new keys that CreateNewDocument put in the hidden fields. A
                                ' browser refresh then reloads the document instead of creating
                                ' another one.
                                Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = ErrorText
                                CheckForWorkingDocument(staffID, ErrorText)
                            End If
                        End If
                    End If
                Else
                    ' With no Action at all, the page opens on the staff member's working
                    ' document.
                    CheckForWorkingDocument(staffID, ErrorText)
                End If
            End If
        Else
            ' Any request that is not authenticated goes to the logout page before any data is
            ' loaded.
            Response.Redirect("../logout.aspx")
        End If
    End Sub
#Region "Property"
    ''' <summary>
    ''' Reads the document-type settings and sets up the form from them: it hides the create button,
    ''' locks price and discount editing, shows or hides the compare columns, adjusts the summary
    ''' cell spans, and records whether approval uses a password pop-up. It must run before
    ''' SetLanguage and DisableButton, which read what it sets.
    ''' </summary>
    Private Sub InitialDocumentFormFromDocumentTypeProperty()
        ' Get Document Type Property
        docTypeProperty = objInv.GetDocumentTypePropertyData(47)

        ' If New Document Only From Template Document flag On
        ' Disable Document Create Button
        If docTypeProperty.NewDocumentOnlyFromTemplate Then
            ' When documents may only come from a template, the create button is hidden with CSS.
            ' It is not disabled, so DisableButton can still change its Disabled state.
            btnCreateDocument.Style.Add("display", "none")
        End If

        ' The flag is compared with 1. When it is 1, only quantity and unit stay editable on a
        ' line, and price and discount keep the values loaded into them.
        If docTypeProperty.CanEditDocDetailOnlyAmount = 1 Then
            txtPricePerUnit.Enabled = False
            txtDiscount.Enabled = False
            ddlDiscount.Enabled = False
        End If

        ' If Is Not Use CompareForm
        ' Hide RequestAmount, TransferAmount, Original Transfer Amount and Transfer Total columns
        If Not (docTypeProperty.IsUseCompareForm) Then
            ' Without the compare form, every request, transfer and transfer-total column is
            ' hidden in the header, the edit row and the edit labels.
            thRequestAmount.Style.Add("display", "none")
            thTransferAmount.Style.Add("display", "none")
            thTransferOriginalAmount.Style.Add("display", "none")
            thTransferTotalPrice.Style.Add("display", "none")
            ''--
            tdRequestAmount.Style.Add("display", "none")
            tdTransferAmount.Style.Add("display", "none")
            tdTransferOriginalAmount.Style.Add("display", "none")
            tdTotalTransfer.Style.Add("display", "none")
            ''--
            lblRequestAmount.Style.Add("display", "none")
            lblOriginalTransferAmount.Style.Add("display", "none")
            lblTransferAmount.Style.Add("display", "none")
            lblTotalTransfer.Style.Add("display", "none")
            '--
            tdDocumentSubTotal.ColSpan = COLSPAN_NORMALFORM
            tdDocumentDiscount.ColSpan = COLSPAN_NORMALFORM
            tdDocumentNetPrice.ColSpan = COLSPAN_NORMALFORM
            tdDocumentTotalVAT.ColSpan = COLSPAN_NORMALFORM
            tdDocumentGrandTotal.ColSpan = COLSPAN_NORMALFORM
            '--
            txtCode.Enabled = True
            btnSearchMaterial.Visible = True
        Else
            ' The compare form always shows the request and original transfer columns. The last
            ' transfer column is decided per document in ShowReport_CompareDocument, so it starts
            ' hidden here.
            thRequestAmount.Style.Add("display", "")
            thTransferOriginalAmount.Style.Add("display", "")

            tdRequestAmount.Style.Add("display", "")
            tdTransferOriginalAmount.Style.Add("display", "")

            lblRequestAmount.Style.Add("display", "")
            lblOriginalTransferAmount.Style.Add("display", "")

            ' Set TransferAmount And SubTransferAmount
            SetDisplayLastTransferAmountColumn(False)

            ' In the compare form, lines come from the transfer, so typing or searching for a new
            ' material code is switched off.
            txtCode.Enabled = False
            btnSearchMaterial.Visible = False
        End If

        ' If CanEditMultipleDocDetail(Document Template Edit Multi Doc Detail) is not granted 
        ' Hide cmdEditMultipleDocDetail Button
        If Not (objInv.CanEditMultipleDocDetail) Then
            ' Hidden with CSS when the staff member lacks the permission. DisableButton also hides
            ' it for every status other than 1.
            cmdEditMultipleDocDetail.Style.Add("display", "none")
        End If

        ' If Use AuthorizeWindowWhenApproveDocument (window pop up for input user password)
        ' hidden field propertyAuthoizeWindows equal 1 mean use Authoize Window.
        ' hidden field propertyAuthoizeWindows equal 0 mean not use Authoize Window.
        If (objInv.AuthorizeWindowWhenApproveDocument) Then
            ' Copies the module setting into the page field and then into the hidden field, so
            ' server code and the rendered page agree on 1 or 0.
            propertyAuthoizeWindows = 1
        Else
            propertyAuthoizeWindows = 0
        End If
        If propertyAuthoizeWindows = 1 Then
            hdfAuthoizeWindows.Value = 1
        Else
            hdfAuthoizeWindows.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the extra transfer column in the compare form and widens or narrows the
    ''' summary label cells to match. For example, True gives a span of 13 and False gives 12, so
    ''' the totals stay aligned with the visible columns.
    ''' </summary>
    Private Sub SetDisplayLastTransferAmountColumn(ByVal isDisplayColumn As Boolean)
        If isDisplayColumn Then
            thTransferAmount.Style.Add("display", "")
            tdTransferAmount.Style.Add("display", "")
            lblTransferAmount.Style.Add("display", "")
            tdDocumentSubTotal.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentDiscount.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentNetPrice.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentTotalVAT.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentGrandTotal.ColSpan = COLSPAN_COMPAREFORM
        Else
            thTransferAmount.Style.Add("display", "none")
            tdTransferAmount.Style.Add("display", "none")
            lblTransferAmount.Style.Add("display", "none")
            tdDocumentSubTotal.ColSpan = (COLSPAN_COMPAREFORM - 1)
            tdDocumentDiscount.ColSpan = (COLSPAN_COMPAREFORM - 1)
            tdDocumentNetPrice.ColSpan = (COLSPAN_COMPAREFORM - 1)
            tdDocumentTotalVAT.ColSpan = (COLSPAN_COMPAREFORM - 1)
            tdDocumentGrandTotal.ColSpan = (COLSPAN_COMPAREFORM - 1)
        End If
    End Sub
#End Region
#Region "Sub"
    ''' <summary>
    ''' Loads captions and messages from Language02.xml under Resources for the current language. It
    ''' reads them by position within each group: 1 is buttons, 2 is header labels, 3 is column
    ''' headers, 5 is messages, and a separate group 4 holds the footer labels. Any exception is
    ''' swallowed, so a short or missing list leaves the remaining controls with their design-time
    ''' text.
    ''' </summary>
    Sub SetLanguage()
        Try

            Dim defaultLangID As Integer = 0
            Dim langfilename As String = "" '-- Language file Name --

            langfilename = "Language02.xml"

            Dim FileName As String = Request.PhysicalApplicationPath
            FileName &= "\Resources\"
            FileName &= langfilename

            ' Each call replaces ListLangData. The indexes below refer only to the group just
            ' loaded.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10007, 1, -1, langID, FileName)
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnSaveMaterial.InnerText = ListLangData(6).Lang
            btnCancelMaterial.InnerText = ListLangData(7).Lang
            btnDelete.InnerText = ListLangData(8).Lang
            ' 23/06/2014
            cmdEditMultipleDocDetail.InnerText = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 9, "Edit Multiple Detail")
            '-- End 23/06/2014

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10007, 2, -1, langID, FileName)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            ' Uses entry 9 of the header group with a fallback text, while the neighbouring labels
            ' read fixed positions directly.
            lb3.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 9, "ถึงคลัง")
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lt.Text = ListLangData(8).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10007, 3, -1, langID, FileName)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang

            '------------- Label Text Receive Amount And Price Column Change when using UseCompareForm --------
            If docTypeProperty.IsUseCompareForm Then
                ' In the compare form, the quantity and total columns hold the received values, so
                ' they get separate captions (entries 11 and 12).
                lblAmount.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 11, "Qty(Recv)")
                lh8.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 12, "Total(Recv)")
            Else
                lblAmount.Text = ListLangData(2).Lang
                lh8.Text = ListLangData(10).Lang
            End If
            '------------------------------------------------------------------------------------------------------
            lblRequestAmount.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 4, "Qty(Request)")
            lblTransferOriginalAmount.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 5, "Qty(Transfer)")
            ' Same text as the original transfer caption with "#" appended, so the two transfer
            ' quantity columns can be told apart.
            lblTransferAmount.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 5, "Qty (Transfer)") & "#"

            lblTransferTotalPrice.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 13, "Total(Transfer)")

            lh4.Text = ListLangData(6).Lang
            lh5.Text = ListLangData(7).Lang
            lh6.Text = ListLangData(8).Lang
            lh7.Text = ListLangData(9).Lang
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10007, 5, -1, langID, FileName)

            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckMaterial = ListLangData(4).Lang

            ' The footer summary labels come from a different screen's language group, 10003
            ' instead of 10007.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10003, 4, -1, langID, FileName)
            lf1.Text = ListLangData(0).Lang
            lf2.Text = ListLangData(1).Lang
            lf3.Text = ListLangData(2).Lang
            lf4.Text = ListLangData(3).Lang
            lf5.Text = ListLangData(4).Lang


            ' Example: with CanReceiveAmountUpToPercent 10, the message is the first text, a
            ' space, "10", a space and the second text.
            msgReceiveUpToAmount = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 5, "ระบบไม่อนุญาตให้รับสินค้าเกิน") & " " & docTypeProperty.CanReceiveAmountUpToPercent & " " & ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 6, "% ของจำนวนโอน")


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both renderers build the same page parts (header, summary, row HTML and edit row). The
    ''' compare version adds request and transfer quantities read from docROCompareData.
    ''' </summary>
    Private Sub ShowReport(ByVal actionBy As FocusControl)
        If docTypeProperty.IsUseCompareForm Then
            ShowReport_CompareDocument(actionBy)
        Else
            ShowReport_NormalDocument(actionBy)
        End If
    End Sub

    Private Sub ShowReport_NormalDocument(ByVal actionBy As FocusControl)
        Dim RowNumber As Integer = 0
        Dim selDocDetailID As Integer = 0
        Dim selIndexList As Integer = 0
        Dim selHeightRow As String = ""
        Dim messageValidate As String = ""
        Dim focusWOQty As Boolean = False
        Dim strMaterialCode As String = ""
        Dim strMaterialName As String = ""
        Dim selMaterialID As Integer = 0
        Dim oldAmount As Decimal = 0
        Dim oldDiscountAmount As Decimal = 0
        Dim selMaterialVatType As Integer = 0
        Dim selUnitPrice As Decimal = 0
        Dim selUnitID As Integer = 0
        Dim NetPrice As Decimal = 0
        Dim IsDiscountPercent As Boolean = False

        ' Read from the posted value before it is reset to 1 below. An existing line's own
        ' discount type later overrides it.
        If ddlDiscount.SelectedValue = 2 Then
            IsDiscountPercent = True
        End If
        DisplayDocumentHeaderAndSummary(docROData)

        Dim sbAfterDoc As New System.Text.StringBuilder
        Dim sbAheadDoc As New System.Text.StringBuilder
        ' Delete is enabled only when the document has at least one line.
        If docROData.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        If docROData.DocDetailList.Count > 0 Then
            ' When a material was just picked in the search pop-up (selMaterial set) on first
            ' display, selDocDetailID becomes -1 so that the picked material fills the edit
            ' controls. In every other case, DocDetailID from the query string is used, but only
            ' in ModeEdit.
            If Request.QueryString("selMaterial") IsNot Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        selDocDetailID = -1
                    Case Else
                        If Request.QueryString("ModeEdit") IsNot Nothing Then
                            selDocDetailID = Request.QueryString("DocDetailID")
                        End If
                End Select
            Else
                If Request.QueryString("ModeEdit") IsNot Nothing Then
                    selDocDetailID = Request.QueryString("DocDetailID")
                End If
            End If
            ' Resets the discount type to amount. The loop below switches it to percent only when
            ' the selected line has a percentage discount.
            ddlDiscount.SelectedValue = 1
            For i = 0 To docROData.DocDetailList.Count - 1
                If selDocDetailID = docROData.DocDetailList(i).DocDetailID Then
                    focusWOQty = True
                    strMaterialCode = docROData.DocDetailList(i).MaterialCode
                    selUnitID = docROData.DocDetailList(i).UnitID
                    selMaterialVatType = docROData.DocDetailList(i).MaterialVATType
                    oldAmount = docROData.DocDetailList(i).Amount
                    selUnitPrice = docROData.DocDetailList(i).PricePerUnit
                    ' An amount discount wins when both are positive. If neither is positive,
                    ' oldDiscountAmount stays 0 with the amount type.
                    If docROData.DocDetailList(i).DiscountAmount > Decimal.Zero Then
                        oldDiscountAmount = docROData.DocDetailList(i).DiscountAmount
                        ddlDiscount.SelectedValue = 1
                    ElseIf docROData.DocDetailList(i).DiscountPercent > Decimal.Zero Then
                        oldDiscountAmount = docROData.DocDetailList(i).DiscountPercent
                        ddlDiscount.SelectedValue = 2
                        IsDiscountPercent = True
                    End If
                    NetPrice = docROData.DocDetailList(i).MaterialNetPrice

                    ' Setting selIndexList to -1 sends every later row to sbAfterDoc. It stays 0
                    ' until the selected line is found.
                    selIndexList = -1
                    hdfIndexList.Value = i
                Else
                    If selIndexList > -1 Then
                        ' RowNumber is shared by both builders, so the row1/row0 striping
                        ' continues across the gap left by the selected line.
                        If RowNumber = 0 Then
                            sbAheadDoc.Append("<tr class=""row1""" + selHeightRow + ">")
                            RowNumber = 1
                        Else
                            sbAheadDoc.Append("<tr class=""row0""" + selHeightRow + ">")
                            RowNumber = 0
                        End If
                        sbAheadDoc.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:center;"">" + "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docROData.DocDetailList(i).DocDetailID & """></td>")
                        ' Only documents with status 1 get a link on the code that reopens the
                        ' page in edit mode (Action 3) for that line.
                        If docROData.DocumentStatus = 1 Then
                            sbAheadDoc.Append("<td style=""text-align:left;""><a href=""ReceiveFromTransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            sbAheadDoc.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        sbAheadDoc.Append(" <td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialName & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:center;"">" & docROData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).UnitName & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")

                        ' VAT types 0, 1 and 2 show as N, E and V. Any other value writes no cell,
                        ' which shifts the following cells one column left.
                        Select Case docROData.DocDetailList(i).MaterialVATType
                            Case 0
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "N" & "</td>")
                            Case 1
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "E" & "</td>")
                            Case 2
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "V" & "</td>")
                        End Select

                        'Begin Update[16/Aug/2011].
                        If docROData.DocDetailList(i).MaterialVATType = 2 Then
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialVAT + docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        'End Update.

                        sbAheadDoc.Append("<td>")

                        sbAheadDoc.Append("</td>")
                        sbAheadDoc.Append("</tr>")
                    Else
                        If RowNumber = 0 Then
                            sbAfterDoc.Append("<tr class=""row1""" + selHeightRow + ">")
                            RowNumber = 1
                        Else
                            sbAfterDoc.Append("<tr class=""row0""" + selHeightRow + ">")
                            RowNumber = 0
                        End If
                        sbAfterDoc.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:center;"">" + "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docROData.DocDetailList(i).DocDetailID & """></td>")
                        If docROData.DocumentStatus = 1 Then
                            sbAfterDoc.Append("<td style=""text-align:left;""><a href=""ReceiveFromTransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            sbAfterDoc.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialCode & "</td>")
                        End If
                        sbAfterDoc.Append(" <td style=""text-align:left;"">" & docROData.DocDetailList(i).MaterialName & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:center;"">" & docROData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:left;"">" & docROData.DocDetailList(i).UnitName & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:right;"">" & docROData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")

                        Select Case docROData.DocDetailList(i).MaterialVATType
                            Case 0
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "N" & "</td>")
                            Case 1
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "E" & "</td>")
                            Case 2
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "V" & "</td>")
                        End Select

                        'Begin Update[16/Aug/2011].
                        If docROData.DocDetailList(i).MaterialVATType = 2 Then
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialVAT + docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        'End Update.

                        sbAfterDoc.Append("<td>")

                        sbAfterDoc.Append("</td>")
                        sbAfterDoc.Append("</tr>")
                    End If
                End If
            Next
        End If

        ' Lines can be added or edited only at status 1. Otherwise the edit row is hidden.
        If docROData.DocumentStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If
        '-- Without Sub Total Label ------
        tr1.Text = sbAheadDoc.ToString()
        tr2.Text = sbAfterDoc.ToString()

        ' A line was selected for editing. Its stored values are copied into the edit controls
        ' after the material is looked up again by code.
        If focusWOQty Then
            ' Search Material in MaterialDB By Code and Name from Document Detail List --
            Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(strMaterialCode, messageValidate)

            If MaterialList.Count > 0 Then
                btnSaveMaterial.Disabled = False
                ' Show Text from ObjectInDB --
                txtCode.Text = strMaterialCode
                txtAmount.Text = oldAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = MaterialList(0).MaterialName
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtDiscount.Text = oldDiscountAmount.ToString(formatObject.CurrencyFormat, InvC)

                '  Show UnitList DropDownList--
                UnitName(FocusControl.Price, selDocDetailID, MaterialList(0).MaterialID, selUnitID, Request.QueryString("DocumentShopID"))
                txtDiscount.Text = oldDiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = selMaterialVatType

                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        ' On a field-change postback, the price now in the text box is used. On
                        ' first display, the line's stored price is written back over the unit
                        ' default.
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                        ' The module computes the line total from quantity, unit price, discount
                        ' (amount or percent) and VAT type. The result goes to lbTotal.
                        NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, selMaterialVatType)
                    Case Else
                        txtPricePerUnit.Text = selUnitPrice
                        NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, selMaterialVatType)
                End Select

                lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If

            ' Moves focus to the next field after the one that triggered the refresh: amount to
            ' price, price to discount, discount to its type, type to VAT, and VAT to the save
            ' button. Unit goes to discount.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select

        Else
            ' No line is selected, but a material was picked in the search pop-up on first
            ' display. Its code comes from MaterialCode in the query string, and the fields are
            ' filled with its suggested quantity, zero discount and default unit.
            If Request.QueryString("selMaterial") IsNot Nothing And actionBy = FocusControl.Initail Then
                ' Search Material in MaterialDB By Code and Name From QueryString("MaterialCode") --
                Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), messageValidate)

                If MaterialList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    '  Show Text From MaterialDB --
                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = MaterialList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = MaterialList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ddlVAT.SelectedValue = MaterialList(0).MaterialTaxType

                    '  Show UnitList DropDownList--
                    UnitName(FocusControl.Code, selDocDetailID, MaterialList(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    If IsNumeric(txtAmount.Text) Then
                        oldAmount = txtAmount.Text
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        oldDiscountAmount = txtDiscount.Text
                    End If

                    NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, MaterialList(0).MaterialTaxType)
                    lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' An unknown code disables saving, shows "No Data" in red, and clears
                    ' quantity, discount, price, total and the unit list.
                    btnSaveMaterial.Disabled = True
                    '  Show "No Data" On Screen --
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            Else
                Select Case actionBy
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Request.QueryString("Action") IsNot Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compare-form version of the line renderer. It iterates CompareWithMaterialList and reads
    ''' MainDocument.DocDetailList by the same index k, so both lists must have the same length and
    ''' order. Each row shows the request quantity, the transfer quantity or quantities, the
    ''' received quantity, the reference total and the received total. A row whose received quantity
    ''' differs from the transfer quantity is coloured red and gets a cross icon instead of a check.
    ''' </summary>
    Private Sub ShowReport_CompareDocument(ByVal actionBy As FocusControl)
        Dim SubMaterialTotalUp As Decimal
        Dim RowNumber As Integer = 0
        Dim selDocDetailID As Integer = 0
        Dim selIndexList As Integer = 0
        Dim selHeightRow As String = ""
        Dim messageValidate As String = ""
        Dim focusWOQty As Boolean = False
        Dim strMaterialCode As String = ""
        Dim strMaterialName As String = ""
        Dim selMaterialID As Integer = 0
        Dim oldAmount As Decimal = 0
        Dim SubMaterialSmallAmount As Decimal = 0
        Dim oldDiscountAmount As Decimal = 0
        Dim selMaterialVatType As Integer = 0
        Dim selUnitPrice As Decimal = 0
        Dim selUnitID As Integer = 0
        Dim NetPrice As Decimal = 0
        Dim TransferOriginalAmount As Decimal = 0
        Dim ReferenceNetPrice As Decimal = 0
        Dim selUnitName As String = ""
        Dim selConvertRatio As Decimal = 0
        Dim IsDiscountPercent As Boolean = False
        Dim strHgTrans As String = ""

        If ddlDiscount.SelectedValue = 2 Then
            IsDiscountPercent = True
        End If
        ' The header and summary come from MainDocument, the same Document_Data the rest of the
        ' page works on in compare mode.
        DisplayDocumentHeaderAndSummary(docROCompareData.MainDocument)

        Dim sbAfterDoc As New System.Text.StringBuilder
        Dim sbAheadDoc As New System.Text.StringBuilder
        ' Check for show AmountRow use for Compare with Main Material
        strHgTrans = ""
        If docROCompareData.MainDocument.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If
        If docROCompareData.MainDocument.DocDetailList.Count > 0 Then
            If Request.QueryString("selMaterial") IsNot Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        selDocDetailID = -1
                    Case Else
                        If Request.QueryString("ModeEdit") IsNot Nothing Then
                            selDocDetailID = Request.QueryString("DocDetailID")
                        End If
                End Select
            Else
                If Request.QueryString("ModeEdit") IsNot Nothing Then
                    selDocDetailID = Request.QueryString("DocDetailID")
                End If
            End If

            ' The extra transfer column appears only when the referenced document's status is 3 or
            ' 4 and CountNoForCompare is 0 or more than 1. The row cells below follow the same
            ' test, so the header and body columns agree.
            Select Case docROCompareData.MainDocument.DocumentRefStatus
                Case 3, 4
                    If docROCompareData.MainDocument.CountNoForCompare = 0 OrElse docROCompareData.MainDocument.CountNoForCompare > 1 Then
                        SetDisplayLastTransferAmountColumn(True)
                    Else
                        SetDisplayLastTransferAmountColumn(False)
                    End If
                Case Else
                    SetDisplayLastTransferAmountColumn(False)
            End Select

            SubMaterialTotalUp = 0.0
            ddlDiscount.SelectedValue = 1
            For k = 0 To docROCompareData.CompareWithMaterialList.Count - 1
                Dim ConvertRatio As Decimal = docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio
                ' The request quantity is converted to display units by multiplying by UnitRatio.
                ' It is then formatted and parsed again, which rounds it to MaterialQtyFormat. For
                ' example, RequestSmallAmount 24 with UnitRatio 0.5 gives 12.
                Dim RequestAmount As Decimal = CDec((docROCompareData.MainDocument.DocDetailList(k).RequestSmallAmount * ConvertRatio).ToString(formatObject.MaterialQtyFormat, InvC))
                Dim CompareTransferAmount As Decimal

                ' For reference status 3 or 4, the transfer quantity is the main material's small
                ' amount times the ratio. Otherwise it is the original display amount. Both are
                ' rounded to the quantity format.
                Select Case docROCompareData.MainDocument.DocumentRefStatus
                    Case 3, 4
                        CompareTransferAmount = CDec((docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitSmallAmount * ConvertRatio).ToString(formatObject.MaterialQtyFormat, InvC))
                    Case Else
                        CompareTransferAmount = CDec((docROCompareData.CompareWithMaterialList(k).OriginalDisplayAmount).ToString(formatObject.MaterialQtyFormat, InvC))
                End Select

                If selDocDetailID = docROCompareData.MainDocument.DocDetailList(k).DocDetailID Then
                    focusWOQty = True
                    strMaterialCode = docROCompareData.MainDocument.DocDetailList(k).MaterialCode
                    selUnitID = docROCompareData.MainDocument.DocDetailList(k).UnitID
                    selMaterialVatType = docROCompareData.MainDocument.DocDetailList(k).MaterialVATType

                    ' Original minus transferred, each multiplied by the ratio and rounded through
                    ' a formatted string. VB converts the strings back to numbers for the
                    ' subtraction. For example, original 30, transferred 20 and ratio 0.5 give 15
                    ' - 10 = 5.
                    SubMaterialSmallAmount = (docROCompareData.CompareWithMaterialList(k).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docROCompareData.CompareWithMaterialList(k).TransferSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)
                    ' With the example above and a transfer quantity of 12, the original transfer
                    ' amount shown is 12 + 5 = 17.
                    TransferOriginalAmount = CompareTransferAmount + SubMaterialSmallAmount

                    ' Saved for btnSaveMaterial, which rejects a received quantity above this
                    ' value plus the allowed percentage.
                    hdfCompareTransferAmount.Value = CompareTransferAmount
                    SubMaterialTotalUp = RequestAmount
                    oldAmount = docROCompareData.MainDocument.DocDetailList(k).Amount

                    selUnitPrice = docROCompareData.MainDocument.DocDetailList(k).PricePerUnit
                    If docROCompareData.MainDocument.DocDetailList(k).DiscountAmount > Decimal.Zero Then
                        oldDiscountAmount = docROCompareData.MainDocument.DocDetailList(k).DiscountAmount
                        ddlDiscount.SelectedValue = 1
                    ElseIf docROCompareData.MainDocument.DocDetailList(k).DiscountPercent > Decimal.Zero Then
                        oldDiscountAmount = docROCompareData.MainDocument.DocDetailList(k).DiscountPercent
                        ddlDiscount.SelectedValue = 2
                        IsDiscountPercent = True
                    End If

                    ' For VAT type 2, both the reference (transfer) total and the received total
                    ' include tax. These values fill lblTotalTransfer and NetPrice for the edit
                    ' row.
                    If docROCompareData.MainDocument.DocDetailList(k).MaterialVATType = 2 Then
                        ReferenceNetPrice = (docROCompareData.MainDocument.DocDetailList(k).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC)
                        NetPrice = (docROCompareData.MainDocument.DocDetailList(k).MaterialVAT + docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC)
                    Else
                        ReferenceNetPrice = (docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC)
                        NetPrice = (docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC)
                    End If

                    selUnitName = docROCompareData.MainDocument.DocDetailList(k).UnitName

                    selIndexList = -1
                    hdfIndexList.Value = k
                Else
                    strHgTrans = ""
                    If selIndexList > -1 Then
                        ' strHgTrans is cleared on every row and set only when the transfer and
                        ' received quantities differ. That turns the row text red.
                        If CompareTransferAmount <> docROCompareData.MainDocument.DocDetailList(k).Amount Then
                            strHgTrans = " style=""color:red;"""
                        End If
                        If RowNumber = 0 Then
                            sbAheadDoc.Append("<tr class=""row1""" + selHeightRow + strHgTrans + ">")
                            RowNumber = 1
                        Else
                            sbAheadDoc.Append("<tr class=""row0""" + selHeightRow + strHgTrans + ">")
                            RowNumber = 0
                        End If
                        sbAheadDoc.Append("<td style=""text-align:center;"">" & (k + 1) & "</td>")
                        If CompareTransferAmount <> docROCompareData.MainDocument.DocDetailList(k).Amount Then
                            sbAheadDoc.Append("<td style=""text-align:center;"">" + "<img src=""../Images/crossbl.gif"" />" & "</td>")
                        Else
                            sbAheadDoc.Append("<td style=""text-align:center;"">" + "<img src=""../Images/checkbl.gif"" />" & "</td>")
                        End If

                        If docROCompareData.MainDocument.DocumentStatus = 1 Then
                            sbAheadDoc.Append("<td style=""text-align:left;""><a href=""ReceiveFromTransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROCompareData.MainDocument.DocDetailList(k).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROCompareData.MainDocument.DocDetailList(k).MaterialCode & "</a></td>")
                        Else
                            sbAheadDoc.Append(" <td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialCode & "</td>")
                        End If
                        sbAheadDoc.Append(" <td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialName & "</td>")
                        sbAheadDoc.Append(" <td style=""text-align:center;"">" & RequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        Select Case docROCompareData.MainDocument.DocumentRefStatus
                            Case 3, 4
                                If docROCompareData.MainDocument.CountNoForCompare = 0 OrElse docROCompareData.MainDocument.CountNoForCompare > 1 Then
                                    ' Two transfer columns when the extra column is shown: the
                                    ' original quantity, then original minus transferred.
                                    ' Otherwise there is a single transfer column.
                                    sbAheadDoc.Append(" <td style=""text-align:center;"">" & (docROCompareData.CompareWithMaterialList(k).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                    sbAheadDoc.Append(" <td style=""text-align:center;"">" & ((docROCompareData.CompareWithMaterialList(k).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docROCompareData.CompareWithMaterialList(k).TransferSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)) & "</td>")
                                Else
                                    sbAheadDoc.Append(" <td style=""text-align:center;"">" & CompareTransferAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End If
                            Case Else
                                sbAheadDoc.Append(" <td style=""text-align:center;"">" & CompareTransferAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        End Select
                        ' The hidden inputs hdf_m_, hdf_p_, hdf_d_b_ and hdf_d_p_ carry the
                        ' quantity, price, discount amount and discount percent of row k in the
                        ' posted form. Their names include the row index k, not the DocDetailID.
                        sbAheadDoc.Append("<td style=""text-align:center;"">" & docROCompareData.MainDocument.DocDetailList(k).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & k & """ type=""hidden"" id=""hdf_m_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")

                        sbAheadDoc.Append("<td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).UnitName & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(k).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & k & """ type=""hidden"" id=""hdf_p_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """>" & "</td>")
                        sbAheadDoc.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_d_b_" & k & """ type=""hidden"" id=""hdf_d_b_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """><input name=""hdf_d_p_" & k & """ type=""hidden"" id=""hdf_d_p_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        Select Case docROCompareData.MainDocument.DocDetailList(k).MaterialVATType
                            Case 0
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "N" & "</td>")
                            Case 1
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "E" & "</td>")
                            Case 2
                                sbAheadDoc.Append("<td style=""text-align:center;"">" & "V" & "</td>")
                        End Select

                        If docROCompareData.MainDocument.DocDetailList(k).MaterialVATType = 2 Then
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).MaterialVAT + docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            sbAheadDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        sbAheadDoc.Append("<td>")

                        sbAheadDoc.Append("</td>")
                        sbAheadDoc.Append("</tr>")
                    Else
                        strHgTrans = ""
                        If CompareTransferAmount <> docROCompareData.MainDocument.DocDetailList(k).Amount Then
                            strHgTrans = " style=""color:red;"""
                        End If
                        If RowNumber = 0 Then
                            sbAfterDoc.Append("<tr class=""row1""" + selHeightRow + strHgTrans + ">")
                            RowNumber = 1
                        Else
                            sbAfterDoc.Append("<tr class=""row0""" + selHeightRow + strHgTrans + ">")
                            RowNumber = 0
                        End If
                        sbAfterDoc.Append("<td style=""text-align:center;"">" & (k + 1) & "</td>")
                        If CompareTransferAmount <> docROCompareData.MainDocument.DocDetailList(k).Amount Then
                            sbAfterDoc.Append("<td style=""text-align:center;"">" + "<img src=""../Images/crossbl.gif"" />" & "</td>")
                        Else
                            sbAfterDoc.Append("<td style=""text-align:center;"">" + "<img src=""../Images/checkbl.gif"" />" & "</td>")
                        End If
                        If docROCompareData.MainDocument.DocumentStatus = 1 Then
                            sbAfterDoc.Append("<td style=""text-align:left;""><a href=""ReceiveFromTransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & docROCompareData.MainDocument.DocDetailList(k).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & docROCompareData.MainDocument.DocDetailList(k).MaterialCode & "</a></td>")
                        Else
                            sbAfterDoc.Append(" <td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialCode & "</td>")
                        End If
                        sbAfterDoc.Append(" <td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialName & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:center;"">" & RequestAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        Select Case docROCompareData.MainDocument.DocumentRefStatus
                            Case 3, 4
                                If docROCompareData.MainDocument.CountNoForCompare = 0 OrElse docROCompareData.MainDocument.CountNoForCompare > 1 Then
                                    sbAfterDoc.Append(" <td style=""text-align:center;"">" & (docROCompareData.CompareWithMaterialList(k).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                    sbAfterDoc.Append(" <td style=""text-align:center;"">" & ((docROCompareData.CompareWithMaterialList(k).OriginalSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC) - (docROCompareData.CompareWithMaterialList(k).TransferSmallAmount * docROCompareData.CompareWithMaterialList(k).MainMaterialData.UnitRatio).ToString(formatObject.MaterialQtyFormat, InvC)) & "</td>")
                                Else
                                    sbAfterDoc.Append(" <td style=""text-align:center;"">" & CompareTransferAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                                End If
                            Case Else
                                sbAfterDoc.Append(" <td style=""text-align:center;"">" & CompareTransferAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        End Select
                        sbAfterDoc.Append("<td style=""text-align:center;"">" & docROCompareData.MainDocument.DocDetailList(k).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "<input name=""hdf_m_" & k & """ type=""hidden"" id=""hdf_m_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")

                        sbAfterDoc.Append("<td style=""text-align:left;"">" & docROCompareData.MainDocument.DocDetailList(k).UnitName & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(k).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_p_" & k & """ type=""hidden"" id=""hdf_p_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & """>" & "</td>")
                        sbAfterDoc.Append("<td style=""text-align:right;"">" & docROCompareData.MainDocument.DocDetailList(k).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "<input name=""hdf_d_b_" & k & """ type=""hidden"" id=""hdf_d_b_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).DiscountAmount.ToString(formatObject.CurrencyFormat, InvC) & """><input name=""hdf_d_p_" & k & """ type=""hidden"" id=""hdf_d_p_" & k & """ value=""" & docROCompareData.MainDocument.DocDetailList(k).DiscountPercent.ToString(formatObject.CurrencyFormat, InvC) & """></td>")

                        Select Case docROCompareData.MainDocument.DocDetailList(k).MaterialVATType
                            Case 0
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "N" & "</td>")
                            Case 1
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "E" & "</td>")
                            Case 2
                                sbAfterDoc.Append("<td style=""text-align:center;"">" & "V" & "</td>")
                        End Select

                        If docROCompareData.MainDocument.DocDetailList(k).MaterialVATType = 2 Then
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).ReferenceProductTax + docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).MaterialVAT + docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).ReferenceNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                            sbAfterDoc.Append("<td style=""text-align:right;"">" & (docROCompareData.MainDocument.DocDetailList(k).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If

                        sbAfterDoc.Append("<td>")

                        sbAfterDoc.Append("</td>")
                        sbAfterDoc.Append("</tr>")
                    End If
                End If
            Next

        End If
        If docROCompareData.MainDocument.DocumentStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If
        ' Written after the loop. An empty document leaves both row labels empty.
        tr1.Text = sbAheadDoc.ToString()
        tr2.Text = sbAfterDoc.ToString()

        If focusWOQty Then
            ' The compare form shows the edit row only while an existing line is selected.
            trEdit.Style.Add("display", "")
            ' Search Material in MaterialDB By Code and Name from Document Detail List --
            Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(strMaterialCode, messageValidate)

            If MaterialList.Count > 0 Then
                btnSaveMaterial.Disabled = False
                ' Show Text from ObjectInDB --
                txtCode.Text = strMaterialCode
                txtAmount.Text = oldAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = MaterialList(0).MaterialName
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtDiscount.Text = oldDiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                '--------------------------------------------------------------------------------
                UnitName(FocusControl.Price, selDocDetailID, MaterialList(0).MaterialID, selUnitID, Request.QueryString("DocumentShopID"))
                txtDiscount.Text = oldDiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = selMaterialVatType

                ' The edit labels take the values computed for the selected row: the request
                ' quantity, the original transfer, the remaining transfer and the reference total.
                lbRequestAmount.Text = SubMaterialTotalUp.ToString(formatObject.CurrencyFormat, InvC)
                lblOriginalTransferAmount.Text = TransferOriginalAmount.ToString(formatObject.CurrencyFormat, InvC)
                lbTransferAmount.Text = SubMaterialSmallAmount.ToString(formatObject.CurrencyFormat, InvC)
                txtDiscount.Text = oldDiscountAmount.ToString(formatObject.CurrencyFormat, InvC)
                lblTotalTransfer.Text = ReferenceNetPrice.ToString(formatObject.CurrencyFormat, InvC)

                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                        NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, selMaterialVatType)
                    Case Else
                        txtPricePerUnit.Text = selUnitPrice
                        NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, selMaterialVatType)
                End Select

                lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If

            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select
        Else
            ' Without a selected line, the compare form hides the edit row. The branch below still
            ' fills its controls when a material is passed back from the search pop-up.
            trEdit.Style.Add("display", "none")
            If Request.QueryString("selMaterial") IsNot Nothing And actionBy = FocusControl.Initail Then
                ' Search Material in MaterialDB By Code and Name From QueryString("MaterialCode") --
                Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(Request.QueryString("MaterialCode"), messageValidate)

                If MaterialList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    '  Show Text From MaterialDB --
                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = MaterialList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = MaterialList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtAmount.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ddlVAT.SelectedValue = MaterialList(0).MaterialTaxType

                    '  Show UnitList DropDownList--
                    UnitName(FocusControl.Code, selDocDetailID, MaterialList(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    If IsNumeric(txtAmount.Text) Then
                        oldAmount = txtAmount.Text
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        oldDiscountAmount = txtDiscount.Text
                    End If

                    ' Uses the VAT dropdown, which was just set from MaterialTaxType, so it
                    ' matches the normal form's use of MaterialTaxType.
                    NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, CInt(ddlVAT.SelectedValue))
                    lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    '  Show "No Data" On Screen --
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            Else
                Select Case actionBy
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Request.QueryString("Action") IsNot Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the header (status, date, inventories, number, reference, note), the visibility of the
    ''' line buttons for the current Action, the summary totals and the footer with staff names.
    ''' Both renderers call it, with either docROData or the compare MainDocument.
    ''' </summary>
    Private Sub DisplayDocumentHeaderAndSummary(ByVal dData As Document_Data)
        Dim RowNumber As Integer = 0
        Dim selDocDetailID As Integer = 0
        Dim selIndexList As Integer = 0
        Dim selHeightRow As String = ""
        Dim messageValidate As String = ""
        Dim focusWOQty As Boolean = False
        Dim strMaterialCode As String = ""
        Dim strMaterialName As String = ""
        Dim selMaterialID As Integer = 0
        Dim oldAmount As Decimal = 0
        Dim oldDiscountAmount As Decimal = 0
        Dim selMaterialVatType As Integer = 0
        Dim selUnitPrice As Decimal = 0
        Dim selUnitID As Integer = 0
        Dim NetPrice As Decimal = 0
        Dim IsDiscountPercent As Boolean = False

        If ddlDiscount.SelectedValue = 2 Then
            IsDiscountPercent = True
        End If
        '---Docment Status-------------------------
        If dData.DocumentStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim statsList As List(Of ClsWebInventory.ListItem_Data) = ClsWebInventory.Documents.Status(langID)
            If statsList.Count > 0 Then
                For i = 0 To statsList.Count - 1
                    If statsList(i).Value = dData.DocumentStatus Then
                        lbDocumentStatus.Text = statsList(i).Text
                        Exit For
                    End If
                Next
            End If
        End If

        '---Document Date---------------------------
        If dData.DocumentStatus > 0 Then
            ' For a saved document (status above 0), each date list is reduced to the single item
            ' for the document's date. This fixes the date the user sees and the date SaveDocument
            ' reads.
            ShowYear(dData.DocumentDate.Year)
            ShowMonth(dData.DocumentDate.Month)
            ShowDay(dData.DocumentDate.Day)

            ' ShopInfo returns the inventory code, not its name, for both the receiving and the
            ' sending inventory.
            txtInv.Text = ShopInfo(dData.DocumentToInventoryID)
            txtFromInv.Text = ShopInfo(dData.DocumentFromInventoryID)
        Else
            txtInv.Text = ShopInfo(dData.DocumentToInventoryID)
            txtFromInv.Text = ShopInfo(dData.DocumentFromInventoryID)
        End If

        lbDocumentName.Text = dData.DocumentTypeName
        lbDocumentNumber.Text = dData.DocumentNumber

        ' A DocumentDate equal to Nothing (DateTime.MinValue) selects today's day, month and year
        ' instead.
        If dData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = dData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = dData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = dData.DocumentDate.Year
        End If

        lbDocumentRef.Text = dData.DocumentRefNumber
        txtInvoice.Text = dData.DocumentRefNumber
        txtNote.Text = dData.DocumentNote

        ' Action 2 offers save and delete, Action 3 offers save and cancel-edit, and any other
        ' Action offers save and delete. With no Action, visibility is left as it is.
        If Request.QueryString("Action") IsNot Nothing Then
            If Request.QueryString("Action") = 2 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If

        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"

        ' Summary totals are written only for status 1 and above. Otherwise the labels keep
        ' whatever text they had.
        If dData.DocumentStatus >= 1 Then
            lbSubTotal.Text = dData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = dData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = dData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = dData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)
            lbGrandTotal.Text = dData.DocSummary.GrandTotal.ToString(formatObject.CurrencyFormat, InvC)
        End If

        ' Set Footer Paging 
        Dim NumOfColSpan As Integer
        ' The footer spans 15 columns in the compare form and 11 in the normal form.
        If docTypeProperty.IsUseCompareForm Then
            NumOfColSpan = 15
        Else
            NumOfColSpan = 11
        End If
        Dim sbFt As New System.Text.StringBuilder
        sbFt.Append("<tfoot>")
        sbFt.Append("<tr style=""height:25px;"">")
        sbFt.Append("<td colspan=""" & NumOfColSpan & """>")
        sbFt.Append("<div class=""pagination"">")
        ' Each staff line is added only for a positive staff ID. An ID that StaffInfo cannot find
        ' shows an empty name.
        If dData.InsertStaffID > 0 Then
            sbFt.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(dData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.UpdateStaffID > 0 Then
            sbFt.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(dData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.ApproveDocStaffID > 0 Then
            sbFt.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(dData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If dData.CancelStaffID > 0 Then
            sbFt.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(dData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If
        sbFt.Append("</div>")
        sbFt.Append("</td>")
        sbFt.Append("</tr>")
        sbFt.Append("</tfoot>")
        ft.Text = sbFt.ToString()
    End Sub

    ''' <summary>
    ''' With 0, lists every year that DropDownListDate.Year returns for the configured range. With a
    ''' year, lists only that year. A year outside the range leaves the list empty. ShowMonth and
    ''' ShowDay follow the same rule.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()
        Dim n_year As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        If n_year.Count > 0 Then
            If selYear = 0 Then
                For i = 0 To n_year.Count - 1
                    Dim li As New System.Web.UI.WebControls.ListItem
                    li.Text = n_year(i).Text
                    li.Value = n_year(i).Value
                    RdoDocs_DdlYear.Items.Add(li)
                Next
            Else
                For i = 0 To n_year.Count - 1
                    If selYear = n_year(i).Value Then
                        Dim li As New System.Web.UI.WebControls.ListItem
                        li.Text = n_year(i).Text
                        li.Value = n_year(i).Value
                        RdoDocs_DdlYear.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()
        Dim n_month As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If n_month.Count > 0 Then
            If selMonth = 0 Then
                For i = 0 To n_month.Count - 1
                    Dim li As New System.Web.UI.WebControls.ListItem
                    li.Text = n_month(i).Text
                    li.Value = n_month(i).Value
                    RdoDocs_DdlMonth.Items.Add(li)
                Next
            Else
                For i = 0 To n_month.Count - 1
                    If selMonth = n_month(i).Value Then
                        Dim li As New System.Web.UI.WebControls.ListItem
                        li.Text = n_month(i).Text
                        li.Value = n_month(i).Value
                        RdoDocs_DdlMonth.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()
        Dim n_day As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If n_day.Count > 0 Then
            If selDay = 0 Then
                For i = 0 To n_day.Count - 1
                    Dim li As New System.Web.UI.WebControls.ListItem
                    li.Text = n_day(i).Text
                    li.Value = n_day(i).Value
                    RdoDocs_DdlDay.Items.Add(li)
                Next
            Else
                For i = 0 To n_day.Count - 1
                    If selDay = n_day(i).Value Then
                        Dim li As New System.Web.UI.WebControls.ListItem
                        li.Text = n_day(i).Text
                        li.Value = n_day(i).Value
                        RdoDocs_DdlDay.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns only the inventory code. The name output of GetInventoryCodeAndName is dropped.
    ''' </summary>
    Function ShopInfo(ByVal selInvID As Integer) As String
        Dim ShopName As String = ""
        Dim Invcode As String = ""

        objInv.GetInventoryCodeAndName(selInvID, ShopName, Invcode)

        Return Invcode
    End Function

    ''' <summary>
    ''' Sets the enabled state, visibility and confirm scripts of the document buttons from the
    ''' document status. Status -1 means no document and automatically opens the transfer search
    ''' pop-up. Status 0 allows save or cancel. Status 1 allows save, print, and approve or cancel
    ''' when the staff member has permission. Statuses 2, 3, 4 and 99 are read-only.
    ''' </summary>
    Sub DisableButton()
        Dim UseDocData As Document_Data
        '-- Check UseCompareForm----
        '-- Return DocData from BackEnd With Condition DocType.IsUseCompareForm true  CompareDocument_LoadDocumentDetail else LoadDocumentDetail --
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        '-- Load Javascript For Open Popup Window Into String Variable --
        Dim scriptMa As String = "window.open('SearchTranferOrRequestDocument.aspx?Action=7&RequestFormID=ReceiveFromTransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        '-- AddAttribute onclick alert Msg from Language Database
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"
        ' With the authorize window in use, approve and cancel always return false on click, so
        ' the buttons never post back by themselves.
        If propertyAuthoizeWindows = 0 Then
            btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
            btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        Else
            '-- If Use Authorize Window Attributes Onclick Return false
            btnAppove.Attributes("onclick") = "return false;"
            btnCancelDocment.Attributes("onclick") = "return false;"
        End If

        Select Case UseDocData.DocumentStatus
            Case 0
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
            ' Status -1: only create (when the staff member may create documents) and search stay
            ' usable. The date, invoice and note fields are locked, and the search pop-up script
            ' is registered to open on load.
            Case -1
                If objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If

                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                txtInvoice.ReadOnly = True
                txtNote.ReadOnly = True

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

                Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptMa, True)
            ' Status 1 leaves the multiple-edit button as
            ' InitialDocumentFormFromDocumentTypeProperty set it and shows print.
            Case 1
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False

                If objInv.StaffCanApproveDocument Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If

                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                btnPrint.Disabled = False

                btnPrint.Style.Add("display", "")

            Case 2, 3, 4
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = False

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")

            Case 99
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = False

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
        End Select

    End Sub

#End Region

#Region "Function"
    ''' <summary>
    ''' Fills ddlUnit with the units the module allows for this material and line, chooses one, and
    ''' puts its default price in the price box. A selUnitID above -1 chooses that unit; -1 chooses
    ''' the unit flagged IsDefault. For example, with Box (ID 5, default, price 120) and Piece (ID
    ''' 6, price 10), -1 gives Box at 120.00 and 6 gives Piece at 10.00.
    ''' </summary>
    Sub UnitName(ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim UseDocData As Document_Data

        Dim _ListUnitData As New List(Of MaterialUnitForDocDetail_Data)

        Dim strUnitErr As String = ""
        Dim strUnitLargeName As String = ""

        ddlUnit.Items.Clear()

        Dim iUnitId As Integer = 0
        Dim dPrice As Decimal = 0

        '-- Check UseCompareForm----
        '-- Return DocData in Backend With Condition DocType.IsUseCompareForm true  CompareDocument_LoadDocumentDetail else LoadDocumentDetail --
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        '-- GetShopQueryStringAndSeachByShopID --
        _ListUnitData = objInv.GetMaterialUnitNameForAddUpdateDocDetail(UseDocData, editDocDetailID, materialID, False, ShopID)

        '-- Have materialUnit From DB --
        If _ListUnitData.Count > 0 Then
            '-- Size Of MaterialUnitList From DB ) --
            For i = 0 To _ListUnitData.Count - 1
                '-- New Dropdown List --
                Dim li As New System.Web.UI.WebControls.ListItem
                li.Text = _ListUnitData(i).UnitLargeName
                li.Value = _ListUnitData(i).UnitLargeID
                '-- Add DropdownList to ddlUnit DropdownList Control --
                ddlUnit.Items.Add(li)

                '-- Check select SelUnitID Not Equal -1 or not  --
                If selUnitID > -1 Then
                    ' SelUnitID == MaterialUnitID 
                    ' SetUnitId and ListUnitPrice
                    If _ListUnitData(i).UnitLargeID = selUnitID Then
                        iUnitId = _ListUnitData(i).UnitLargeID
                        dPrice = _ListUnitData(i).DefaultPrice
                    End If
                Else
                    ' Default Unit of Material from MaterialDB
                    ' after Add Material to Document
                    If _ListUnitData(i).IsDefault = True Then
                        iUnitId = _ListUnitData(i).UnitLargeID
                        dPrice = _ListUnitData(i).DefaultPrice
                    End If
                End If
            Next
        Else
            ' Add record to Datatable Candidate[Dropdownlist]
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items.Item(0).Value = -1
        End If

        ' Only a unit that matched sets the selection and price. When selUnitID matches nothing,
        ' iUnitId stays 0 and the list keeps its first item selected.
        If (iUnitId > 0) Then
            ddlUnit.SelectedValue = iUnitId
            txtPricePerUnit.Text = dPrice.ToString(formatObject.CurrencyFormat, InvC)
        End If

        Select Case actionby
            Case FocusControl.Unit
                If dPrice > Decimal.Zero Then
                    txtPricePerUnit.Text = dPrice.ToString(formatObject.CurrencyFormat, InvC)
                End If
        End Select

        ' Written last so the hidden fields always describe the list just built. hdfMaterialUnitID
        ' is 0 when no unit matched.
        hdfMaterialID.Value = materialID
        hdfMaterialUnitID.Value = iUnitId
        hdfDocDetailID.Value = editDocDetailID

    End Sub

    ''' <summary>
    ''' Handles a typed material code. It reloads the document, refreshes the buttons, and then
    ''' either redraws the edit line (in ModeEdit on first display) or looks up the code in txtCode
    ''' and fills the quantity, unit, price, zero discount, VAT and total. A failed reload shows the
    ''' error and falls back to the working document.
    ''' </summary>
    Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim SearchText As String = ""
        Dim oldAmount As Decimal = 0.0
        Dim oldDiscountAmount As Decimal = 0.0
        Dim selUnitPrice As Decimal = 0.0
        Dim NetPrice As Decimal = 0.0
        Dim IsDiscountPercent As Boolean = False

        If ddlDiscount.SelectedValue = 2 Then
            IsDiscountPercent = True
        End If

        ' The document is reloaded because nothing is kept between postbacks. The search and unit
        ' lookups below need the loaded document.
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), SearchText) Then
            '-- Set All Control Status And Function from Doc Status 
            DisableButton()


            '-- Show And Set Label And HiddenField To Header
            If Request.QueryString("ModeEdit") IsNot Nothing And actionBy = FocusControl.Initail Then
                ShowReport(FocusControl.Initail)
            Else
                Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(txtCode.Text, SearchText)

                If MaterialList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    ' Show Text from ObjectInDB --

                    lbMaterialName.Text = MaterialList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = MaterialList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    ' Show MaterialUnitName --
                    UnitName(FocusControl.Code, -1, MaterialList(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    If IsNumeric(txtAmount.Text) Then
                        oldAmount = CDec(txtAmount.Text)
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        oldDiscountAmount = CDec(txtDiscount.Text)
                    End If

                    ddlVAT.SelectedValue = MaterialList(0).MaterialTaxType
                    NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, MaterialList(0).MaterialTaxType)
                    lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    '  Show "No Data" On Screen --
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            End If
        Else
            '-- Set Msg And Check Working Document  ----
            msgResponse.Text = SearchText
            CheckForWorkingDocument(staffID, SearchText)

        End If
    End Sub

    ''' <summary>
    ''' Refreshes the edit controls after a field changes. With updateRows False it takes the code
    ''' from txtCode, otherwise from materialCode. It keeps the typed quantity but resets the
    ''' discount to zero, and keeps the selected unit. In ModeEdit it redraws the whole report
    ''' instead.
    ''' </summary>
    Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim SearchText As String = ""

        Dim MaterialLoadCode As String = ""

        Dim oldAmount As Decimal = 0.0
        Dim oldDiscountAmount As Decimal = 0.0

        Dim selUnitPrice As Decimal = 0.0
        Dim NetPrice As Decimal = 0.0
        Dim IsDiscountPercent As Boolean = False

        If ddlDiscount.SelectedValue = 2 Then
            IsDiscountPercent = True
        End If

        If Not updateRows Then
            MaterialLoadCode = txtCode.Text
        Else
            MaterialLoadCode = materialCode
        End If

        ' Parsed before any check, so non-numeric text in quantity or discount raises
        ' InvalidCastException.
        oldAmount = CDec(txtAmount.Text)
        oldDiscountAmount = CDec(txtDiscount.Text)

        '-- Checkstep Load Document ----
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), SearchText) Then
            DisableButton()

            '-- Show And Set Label And HiddenField To Header
            If Request.QueryString("ModeEdit") IsNot Nothing Then
                ShowReport(focusControls)
            Else
                Dim MaterialList As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(MaterialLoadCode, SearchText)
                If MaterialList.Count > 0 Then
                    btnSaveMaterial.Disabled = False

                    ' Show SearchText in Header Screen Label Or TextBox
                    lbMaterialName.Text = MaterialList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black

                    txtAmount.Text = oldAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    ' Passes the currently selected unit, so UnitName keeps it and loads that
                    ' unit's price.
                    UnitName(focusControls, -1, MaterialList(0).MaterialID, CInt(ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))

                    If IsNumeric(txtAmount.Text) Then
                        oldAmount = CDec(txtAmount.Text)
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selUnitPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        oldDiscountAmount = CDec(txtDiscount.Text)
                    End If
                    ddlVAT.SelectedValue = MaterialList(0).MaterialTaxType
                    NetPrice = objInv.CalculateMaterialTotalPrice(oldAmount, selUnitPrice, oldDiscountAmount, IsDiscountPercent, MaterialList(0).MaterialTaxType)
                    lbTotal.Text = NetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    '  Show "No Data" On Screen --
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(focusControls, -1, 0, CInt(ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                End If

                Select Case focusControls
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Request.QueryString("Action") IsNot Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If
        Else
            '-- Set Msg And Check Working Document from BackEnd-------
            msgResponse.Text = SearchText
            CheckForWorkingDocument(staffID, SearchText)
        End If
    End Sub

    '-----------------------------------------------------
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
        '-- Check UseCompareForm----
        '-- Load Document With Condition DocType.IsUseCompareForm true  CompareDocument_LoadDocumentDetail else LoadDocumentDetail --
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            '-- Check Compare For return UseData From DocType.IsUseCompareForm 
            Dim UseDocData As Document_Data
            If docTypeProperty.IsUseCompareForm Then
                UseDocData = docROCompareData.MainDocument
            Else
                UseDocData = docROData
            End If
            ' Add Material To DocDetail Into Backend --
            If objInv.AddDocDetailForRODocument(UseDocData, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText) = False Then
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
                Return False
            End If
            Return True
        Else
            '-- No Document Redirect To PageDefault --
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
            Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
            Return False
        End If
    End Function

    ''' <summary>
    ''' Updates the line at list position indexList, the value taken from hdfIndexList, in the
    ''' freshly reloaded document. Any failure returns False with the reason in resultText.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
        '-- Check UseCompareForm----
        '-- Load Document With Condition DocType.IsUseCompareForm true  CompareDocument_LoadDocumentDetail else LoadDocumentDetail --
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            '-- Check Compare For return UseData From DocType.IsUseCompareForm 
            Dim UseDocData As Document_Data
            If docTypeProperty.IsUseCompareForm Then
                UseDocData = docROCompareData.MainDocument
            Else
                UseDocData = docROData
            End If

            If objInv.UpdateDocDetailForRODocument(UseDocData, indexList, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, resultText) = False Then
                Return False
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' docDetailId holds the DocDetailIDs of the checked rows. The module deletes them from the
    ''' reloaded document and reports the outcome through its return value.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        '-- Check UseCompareForm----
        '-- Load Document With Condition DocType.IsUseCompareForm true  CompareDocument_LoadDocumentDetail else LoadDocumentDetail --
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            '-- Check Compare For return UseData From DocType.IsUseCompareForm 
            Dim UseDocData As Document_Data
            If docTypeProperty.IsUseCompareForm Then
                UseDocData = docROCompareData.MainDocument
            Else
                UseDocData = docROData
            End If

            ' Delete Material From DocDetail In Backend --
            If objInv.DeleteDocDetail(docDetailId, UseDocData, resultText) Then
                Return True
            End If
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up a material by code in the context of the current document. An unknown code returns
    ''' an empty list, and the module's message goes to resultText.
    ''' </summary>
    Function SearchMaterialByCodeAndName(ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim _ListMaterialSearch As New List(Of ListMaterialDetail_Data)
        Dim UseDocData As Document_Data

        '-- Step Check For compare Form--
        '-- Check UseCompareForm Then Retrun data List From DocType.IsUseCompareForm 
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If
        '-- Material_GetMaterialByCode from backEnd With UseDocData---- 
        objInv.Material_GetMaterialByCode(searchCode, UseDocData, _ListMaterialSearch, resultText)
        Return _ListMaterialSearch
    End Function

    ''' <summary>
    ''' Returns the first and last name separated by two spaces, or an empty string when the lookup
    ''' fails.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim staffData As New ClsWebInventory.Staff_Data
        Dim errorText As String = ""
        Dim result As String = ""

        If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, staffData, errorText) Then
            result = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            result = ""
        End If

        Return result
    End Function

    '-----------------------------------------------------
    Function CreateNewDocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal refDocumentStatus As Integer, ByVal invID As Integer, ByVal fromInvID As Integer, ByRef resultText As String) As Boolean
        Dim UseDocData As Document_Data

        '-- Compare Document FromType Property IsUseCompareForm 
        '-- Get Data Form IsUseCompareForm
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        '-- Step Check Create Document Status --
        '-- If Document  create created and Set Data to HiddenField
        If objInv.NewRODocumentFromTransfer(DocumentTypeID, refDocumentID, refDocumentShopID, refDocumentStatus, invID, fromInvID, UseDocData, resultText) Then
            hdfDocumentID.Value = UseDocData.DocumentID
            hdfDocumentShopID.Value = UseDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = UseDocData.DocumentID
            hdfDocumentShopID.Value = UseDocData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the document date from the three dropdowns and saves the date, note and reference
    ''' through the module. An impossible date such as 31 February raises
    ''' ArgumentOutOfRangeException in the DateTime constructor.
    ''' </summary>
    Function SaveDocument(ByRef resultText As String) As Boolean
        Dim NewDocumentDate As New DateTime(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
        ' Single quotes and equals signs are removed from the note and invoice reference. For
        ' example, "it's=ok" is saved as "itsok".
        Dim Note As String = txtNote.Text.Replace("'", "").Replace("=", "")
        Dim RefDoc As String = txtInvoice.Text.Replace("'", "").Replace("=", "")
        Dim UseDocData As Document_Data


        '-- Compare Document FromType Property IsUseCompareForm 
        '-- Get Data Form IsUseCompareForm
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        '-- Return T/F  ReceiveGoodFromTransferWithConst---- 
        If objInv.SaveROFromTransferDocumentDataIntoDB(UseDocData, NewDocumentDate, Note, RefDoc, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function

    Function CancelDocment(ByRef resultText As String) As Boolean
        Dim UseDocData As Document_Data

        '-- Compare Document FromType Property IsUseCompareForm 
        '-- Get Data Form IsUseCompareForm
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        '-- Step Check Cancel Document  Status From UseDocData --
        '-- Have Cancel Document
        If objInv.CancelDocument(UseDocData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Approves the already loaded document on the date that CheckApproveDateDocument returns. It
    ''' fails without calling the module when that check fails.
    ''' </summary>
    Function ApproveDocument(ByRef resultText As String) As Boolean
        Dim UseDocData As Document_Data

        '-- Compare Document FromType Property IsUseCompareForm 
        '-- Get Data Form IsUseCompareForm
        If docTypeProperty.IsUseCompareForm Then
            UseDocData = docROCompareData.MainDocument
        Else
            UseDocData = docROData
        End If

        Dim newDocumentDate As Date

        '---Step Check CheckApproveDateDocument, the date to approve with is returned in newDocumentDate ---
        If (CheckApproveDateDocument(UseDocData, newDocumentDate, resultText)) Then

            '-- Approve Document---
            If (objInv.ApproveROFromTransferDocumentData(UseDocData, newDocumentDate, resultText)) Then
                Return True
            Else
                Return False
            End If
        Else

            Return False
        End If
    End Function


    ''' <summary>
    ''' Lets the module validate the approval date and supply it in newDocumentDate. On failure,
    ''' newDocumentDate is reset to the document date and False is returned. Otherwise the supplied
    ''' date is kept and True is returned.
    ''' </summary>
    Function CheckApproveDateDocument(ByRef docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
        If Not (objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText)) Then
            newDocumentDate = docData.DocumentDate
            Return False
        End If
        If (docData.DocumentDate = newDocumentDate) Then
            newDocumentDate = docData.DocumentDate
        Else
            newDocumentDate = newDocumentDate
        End If
        Return True
    End Function

    '-----------------------------------------------------
    Private Sub CheckForWorkingDocument(ByVal StaffID As Integer, ByRef resultText As String)
        Dim existDoc As Boolean
        '-- Step Check Document  UseCompareForm
        '-- True == CompareDocument_SearchWorkingDocumentForThisStaff
        If docTypeProperty.IsUseCompareForm Then
            If objInv.CompareDocument_SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, existDoc, docROCompareData, resultText) Then
                '-- Step Check Compare DocumentStatus == 0
                '-- Have then Cancel CompareDocument
                If docROCompareData.MainDocument.DocumentStatus = 0 Then
                    ' The cancel result is not checked. The page moves on to the empty document
                    ' whatever the module returns.
                    objInv.CancelDocument(docROCompareData.MainDocument, resultText)
                    '-- Create New DocumentWithCompareMaterial_Data()
                    docROCompareData = New DocumentWithCompareMaterial_Data()
                    docROCompareData.MainDocument.DocumentStatus = -1
                End If
            Else
                '-- Create New DocumentWithCompareMaterial_Data()
                docROCompareData = New DocumentWithCompareMaterial_Data()
                docROCompareData.MainDocument.DocumentStatus = -1
            End If
            '-- Set value Compare MainDocument ID And DocumentShopID to hdfDocumentID and  hdfDocumentShopID
            hdfDocumentID.Value = docROCompareData.MainDocument.DocumentID
            hdfDocumentShopID.Value = docROCompareData.MainDocument.DocumentShopID

        Else
            '-- No Document Create New Document --
            If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, existDoc, docROData, resultText) Then
                If docROData.DocumentStatus = 0 Then
                    objInv.CancelDocument(docROData, resultText)
                    'New Document --
                    docROData = New Document_Data()
                    docROData.DocumentStatus = -1
                End If
            Else
                'New Document --
                docROData = New Document_Data()
                docROData.DocumentStatus = -1
            End If

            hdfDocumentID.Value = docROData.DocumentID
            hdfDocumentShopID.Value = docROData.DocumentShopID

        End If
        '-- Set Button Status and ShowReport(FocusControl.Initail) ----
        DisableButton()
        ShowReport(FocusControl.Initail)
    End Sub
    ''-----------------------------------------------------
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        '--- Step First Check UseCompareForm if Condition true UseCompareForm loading else loadDocument ----
        '-- with return Store To Condition variable -----
        Dim isLoadSuccess As Boolean

        If docTypeProperty.IsUseCompareForm Then
            isLoadSuccess = objInv.CompareDocument_LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docROCompareData, resultText)
        Else
            isLoadSuccess = objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docROData, resultText)
        End If

        If isLoadSuccess Then
            '-- if Success To Set Data To HiddenField DocID and ShopID -----------
            hdfDocumentID.Value = DocID
            hdfDocumentShopID.Value = ShopID
            Return True
        Else
            '-- if Not Success To Set Data and Msg to HiddenField And Return False-----------
            hdfDocumentID.Value = 0
            hdfDocumentShopID.Value = 0
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" + resultText + "');", True)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Closes the connection opened in Page_Load at the end of every request, redirects included.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

#End Region

#Region "Controls Events"

    ''' <summary>
    ''' Reloads and saves the document, then redirects to Action 2. With no Action or Action 1, the
    ''' keys come from the hidden fields; otherwise they come from the query string. The cancel,
    ''' approve and unit-change handlers use the same key selection.
    ''' </summary>
    Protected Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        Dim resultText As String = ""
        Dim selDocID As Integer = 0
        Dim selDocShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            selDocID = hdfDocumentID.Value
            selDocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                selDocID = CInt(Request.QueryString("DocumentID"))
            End If

            If (Request.QueryString("DocumentShopID")) IsNot Nothing Then
                selDocShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        ' A failed load has already registered an alert in LoadNewDocument, so nothing more is
        ' done here.
        If LoadNewDocument(selDocShopID, selDocID, 0, 0, resultText) Then
            If SaveDocument(resultText) = False Then
                msgResponse.Text = resultText
                CheckForWorkingDocument(staffID, resultText)
            Else
                Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the document and cancels it. Success leaves the page for the default page, while
    ''' failure shows the message and the working document.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim resultText As String = ""
        Dim selDocID As Integer = 0
        Dim selDocShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            selDocID = hdfDocumentID.Value
            selDocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                selDocID = CInt(Request.QueryString("DocumentID"))
            End If

            If (Request.QueryString("DocumentShopID")) IsNot Nothing Then
                selDocShopID = CInt(Request.QueryString("DocumentShopID"))
            End If

        End If
        ' Load document Step
        If LoadNewDocument(selDocShopID, selDocID, 0, 0, resultText) Then
            If CancelDocment(resultText) = False Then
                msgResponse.Text = resultText
                CheckForWorkingDocument(staffID, resultText)
            Else
                Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
            End If
        End If
    End Sub

    ' Click For Open PopUp Click Into Search Transfertor Request Document Open on Browser ----
    Protected Sub btnSeachDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeachDocument.ServerClick
        Dim showScript As String = ""
        showScript = "window.open('SearchTranferOrRequestDocument.aspx?Action=8&RequestFormID=ReceiveFromTransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", showScript, True)
    End Sub

    ' Event Change For Find MaterialCode Abd Name
    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        InitailMaterialInControl(FocusControl.Code)
    End Sub

    ' Aftere Enter Event Code Find Material Code Abd Name For Save
    Protected Sub btnSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim resultText As String = ""
        Dim amount As Decimal = Decimal.Zero
        Dim pricePerUnit As Decimal = Decimal.Zero
        Dim discountAmount As Decimal = Decimal.Zero
        Dim discountPercent As Decimal = Decimal.Zero

        Try
            If IsNumeric(txtAmount.Text) Then
                amount = CDec(txtAmount.Text)
            End If

            If IsNumeric(txtPricePerUnit.Text) Then
                pricePerUnit = CDec(txtPricePerUnit.Text)
            End If

            If ddlDiscount.SelectedValue = 2 Then 'Percent
                If IsNumeric(txtDiscount.Text) Then
                    discountPercent = CDec(txtDiscount.Text)
                End If
            Else 'Baht
                If IsNumeric(txtDiscount.Text) Then
                    discountAmount = CDec(txtDiscount.Text)
                End If
            End If

            If Request.QueryString("Action") = 2 Then
                If AddMaterialInDocDetial(hdfMaterialID.Value, amount, CInt(ddlUnit.SelectedValue), pricePerUnit, discountAmount, discountPercent, ddlVAT.SelectedValue, resultText) Then
                    Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                ' In the compare form with a positive limit, the quantity may exceed the transfer
                ' quantity by at most the configured percentage. For example, a transfer of 10
                ' with 20 percent gives a limit of 12, so 12 is accepted and 12.5 is rejected. A
                ' limit of 0 turns the check off.
                If docTypeProperty.IsUseCompareForm AndAlso docTypeProperty.CanReceiveAmountUpToPercent > Decimal.Zero Then
                    '-- Convert AddAmount
                    Dim ConvertAmount As Decimal = CDec(CDbl(hdfCompareTransferAmount.Value) * Convert.ToDouble(100 + docTypeProperty.CanReceiveAmountUpToPercent) / 100)
                    If amount > ConvertAmount Then
                        ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgReceiveUpToAmount & "');", True)
                        txtAmount.Focus()
                        Exit Sub
                    End If
                End If

                If UpdateMaterialInDocDetial(CInt(hdfIndexList.Value), hdfMaterialID.Value, amount, CInt(ddlUnit.SelectedValue), pricePerUnit, discountAmount, discountPercent, ddlVAT.SelectedValue, resultText) = True Then
                    Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            End If
        Catch ex As Exception
            msgResponse.Text = Server.HtmlEncode(ex.Message)
        End Try
    End Sub

    ' Click for Load Cancel Material Code And  Name With ShopDocument id DocumentID 
    Protected Sub btnCancelMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
    End Sub

    ' Click for Save Appove Doc 
    Protected Sub btnAppove_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAppove.ServerClick
        Dim resultText As String = ""
        Dim selDocID As Integer = 0
        Dim selDocShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            selDocID = hdfDocumentID.Value
            selDocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                selDocID = CInt(Request.QueryString("DocumentID"))
            End If

            If (Request.QueryString("DocumentShopID")) IsNot Nothing Then
                selDocShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        If LoadNewDocument(selDocShopID, selDocID, 0, 0, resultText) Then
            If SaveDocument(resultText) = False Then
                msgResponse.Text = resultText
                CheckForWorkingDocument(staffID, resultText)
            Else
                Dim docDt As Document_Data

                '-- Compare Document FromType Property IsUseCompareForm 
                '-- Get Data Form IsUseCompareForm
                If docTypeProperty.IsUseCompareForm Then
                    docDt = docROCompareData.MainDocument
                Else
                    docDt = docROData
                End If

                If docDt.DocDetailList.Count > 0 Then
                    If ApproveDocument(resultText) Then
                        Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    Else
                        ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & resultText & "');", True)
                    End If
                Else
                    ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & msgCheckMaterial & "');", True)
                End If
            End If
        End If
    End Sub

    ' Click for Delete docDetailId From DocumentId 
    Protected Sub btnDelete_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.ServerClick
        Dim str As String = ""
        Dim aResult() As Integer
        '-- Clear Resulttext
        Dim resultText As String = ""
        str = Request.Form("chk")
        Dim chks As String = ""
        ReDim aResult(-1)
        If Not str = "" Then
            chks = str
            If chks.IndexOf(",") >= 0 Then
                Dim aSplit() As String
                Dim indexes As Integer

                'split string by "," into substrings
                aSplit = chks.Split(",")

                ReDim aResult(-1)

                For indexes = 0 To aSplit.Length - 1
                    'redimension the array
                    ReDim Preserve aResult(aResult.Length)
                    aResult(aResult.Length - 1) = CInt(aSplit(indexes))
                Next indexes

            Else
                ReDim aResult(-1)
                ReDim Preserve aResult(aResult.Length)
                aResult(aResult.Length - 1) = CInt(chks)
            End If


        End If

        If aResult.Count > 0 Then
            If Request.QueryString("Action") = 2 Then
                If DeleteMaterialInDocDetail(aResult, resultText) Then
                    Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                If DeleteMaterialInDocDetail(aResult, resultText) Then
                    Response.Redirect("ReceiveFromTransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    CheckForWorkingDocument(staffID, resultText)
                End If
            End If
        End If
    End Sub

    ' UseCodeFromDocumentID And OpenPopupWindow Search Request Or TransferDoc And Create_New_Doc_Transfer_TransferWithCost--
    Protected Sub btnCreateDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim showScript As String = ""
        showScript = "window.open('SearchTranferOrRequestDocument.aspx?Action=7&RequestFormID=ReceiveFromTransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=1000,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", showScript, True)
    End Sub

    ' PrintOut Open show MenuPrint on new page report delivery ---
    Protected Sub btnPrint_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.ServerClick
        Dim showScript As String = ""
        Dim ShowCase As Integer = 0
        If docTypeProperty.IsUseCompareForm Then
            ShowCase = 1
        End If
        showScript = "window.open('Report/CRReportReceiveTransferWithCost.aspx?DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "&UseCompareForm=" & ShowCase & "','_blank','location=1,status=1,scrollbars=1,width=1000,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", showScript, True)
    End Sub

    'Search_MaterialByCodeAndName Open PopUp Search From SearchMaterial
    Protected Sub btnSearchMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchMaterial.ServerClick
        Dim showScript As String = ""
        Dim action As String = Request.QueryString("Action")

        showScript = "window.open('SearchMaterials.aspx?Action=" & Server.UrlEncode(action) & "&RequestFormID=ReceiveFromTransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", showScript, True)
    End Sub

    ' Find Class For UnitName With ShopID ---
    Protected Sub ddlUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim resultText As String = ""
        Dim selDocID As Integer = 0
        Dim selDocShopID As Integer = 0
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            selDocID = hdfDocumentID.Value
            selDocShopID = hdfDocumentShopID.Value
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                selDocID = CInt(Request.QueryString("DocumentID"))
            End If

            If (Request.QueryString("DocumentShopID")) IsNot Nothing Then
                selDocShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        If LoadNewDocument(selDocShopID, selDocID, 0, 0, resultText) Then
            UnitName(FocusControl.Price, hdfDocDetailID.Value, hdfMaterialID.Value, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
        End If
    End Sub

    ' Fild Click For Open Popup And Load PageDocumentTempate_EditMultiMaterials
    Protected Sub cmdEditMultipleDocDetail_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditMultipleDocDetail.ServerClick
        Dim showScript As String = ""

        ' The template multi-line editor is opened with Action 6 and DisplayPrice=1.
        showScript = "window.open('DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=ReceiveFromTransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DisplayPrice=1" & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", showScript, True)
    End Sub
#End Region

#Region "Private "

    ''' <summary>
    ''' Summary label spans: 9 in the normal form, 13 in the compare form with the extra transfer
    ''' column, and 12 without it.
    ''' </summary>
    Private Const COLSPAN_NORMALFORM As Integer = 9
    Private Const COLSPAN_COMPAREFORM As Integer = 13

#End Region

#Region "Enum"
    ''' <summary>
    ''' Names the field whose change triggered a refresh. The renderers and SetMaterialInControl use
    ''' it to choose where focus goes next. Initail (-1) means first display, when stored line
    ''' values are shown rather than what was typed.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

#End Region


End Class
