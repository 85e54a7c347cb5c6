' Lists the suppliers that have pending indents for the store held in Session("StoreCounter"),
' shows the indent lines of one selected supplier, and converts the checked suppliers' indents
' into purchase orders. On the first request the page copies inventory decimal settings into
' hidden fields, binds the supplier repeater, selects its first supplier and loads that supplier's
' lines into the detail repeater. Selection state travels between browser and server in hidden
' fields: hidSelectedSupplier picks the supplier, hdnIndex picks the row to focus, and hdnslno
' decides whether the purchase details panel opens. Saving queries each checked supplier's lines
' again, builds one conversion object per supplier plus one flat delete list, and passes both to
' UpdateIndentConversion in a single call. It then rebinds the page through FillRepeater. Failures
' are logged and reported through the client ShowError script.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class PharmacyStore_IndentConversion
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager1 As ScriptManager
    Protected WithEvents updateProgress1 As UpdateProgress
    ''' <summary>
    ''' Hidden fields carry the decimal places for amounts and totals to client script; they are
    ''' filled once, on the first request, by GetDecimalInformationToHiddenFields.
    ''' </summary>
    Protected WithEvents hidAmtDecimal As HtmlInputHidden
    Protected WithEvents hidTotalDecimal As HtmlInputHidden
    Protected WithEvents hdnIndex As HtmlInputHidden
    Protected WithEvents hdnHighlightSlno As HtmlInputHidden
    Protected WithEvents rptList As Repeater
    Protected WithEvents div2 As HtmlGenericControl
    Protected WithEvents btnCloseRemarks As ImageButton
    Protected WithEvents txtdelivery As HtmlInputText
    Protected WithEvents txtpayment As HtmlInputText
    Protected WithEvents txtremarks As HtmlTextArea
    Protected WithEvents txtdispatch As HtmlInputText
    Protected WithEvents cmdSave As HtmlInputButton
    Protected WithEvents divAddPurchaseOrder As HtmlGenericControl
    Protected WithEvents divpurchasemain As HtmlGenericControl
    Protected WithEvents hdnMode As HtmlInputHidden
    Protected WithEvents RPTindentdetails As Repeater
    Protected WithEvents hidDecimalRound As HtmlInputHidden
    Protected WithEvents hidid As HtmlInputHidden
    Protected WithEvents hdnslno As HtmlInputHidden
    Protected WithEvents hidSelectedSupplier As HtmlInputHidden
    Protected WithEvents BTNshowDetails As HtmlInputButton
    Protected WithEvents cmdClose As Button
    Protected WithEvents cmdSavenew As HtmlInputButton
    Protected WithEvents cmdhide As HtmlInputButton
    Protected WithEvents chkitemselect As HtmlInputCheckBox
    Protected WithEvents BtnViewTerms As HtmlInputButton
    Protected WithEvents Div4 As HtmlGenericControl
    Protected WithEvents UpdatePanel1 As UpdatePanel
    Protected WithEvents form1 As HtmlForm

    ''' <summary>
    ''' One helper instance per request, used for the session check, log writing, date conversion
    ''' and registering client scripts.
    ''' </summary>
    Dim objGenFun As New GenFunction
#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, before any Session value is read.
        objGenFun.CheckSession()
        ' Data is bound only on the first request; on postbacks the repeaters come back from view
        ' state, so checkbox and hidden field values posted by the browser are still there when
        ' the button handlers read them.
        If Me.Page.IsPostBack = False Then
            Try
                Dim bllPharmacyStore As New PharmacyStoreBLL
                Dim dtInv As DataTable = bllPharmacyStore.GetInventorySettingsForHospital
                ' Row 0 is read without a row count check; an empty settings table throws, the
                ' exception is logged, and both repeaters stay unbound. This field gets
                ' HON_DECIMAL as it is, without the fallback of 2 that hidTotalDecimal gets.
                hidDecimalRound.Value = dtInv.Rows(0).Item("HON_DECIMAL")
                GetDecimalInformationToHiddenFields()
                FillRepeater()

            Catch ex As Exception
                objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        End If
    End Sub
#End Region
#Region "Helper Functions"

    ''' <summary>
    ''' Queries the settings again and fills the two decimal hidden fields, using 4 for amounts and
    ''' 2 for totals when a setting is blank. A DBNull value converts to an empty string, so a null
    ''' setting also takes the default. Returns False only after logging an exception.
    ''' </summary>
    Private Function GetDecimalInformationToHiddenFields() As Boolean
        Try
            Dim bllPharmacyStore As New PharmacyStoreBLL
            Dim dtInv As DataTable = bllPharmacyStore.GetInventorySettingsForHospital
            ' Example: a HON_INVENTORYDECIMAL of "   " trims to length 0, so hidAmtDecimal becomes
            ' 4.
            If dtInv.Rows(0).Item("HON_INVENTORYDECIMAL").ToString().Trim.Length > 0 Then
                hidAmtDecimal.Value = dtInv.Rows(0).Item("HON_INVENTORYDECIMAL")
            Else
                hidAmtDecimal.Value = 4
            End If
            If dtInv.Rows(0).Item("HON_DECIMAL").ToString().Trim.Length > 0 Then
                hidTotalDecimal.Value = dtInv.Rows(0).Item("HON_DECIMAL")
            Else
                hidTotalDecimal.Value = 2
            End If


            GetDecimalInformationToHiddenFields = True
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            GetDecimalInformationToHiddenFields = False
        End Try
    End Function

    ''' <summary>
    ''' Binds the supplier list for the session store. When there are rows, it selects the first
    ''' row's supplier, sets the focus index to 0 and loads that supplier's lines. When there are
    ''' none, it binds an empty list and disables saving.
    ''' </summary>
    Private Sub FillRepeater()
        Dim objPharBLL As PharmacyStoreBLL = New PharmacyStoreBLL()
        Dim objINDENTList As DataTable = New DataTable()
        Dim strStoreCode As String = ""
        Try
            strStoreCode = Session("StoreCounter")
            objINDENTList = objPharBLL.GetINDENTStoConvert(strStoreCode)
            If (objINDENTList.Rows.Count > 0) Then
                rptList.DataSource = objINDENTList
                rptList.DataBind()
                ' If the first supplier code is null, nothing is selected and the detail repeater
                ' is cleared, but saving stays enabled because at least one supplier row exists.
                If Not IsDBNull(objINDENTList.Rows(0)("su_code")) Then
                    hidSelectedSupplier.Value = Trim(objINDENTList.Rows(0)("su_code"))
                    hdnIndex.Value = 0
                    FillDetailsRepeater()
                Else
                    hidSelectedSupplier.Value = ""
                    RPTindentdetails.DataSource = Nothing
                    RPTindentdetails.DataBind()
                End If
                cmdSavenew.Disabled = False

            Else
                InitializeSupplierRepeater()
                cmdSavenew.Disabled = True
            End If

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            objGenFun.RunScript(Me, "ShowError('Error','Failed to Load Supplier Details.');", False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the lines of the supplier in hidSelectedSupplier into RPTindentdetails. It then marks
    ''' that supplier's row in rptList, sets the panel heading, and focuses the checkbox of the row
    ''' at hdnIndex. rptList must already be bound, because the rows are looked up by their
    ''' controls.
    ''' </summary>
    Private Sub FillDetailsRepeater()
        Dim objPharBLL As PharmacyStoreBLL = New PharmacyStoreBLL()
        Dim objINDENTList As DataTable = New DataTable()
        Dim strStoreCode As String = ""
        Dim row As HtmlTableRow = New HtmlTableRow
        Dim strSupplierName As String = ""
        Dim i As Integer
        Try
            strStoreCode = Session("StoreCounter")
            ' The NoQuotation query string chooses the query. cmdSavenew_ServerClick makes the
            ' same choice, so the detail rows line up by position with the rows that are saved.
            If Request("NoQuotation") = "Y" Then
                objINDENTList = objPharBLL.GetINDENTSitemDetailsNoQuotation(strStoreCode, Trim(hidSelectedSupplier.Value), "")
            Else
                objINDENTList = objPharBLL.GetINDENTSitemDetails(strStoreCode, Trim(hidSelectedSupplier.Value), "")
            End If

            If (objINDENTList.Rows.Count > 0) Then
                RPTindentdetails.DataSource = objINDENTList
                RPTindentdetails.DataBind()
                ' Every supplier row gets the TableData class, and the row whose hidden code
                ' matches the selection gets the class again with rwselect added. Both codes are
                ' trimmed before they are compared.
                For i = 0 To rptList.Items.Count - 1
                    row = CType(rptList.Items(i).FindControl("rptRW"), HtmlTableRow)
                    row.Attributes.Add("class", "TableData")
                    If Trim(CType(rptList.Items(i).FindControl("hidSUCODE"), HtmlInputHidden).Value) = Trim(hidSelectedSupplier.Value) Then
                        row.Attributes.Add("class", "TableData rwselect")
                        ' The supplier name comes from the data-supplier attribute of the row's
                        ' third cell. It is put in proper case and encoded for JavaScript before
                        ' it goes into the script text.
                        objGenFun.RunScript(Me, "$('#divpurchasemain').text('Indent Details : " & HttpUtility.JavaScriptStringEncode(StrConv(row.Cells(2).Attributes("data-supplier"), VbStrConv.ProperCase)) & "');", True)
                        strSupplierName = "Add purchase details :: Supplier - " & StrConv(row.Cells(2).Attributes("data-supplier"), VbStrConv.ProperCase)
                    End If
                Next
                ' The purchase details panel opens only when hdnslno holds the selected supplier
                ' code. hdnslno is then cleared, so later detail reloads do not open the panel
                ' again. If no supplier row matched, the heading is set to an empty string.
                If Trim(hidSelectedSupplier.Value) = Trim(hdnslno.Value) Then
                    hdnslno.Value = ""
                    objGenFun.RunScript(Me, "$('#divAddPurchaseOrder').show();", False)
                    ' The prefix "Add purchase details :: Supplier - " is 35 characters long, so
                    ' supplier names longer than 25 characters go over 60. Such a heading is cut
                    ' to 57 characters plus "..." and the full text is kept as the tooltip.
                    If Len(Trim(strSupplierName)) > 60 Then
                        objGenFun.RunScript(Me, "$('#divAddPurchaseOrder').find('h3').attr('title','" & HttpUtility.JavaScriptStringEncode(Trim(strSupplierName)) & "');", False)
                        strSupplierName = Left(Trim(strSupplierName), 57) & "..."
                    End If
                    objGenFun.RunScript(Me, "$('#divAddPurchaseOrder').find('h3').text('" & HttpUtility.JavaScriptStringEncode(Trim(strSupplierName)) & "');", False)
                End If
            Else
                RPTindentdetails.DataSource = Nothing
                RPTindentdetails.DataBind()
            End If
            ' Val turns an empty or non-numeric hdnIndex into 0. An index outside rptList throws
            ' and shows the load error, even though the details are already bound.
            CType(rptList.Items(Val(hdnIndex.Value)).FindControl("chkmark"), HtmlInputCheckBox).Focus()
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            objGenFun.RunScript(Me, "ShowError('Error','Failed to load indent details.');", False)
        End Try

    End Sub
    ''' <summary>
    ''' Reloads the details for the supplier the browser put into hidSelectedSupplier, then runs the
    ''' client highlightRow script.
    ''' </summary>
    Protected Sub BTNshowDetails_ServerClick(sender As Object, e As EventArgs) Handles BTNshowDetails.ServerClick
        FillDetailsRepeater()
        objGenFun.RunScript(Me, "highlightRow(false);", True)
    End Sub

    Protected Sub cmdSavenew_ServerClick(sender As Object, e As EventArgs) Handles cmdSavenew.ServerClick
        Try
            ' The button is disabled at the start. Every exit path below, including warnings,
            ' errors and success, enables it again.
            cmdSavenew.Disabled = True
            Dim dtinditems As DataTable
            Dim isselected, isAllItemsSelected, istxn As Boolean
            Dim intsupp, intcnt, intinditems As Integer

            Dim lstIndentConvertDTO As New List(Of IndentsToConvert)
            Dim lstIndtToDelete As New List(Of IndentsToDelete)


            Dim objindentdetails As IndentsToConvert
            Dim dtorderparams As DataTable
            Dim objPharBLL As PharmacyStoreBLL
            Dim isIndentmultiselected As Boolean
            Dim lstindpurdet As List(Of IndentConversionDetailsDTO)

            Dim objInddetails As IndentConversionDetailsDTO
            Dim objindenttodelete As IndentsToDelete

            Dim objPharBLLTemp As PharmacyStoreBLL = New PharmacyStoreBLL()
            Dim rptr As Repeater
            Dim rptritem As Repeater

            ''---here we will loop the suppliers - rptList
            rptr = rptList
            ' istxn is not reset for each supplier. The "select atleast one indent" warning
            ' therefore appears only when no line has been taken for the current supplier or any
            ' earlier checked supplier.
            istxn = False
            isselected = False
            isAllItemsSelected = False
            ' Each checked supplier row gives one IndentsToConvert whose header values come from
            ' that row's hidden fields. Val turns a blank amount or payment into 0.
            For intsupp = 0 To rptr.Items.Count - 1
                If CType(rptr.Items(intsupp).FindControl("chkmark"), HtmlInputCheckBox).Checked = True Then
                    isselected = True
                    objindentdetails = New IndentsToConvert()
                    objindentdetails.Supplier = Trim(CType(rptr.Items(intsupp).FindControl("hidSUCODE"), HtmlInputHidden).Value)
                    objindentdetails.Amount = Val(Trim(CType(rptr.Items(intsupp).FindControl("hdnamt"), HtmlInputHidden).Value))
                    objindentdetails.Delivery = Trim(CType(rptr.Items(intsupp).FindControl("hiddelivery"), HtmlInputHidden).Value)
                    objindentdetails.Payment = Val(Trim(CType(rptr.Items(intsupp).FindControl("hidpayment"), HtmlInputHidden).Value))
                    objindentdetails.Remark = Trim(CType(rptr.Items(intsupp).FindControl("hidremark"), HtmlInputHidden).Value)
                    objindentdetails.Despatch = Trim(CType(rptr.Items(intsupp).FindControl("hiddespatch"), HtmlInputHidden).Value)
                    objPharBLL = New PharmacyStoreBLL
                    ' The order parameters are read once per checked supplier. If they return no
                    ' rows, both dates stay at their default values. Otherwise each date is an
                    ' offset in days from now, and a null offset means tomorrow. For example, a
                    ' psn_poexpday of 7 gives an expected date one week from now.
                    dtorderparams = objPharBLL.GetPurchaseOrderParameters(Session("StoreCounter"), Session("HoCode"))
                    If (dtorderparams.Rows.Count > 0) Then
                        If Not IsDBNull(dtorderparams.Rows(0)("psn_poexpday")) Then
                            objindentdetails.ExpectedDate = Date.Now.AddDays(dtorderparams.Rows(0)("psn_poexpday"))
                        Else
                            objindentdetails.ExpectedDate = Date.Now.AddDays(1)
                        End If
                        If Not IsDBNull(dtorderparams.Rows(0)("psn_povaliditydays")) Then
                            objindentdetails.ExpiryDate = Date.Now.AddDays(dtorderparams.Rows(0)("psn_povaliditydays"))
                        Else
                            objindentdetails.ExpiryDate = Date.Now.AddDays(1)
                        End If
                    End If
                    isIndentmultiselected = True
                    lstindpurdet = New List(Of IndentConversionDetailsDTO)
                    ' The lines are queried fresh, with the same NoQuotation choice as
                    ' FillDetailsRepeater, so the rows that are saved come from the database and
                    ' not from the rendered repeater.
                    If Request("NoQuotation") = "Y" Then
                        dtinditems = objPharBLLTemp.GetINDENTSitemDetailsNoQuotation(Trim(Session("StoreCounter")), Trim(objindentdetails.Supplier), "")
                    Else
                        dtinditems = objPharBLLTemp.GetINDENTSitemDetails(Trim(Session("StoreCounter")), Trim(objindentdetails.Supplier), "")
                    End If

                    rptritem = RPTindentdetails
                    ''----selection of indent is checked for multiple record-------------------
                    For intcnt = 0 To dtinditems.Rows.Count - 1
                        isIndentmultiselected = True
                        ' Item checkboxes are read by position, so row intcnt of RPTindentdetails
                        ' must be the same indent line as row intcnt of the freshly queried
                        ' dtinditems. The per-item check applies only when item selection mode is
                        ' on and the detail repeater holds this supplier's rows; otherwise every
                        ' indent line of the supplier is taken.
                        If (chkitemselect.Checked = True) And (RPTindentdetails.Items.Count > 0) And Trim(objindentdetails.Supplier) = Trim(hidSelectedSupplier.Value) Then
                            If CType(rptritem.Items(intcnt).FindControl("chkitemsmark"), HtmlInputCheckBox).Checked = False Then
                                isIndentmultiselected = False
                            End If
                        End If

                        If isIndentmultiselected Then

                            istxn = True
                            objInddetails = New IndentConversionDetailsDTO()
                            ' Each line that is taken also becomes an IndentsToDelete entry keyed
                            ' by supplier, item, store, indent number and order date. These
                            ' entries are gathered for all suppliers into one flat list.
                            objindenttodelete = New IndentsToDelete()
                            If Not IsDBNull(dtinditems.Rows(intcnt)("MCC_ALIAS")) Then
                                objInddetails.Category = Trim(dtinditems.Rows(intcnt)("MCC_ALIAS"))
                            End If


                            objInddetails.Supplier = Trim(objindentdetails.Supplier)
                            objindenttodelete.Supplier = objInddetails.Supplier
                            objInddetails.Item = Trim(dtinditems.Rows(intcnt)("IT_CODE"))
                            objindenttodelete.Item = objInddetails.Item
                            objInddetails.Store = Trim(dtinditems.Rows(intcnt)("st_code"))
                            objindenttodelete.Store = objInddetails.Store
                            objInddetails.IndentNum = Trim(dtinditems.Rows(intcnt)("in_no"))
                            objindenttodelete.IndentNum = objInddetails.IndentNum

                            objInddetails.ornfree = Trim(dtinditems.Rows(intcnt)("ORN_FREE"))
                            ' Missing serial, quotation and MRP values are logged and set to 0, so
                            ' the conversion goes on with those lines.
                            If IsDBNull(dtinditems.Rows(intcnt)("itn_slno")) Then
                                objGenFun.AddToLogFile("Indent conversion - itn_slno is null", Nothing, "", "")
                                objInddetails.ITNslno = 0
                            Else
                                objInddetails.ITNslno = dtinditems.Rows(intcnt)("itn_slno")
                            End If

                            If IsDBNull(dtinditems.Rows(intcnt)("qu_no")) Then
                                objGenFun.AddToLogFile("Indent conversion - qu_no is null", Nothing, "", "")
                                objInddetails.QuotationNum = 0
                            Else
                                objInddetails.QuotationNum = dtinditems.Rows(intcnt)("qu_no")
                            End If
                            If IsDBNull(dtinditems.Rows(intcnt)("quc_slno")) Then
                                objGenFun.AddToLogFile("Indent conversion - quc_slno is null", Nothing, "", "")
                                objInddetails.quc_slno = 0
                            Else
                                objInddetails.quc_slno = dtinditems.Rows(intcnt)("quc_slno")
                            End If
                            If IsDBNull(dtinditems.Rows(intcnt)("ITN_MRP")) Then
                                objGenFun.AddToLogFile("Indent conversion - ITN_MRP is null", Nothing, "", "")
                                objInddetails.MRP = 0
                            Else
                                objInddetails.MRP = dtinditems.Rows(intcnt)("ITN_MRP")
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("TX_CODE")) Then
                                objInddetails.Tax = Trim(dtinditems.Rows(intcnt)("TX_CODE"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ITN_STRIP")) Then
                                objInddetails.StripQty = Trim(dtinditems.Rows(intcnt)("ITN_STRIP"))
                            End If
                            ' A missing purchase or free quantity type stops the whole save before
                            ' UpdateIndentConversion is called, so nothing is written. The warning
                            ' names the item by itc_desc.
                            If IsDBNull(dtinditems.Rows(intcnt)("ITC_PURTYPE")) Then
                                objGenFun.RunScript(Me, "ShowError('Warning','Purchase quantity type not set for " & HttpUtility.JavaScriptStringEncode(Convert.ToString(dtinditems.Rows(intcnt)("itc_desc"))) & "');", True)
                                cmdSavenew.Disabled = False
                                Exit Sub
                            Else
                                objInddetails.PurchaseType = Trim(dtinditems.Rows(intcnt)("ITC_PURTYPE"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ITC_FRETYPE")) Then
                                objInddetails.FreeType = Trim(dtinditems.Rows(intcnt)("ITC_FRETYPE"))
                            Else
                                objGenFun.RunScript(Me, "ShowError('Warning','Free quantity type not set for " & HttpUtility.JavaScriptStringEncode(Convert.ToString(dtinditems.Rows(intcnt)("itc_desc"))) & "');", True)
                                cmdSavenew.Disabled = False
                                Exit Sub
                            End If
                            If IsDBNull(dtinditems.Rows(intcnt)("ITN_MRP")) Then
                                objGenFun.AddToLogFile("Indent conversion - ITN_MRP is null", Nothing, "", "")
                                objInddetails.MRP = 0
                            Else
                                objInddetails.MRP = dtinditems.Rows(intcnt)("ITN_MRP")
                            End If
                            ' A null original MRP gives 0; any other value is trimmed and
                            ' converted to Double.
                            objInddetails.OrgMRP = If(IsDBNull(dtinditems.Rows(intcnt)("ITN_ORIGINALMRP")), 0, CDbl(Trim(dtinditems.Rows(intcnt)("ITN_ORIGINALMRP"))))
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ITN_PACK")) Then
                                objInddetails.PackQty = Trim(dtinditems.Rows(intcnt)("ITN_PACK"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("inc_slno")) Then
                                objInddetails.INCslno = Trim(dtinditems.Rows(intcnt)("inc_slno"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ORN_PHQOH")) Then
                                objInddetails.PHQOH = Trim(dtinditems.Rows(intcnt)("ORN_PHQOH"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ORN_QOH")) Then
                                objInddetails.QOH = Trim(dtinditems.Rows(intcnt)("ORN_QOH"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ORN_REORDER")) Then
                                objInddetails.Reorder = Trim(dtinditems.Rows(intcnt)("ORN_REORDER"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("ORN_MANUAL")) Then
                                objInddetails.OrderManual = Trim(dtinditems.Rows(intcnt)("ORN_MANUAL"))
                            End If
                            If Not IsDBNull(dtinditems.Rows(intcnt)("pdN_RATE")) Then
                                objInddetails.Rate = Trim(dtinditems.Rows(intcnt)("pdN_RATE"))
                            End If
                            ' or_Date is formatted as dd/MM/yyyy and parsed back into ORDdate. A
                            ' failed parse throws, and the user sees "Save Failed".
                            If Not objGenFun.ConvertToDate(objGenFun.GetDateString(dtinditems.Rows(intcnt)("or_Date"), "dd/MM/yyyy"), objInddetails.ORDdate, "dd/MM/yyyy") Then
                                Throw New Exception("Date Conversion Error for or_Date")
                            End If
                            objindenttodelete.OrdDate = objInddetails.ORDdate

                            ' Lines with the same item code for one supplier are merged: earlier
                            ' entries are removed and their OrderManual is added to the new
                            ' line's. For example, lines with 10 and 5 give one entry with 15 that
                            ' keeps the later line's other fields. The delete list still gets one
                            ' entry per line.
                            If lstindpurdet.Count > 0 Then
                                Dim Todelete As New List(Of IndentConversionDetailsDTO)
                                For Each IndentTemp As IndentConversionDetailsDTO In lstindpurdet
                                    If (IndentTemp.Item = objInddetails.Item) Then
                                        objInddetails.OrderManual = Val(objInddetails.OrderManual) + Val(IndentTemp.OrderManual)
                                        Todelete.Add(IndentTemp)
                                    End If
                                Next
                                For Each itmp As IndentConversionDetailsDTO In Todelete
                                    lstindpurdet.Remove(itmp)
                                Next
                            End If

                            lstindpurdet.Add(objInddetails)
                            lstIndtToDelete.Add(objindenttodelete)
                        End If

                    Next intcnt
                    rptritem = Nothing
                    If istxn = False Then
                        objGenFun.RunScript(Me, "ShowError('Warning','Please select atleast one indent');", True)
                        cmdSavenew.Disabled = False
                        Exit Sub
                    End If
                    ' The merged line list is attached to the supplier only after every line
                    ' passed the checks above.
                    objindentdetails.DetailsList = lstindpurdet
                    lstIndentConvertDTO.Add(objindentdetails)
                End If
            Next intsupp
            ' No supplier checkbox was ticked, so nothing was built and the save stops here.
            If isselected = False Then
                objGenFun.RunScript(Me, "ShowError('Warning','Please select atleast one supplier');", True)
                cmdSavenew.Disabled = False
                Exit Sub

            End If

            Dim boolResult As Boolean = False
            ' A single call passes every supplier's conversion data together with all delete
            ' entries. A False result is turned into an exception, so it ends in the same logged
            ' "Save Failed" path.
            boolResult = objPharBLLTemp.UpdateIndentConversion(lstIndentConvertDTO, Trim(Session("StoreCounter")), lstIndtToDelete)

            If (Not boolResult) Then
                cmdSavenew.Disabled = False
                Throw New Exception("Found error in SAVE DAL")
            End If
            cmdSavenew.Disabled = False

            ' After a successful save, the detail list is cleared and item selection mode is
            ' turned off on both server and client. The supplier list is then rebound, which
            ' reselects the first remaining supplier.
            RPTindentdetails.DataSource = Nothing
            RPTindentdetails.DataBind()

            objGenFun.RunScript(Me, "ShowError('Info','Saved Successfully');", False)
            chkitemselect.Checked = False
            objGenFun.RunScript(Me, "HideCheckBox();", False)
            FillRepeater()
            rptr = Nothing
        Catch ex As Exception
            cmdSavenew.Disabled = False
            objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            objGenFun.RunScript(Me, "ShowError('Error','Save Failed');", False)
        End Try


    End Sub

    ''' <summary>
    ''' Binds an empty table with the supplier columns, so the repeater shows no rows. Always
    ''' returns True.
    ''' </summary>
    Private Function InitializeSupplierRepeater() As Boolean
        Dim table As DataTable = New DataTable()
        table.Columns.Add("su_code")
        table.Columns.Add("suc_name")
        table.Columns.Add("amt")
        rptList.DataSource = table
        rptList.DataBind()
        Return True
    End Function

    ''' <summary>
    ''' Clears the detail list only when item selection mode is on; otherwise the postback changes
    ''' nothing.
    ''' </summary>
    Protected Sub cmdhide_ServerClick(sender As Object, e As EventArgs) Handles cmdhide.ServerClick
        If chkitemselect.Checked = True Then
            RPTindentdetails.DataSource = Nothing
            RPTindentdetails.DataBind()
        End If
    End Sub

#End Region

End Class
