''' <summary>
''' The rules, branches and error paths of the page that the jobs rest on.
''' </summary>
Public Class RuleTests
    Private Const PagePath As String = "PharmacyStore/IndentConversion.aspx"

    <Fact>
    Public Sub Save_WarnsAndSavesNothing_WithNoSupplierOrIndentTickedOrAnItemWithNoPurchaseType()
        ' GAUZE ROLL is inserted with a NULL column: the missing purchase type that the warning
        ' below names. ON CONFLICT lets reruns reuse the row.
        Table("INSERT INTO item VALUES ('ITNOPUR', 'GAUZE ROLL', 'DRS', 'T5', NULL, 'NOS') ON CONFLICT DO NOTHING")
        AddStore("TR1", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "ITNOPUR", "SU2", 12, 4, 9})
        Dim objPage As New PageClient("TR1", "H01")
        objPage.Open(PagePath)
        ' No tick is posted at all, so the supplier check fails first.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String))
        Assert.Contains("ShowError('Warning','Please select atleast one supplier');", objPage.Html)
        ' With item-wise selection on and SU1 ticked but no line ticked, the indent check fails
        ' instead.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{"chkitemselect", "on"}, {objPage.SupplierField("SU1", "chkmark"), "on"}})
        Assert.Contains("ShowError('Warning','Please select atleast one indent');", objPage.Html)
        ' SU1's lines are good, but SU2's item stops the whole save.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{"chkitemselect", Nothing}, {objPage.SupplierField("SU2", "chkmark"), "on"}})
        Assert.Contains("ShowError('Warning','Purchase quantity type not set for GAUZE ROLL');", objPage.Html)
        ' chkitemselect sent as Nothing is left out of the post, so whole suppliers were chosen.
        ' The warning stopped the save before any write, including SU1's good lines.
        Assert.Equal(0, Table("SELECT 1 FROM purchase_order WHERE st_code = 'TR1'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Save_DatesFallBackToOneDay_WhenTheStoreSettingsAreNull()
        ' Both PO settings are stored as null.
        AddStore("TR2", Nothing, Nothing, {"I1", "IT1", "SU1", 11, 10, 18.5})
        Dim objPage As New PageClient("TR2", "H01")
        objPage.Open(PagePath)
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SU1", "chkmark"), "on"}})
        Dim dtOrder As DataTable = Table("SELECT expected_date::date - current_date, expiry_date::date - current_date FROM purchase_order WHERE st_code = 'TR2'")
        ' With null settings, both dates land one day after today.
        Assert.Equal({"1", "1"}, dtOrder.Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub NoQuotation_ListsAndSavesOnlyTheLinesWithoutAQuotation()
        ' IT2's quotation is Nothing, so its qu_no is null.
        AddStore("TR3", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "IT2", "SU1", Nothing, 2, 42.25})
        Dim objPage As New PageClient("TR3", "H01")
        ' NoQuotation=Y lists only lines whose qu_no is null, so IT1, with quotation 11, is
        ' hidden.
        objPage.Open(PagePath & "?NoQuotation=Y")
        Assert.Contains("Amoxicillin 250Mg Cap", objPage.Html)
        Assert.DoesNotContain("Paracetamol", objPage.Html)
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SU1", "chkmark"), "on"}})
        ' Although SU1 is ticked as a whole, only its listed line is saved, and IT1 stays pending.
        Assert.Equal("IT2", Table("SELECT it_code FROM purchase_order_line WHERE st_code = 'TR3'").Rows.Cast(Of DataRow).Single()(0))
        Assert.Equal("IT1", Table("SELECT it_code FROM pending_indent WHERE st_code = 'TR3'").Rows.Cast(Of DataRow).Single()(0))
    End Sub

    <Fact>
    Public Sub Save_RollsBackAndLogs_WhenTheDatabaseRefusesAStatement()
        AddStore("TR4", 7, 30, {"I1", "IT1", "SU1", 11, 10, 18.5}, {"I1", "IT2", "SU2", 12, 2, 42.25})
        ' The path takes the site's App_Data, where AddToLogFile writes, to be under src, two
        ' folders above the test's base directory.
        Dim strLog As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "App_Data", "ErrorLog.txt")
        ' Only text added after this length is searched, so earlier entries cannot satisfy the
        ' check.
        Dim intLogLength As Integer = If(IO.File.Exists(strLog), IO.File.ReadAllText(strLog).Length, 0)
        Dim objPage As New PageClient("TR4", "H01")
        objPage.Open(PagePath)
        ' SU1's order is written first; SU2's remark is longer than its column.
        objPage.PostBack("cmdSavenew", New Dictionary(Of String, String) From {{objPage.SupplierField("SU1", "chkmark"), "on"},
            {objPage.SupplierField("SU2", "chkmark"), "on"}, {objPage.SupplierField("SU2", "hidremark"), StrDup(600, "x")}})
        Assert.Contains("ShowError('Error','Save Failed');", objPage.Html)
        ' SU1's order was written before SU2's failed, yet it is rolled back with the rest. So no
        ' order exists, and both pending lines remain.
        Assert.Equal(0, Table("SELECT 1 FROM purchase_order WHERE st_code = 'TR4'").Rows.Count)
        Assert.Equal(2, Table("SELECT 1 FROM pending_indent WHERE st_code = 'TR4'").Rows.Count)
        ' The database's "value too long" message reaches the log through the logged exception
        ' text.
        Assert.Contains("value too long", IO.File.ReadAllText(strLog).Substring(intLogLength))
    End Sub
End Class
