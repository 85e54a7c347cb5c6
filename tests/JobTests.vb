''' <summary>
''' One test a job of the Indent Conversion page, through the running site.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' Resolved against PageClient.Site, so the site must run there; RuleTests opens the same page.
    ''' </summary>
    Private Const PagePath As String = "PharmacyStore/IndentConversion.aspx"

    <Fact>
    Public Sub OpenListsTheSuppliersAndTheFirstSuppliersLines()
        ' SU1's amount is 10 × 18.5 = 185 and SU2's is 4 × 42.25 = 169. Acme Pharma Distributors
        ' (SU1) sorts first by name, so its lines are the ones listed. AddStore first clears TJ1's
        ' rows, so reruns start from the same data.
        AddStore("TJ1", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "IT2", "SU2", 12, 4, 42.25})
        Dim objPage As New PageClient("TJ1", "H01")
        objPage.Open(PagePath)
        ' H01 rounds amounts to 2 places and rates to 3.
        Assert.Matches("rwselect""[^>]*data-sucode=""SU1""[\s\S]*Acme Pharma Distributors[\s\S]*\s185.00\s[\s\S]*City Medicals[\s\S]*\s169.00\s", objPage.Html)
        Assert.Contains("Indent Details : Acme Pharma Distributors", objPage.Html)
        ' IT1's line shows its tax description and the rate 18.5 at three places.
        Assert.Matches("Paracetamol 500Mg Tab[\s\S]*GST 5%[\s\S]*\s10.00\s[\s\S]*\s18.500\s", objPage.Html)
        ' Amoxicillin is SU2's item, which is not listed until SU2 is chosen.
        Assert.DoesNotContain("Amoxicillin", objPage.Html)

        ' A store with settings but no pending lines.
        AddStore("TJ1E", 7, 30)
        objPage = New PageClient("TJ1E", "H01")
        objPage.Open(PagePath)
        Assert.DoesNotContain("rwselect", objPage.Html)
        Assert.Matches("id=""cmdSavenew""[^>]*disabled", objPage.Html)

        ' A blank store fails the session check. HttpClient follows the redirect, so Open returns
        ' the sign-in form with its txtStore field.
        objPage = New PageClient("", "")
        Assert.Contains("txtStore", objPage.Open(PagePath))
    End Sub

    <Fact>
    Public Sub ChoosingASupplierListsItsLines()
        AddStore("TJ2", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "IT2", "SU2", 12, 4, 42.25})
        Dim objPage As New PageClient("TJ2", "H01")
        objPage.Open(PagePath)
        ' The posted hidden fields name the chosen supplier. SU2 is the second row, because City
        ' Medicals sorts after Acme.
        objPage.PostBack("BTNshowDetails", New Dictionary(Of String, String) From {{"hidSelectedSupplier", "SU2"}, {"hdnIndex", "1"}, {"hdnHighlightSlno", "2"}})
        ' The selected-row marker moves to SU2's row.
        Assert.Matches("rwselect""[^>]*data-sucode=""SU2""", objPage.Html)
        Assert.Contains("Indent Details : City Medicals", objPage.Html)
        Assert.Contains("Amoxicillin 250Mg Cap", objPage.Html)
        Assert.DoesNotContain("Paracetamol", objPage.Html)
    End Sub

    <Fact>
    Public Sub AddPurchaseDetailsOpensTheDialogAndTheOrderKeepsThem()
        Dim strTitle As String = "Add purchase details :: Supplier - Northern Hospital And Surgical Pharmaceutical Distributors Private Limited"
        ' The name is stored as the upper-cased title from position 36, the first letter after
        ' "Supplier - ". The title asserted below only matches if the page turns it back into
        ' capitalised words. ON CONFLICT lets reruns reuse the row.
        Table("INSERT INTO supplier VALUES ('SULONG', @p0) ON CONFLICT DO NOTHING", UCase(Mid(strTitle, 36)))
        AddStore("TJ3", 7, 30, {"I1", "IT1", "SULONG", 11, 10, 18.5})
        Dim objPage As New PageClient("TJ3", "H01")
        objPage.Open(PagePath)
        objPage.PostBack("BTNshowDetails", New Dictionary(Of String, String) From {{"hidSelectedSupplier", "SULONG"}, {"hdnslno", "SULONG"}})
        Assert.Contains("$('#divAddPurchaseOrder').show();", objPage.Html)
        Assert.Contains("find('h3').attr('title','" & strTitle & "');", objPage.Html)
        ' Left 57 keeps "Add purchase details :: Supplier - Northern Hospital And " with its
        ' trailing space, and "..." marks the cut. The full title stays in the title attribute.
        Assert.Contains("find('h3').text('" & Left(strTitle, 57) & "...');", objPage.Html)

        ' The dialog's OK keeps its fields in the supplier row, which the save posts.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SULONG", "chkmark"), "on"},
            {objPage.SupplierField("SULONG", "hiddelivery"), "IN 3 DAYS"}, {objPage.SupplierField("SULONG", "hidpayment"), "450"},
            {objPage.SupplierField("SULONG", "hidremark"), "Urgent"}, {objPage.SupplierField("SULONG", "hiddespatch"), "COURIER"}})
        Dim dtOrder As DataTable = Table("SELECT su_code, delivery, payment, remark, despatch FROM purchase_order WHERE st_code = 'TJ3'")
        ' Single fails unless exactly one order was written. The payment posted as 450 comes back
        ' as 450.0000 from its column.
        Assert.Equal({"SULONG", "IN 3 DAYS", "450.0000", "Urgent", "COURIER"}, dtOrder.Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub SaveMakesOneOrderPerTickedSupplierAndTakesItsLinesOff()
        ' SU1's lines come to 10 × 18.5 + 5 × 18.5 + 2 × 42.25 = 185 + 92.5 + 84.5 = 362. SU2's
        ' one line must stay untouched.
        AddStore("TJ4", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I2", "IT1", "SU1", 11, 5, 18.5},
                 {"I2", "IT2", "SU1", 11, 2, 42.25}, {"I2", "IT3", "SU2", 12, 3, 28})
        Dim objPage As New PageClient("TJ4", "H01")
        objPage.Open(PagePath)
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SU1", "chkmark"), "on"}})
        Assert.Contains("ShowError('Info','Saved Successfully');", objPage.Html)
        Assert.DoesNotContain("data-sucode=""SU1""", objPage.Html)
        Assert.Contains("data-sucode=""SU2""", objPage.Html)

        ' Dates are read as days from today: 7 comes from the store's first PO setting and 30 from
        ' its second.
        Dim dtOrder As DataTable = Table("SELECT po_no, su_code, amount, expected_date::date - current_date AS expected, expiry_date::date - current_date AS expiry FROM purchase_order WHERE st_code = 'TJ4'")
        ' Skip(1) drops po_no, which the database assigns.
        Assert.Equal({"SU1", "362.0000", "7", "30"}, dtOrder.Rows.Cast(Of DataRow).Single().ItemArray.Skip(1).Select(Function(v) v.ToString()))
        ' The two lines of IT1 become one, their manual quantities summed.
        Dim dtLines As DataTable = Table("SELECT it_code, order_manual FROM purchase_order_line WHERE po_no = @p0 ORDER BY it_code", dtOrder.Rows(0)("po_no"))
        ' For IT1, 10 + 5 = 15.
        Assert.Equal({"IT1 15.000", "IT2 2.000"}, dtLines.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1).ToString()))
        ' All three of SU1's pending lines are gone.
        Assert.Equal({"SU2"}, Table("SELECT su_code FROM pending_indent WHERE st_code = 'TJ4'").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
    End Sub

    <Fact>
    Public Sub ItemWiseSelectionSavesOnlyTheTickedLines()
        AddStore("TJ5", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "IT2", "SU1", 11, 2, 42.25}, {"I1", "IT3", "SU1", 11, 3, 28}, {"I2", "IT1", "SU2", 12, 4, 18.5})
        Dim objPage As New PageClient("TJ5", "H01")
        objPage.Open(PagePath)
        ' Posting cmdhide with chkitemselect ticked switches to choosing lines one by one. The
        ' switch alone renders no line tick boxes.
        objPage.PostBack("cmdhide", New Dictionary(Of String, String) From {{"chkitemselect", "on"}})
        Assert.DoesNotContain("$chkitemsmark", objPage.Html)
        ' Listing SU1's lines renders the tick boxes that the save posts.
        objPage.PostBack("BTNshowDetails", New Dictionary(Of String, String) From {{"hidSelectedSupplier", "SU1"}})
        ' The ticks are SU1's lines; SU2, ticked but not shown, gives all its lines.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SU1", "chkmark"), "on"},
            {objPage.SupplierField("SU2", "chkmark"), "on"}, {"RPTindentdetails$ctl02$chkitemsmark", "on"}})
        Assert.Contains("ShowError('Info','Saved Successfully');", objPage.Html)
        Assert.Contains("HideCheckBox();", objPage.Html)
        ' ctl02 is SU1's second line, IT2, since lines are ordered by indent and serial number.
        ' SU2 adds its whole line.
        Assert.Equal({"I1 IT2", "I2 IT1"}, Table("SELECT in_no, it_code FROM purchase_order_line WHERE st_code = 'TJ5' ORDER BY in_no").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
        ' SU1's unticked IT1 and IT3 stay pending.
        Assert.Equal(2, Table("SELECT 1 FROM pending_indent WHERE st_code = 'TJ5'").Rows.Count)
    End Sub
End Class
