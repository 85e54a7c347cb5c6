Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The pharmacy store's data: settings, pending indent lines and the purchase orders made
    ''' from them, in the PostgreSQL database named by the "Pharmacy" connection string.
    ''' </summary>
    Public Class PharmacyStoreBLL

        Private Const ItemDetailsSql As String =
            "SELECT i.mcc_alias, p.or_date, i.itc_desc, p.su_code, p.it_code, p.st_code, p.in_no, p.itn_slno, p.inc_slno, " &
            "p.qu_no, p.quc_slno, i.tx_code, t.txc_desc, p.itn_strip, p.itn_pack, i.itc_purtype, i.itc_fretype, p.itn_mrp, " &
            "p.itn_originalmrp, p.orn_phqoh, p.orn_qoh, p.orn_reorder, p.orn_manual, p.orn_free, p.pdn_rate " &
            "FROM pending_indent p JOIN item i ON i.it_code = p.it_code LEFT JOIN tax t ON t.tx_code = i.tx_code " &
            "WHERE p.st_code = @p0 AND p.su_code = @p1 AND (@p2 = '' OR p.it_code = @p2) AND p.qu_no IS "

        ''' <summary>
        ''' HON_DECIMAL and HON_INVENTORYDECIMAL of the hospital in the session (HoCode).
        ''' </summary>
        Public Function GetInventorySettingsForHospital() As DataTable
            Return GetTable("SELECT hon_decimal, hon_inventorydecimal FROM hospital_settings WHERE ho_code = @p0",
                            Trim(HttpContext.Current.Session("HoCode")))
        End Function

        ''' <summary>
        ''' One row per supplier with pending indent lines in the store, with their total value.
        ''' </summary>
        Public Function GetINDENTStoConvert(ByVal strStoreCode As String) As DataTable
            Return GetTable("SELECT s.su_code, s.suc_name, SUM(p.orn_manual * p.pdn_rate) AS amt, s.poc_delivery " &
                            "FROM pending_indent p JOIN supplier s ON s.su_code = p.su_code WHERE p.st_code = @p0 " &
                            "GROUP BY s.su_code, s.suc_name, s.poc_delivery ORDER BY s.suc_name", strStoreCode)
        End Function

        ''' <summary>
        ''' The supplier's pending lines in the store that have a quotation; a non-blank item code
        ''' narrows them to that item.
        ''' </summary>
        Public Function GetINDENTSitemDetails(ByVal strStoreCode As String, ByVal strSupplierCode As String, ByVal strItemCode As String) As DataTable
            Return GetTable(ItemDetailsSql & "NOT NULL ORDER BY p.in_no, p.itn_slno", strStoreCode, strSupplierCode, strItemCode)
        End Function

        ''' <summary>
        ''' As GetINDENTSitemDetails, for the lines that have no quotation.
        ''' </summary>
        Public Function GetINDENTSitemDetailsNoQuotation(ByVal strStoreCode As String, ByVal strSupplierCode As String, ByVal strItemCode As String) As DataTable
            Return GetTable(ItemDetailsSql & "NULL ORDER BY p.in_no, p.itn_slno", strStoreCode, strSupplierCode, strItemCode)
        End Function

        Public Function GetPurchaseOrderParameters(ByVal strStoreCode As String, ByVal strHospitalCode As String) As DataTable
            Return GetTable("SELECT psn_poexpday, psn_povaliditydays FROM po_settings WHERE st_code = @p0 AND ho_code = @p1",
                            Trim(strStoreCode), Trim(strHospitalCode))
        End Function

        ''' <summary>
        ''' In one transaction writes a purchase order per entry with a line per DetailsList entry,
        ''' and takes each listed indent line off the pending ones. False, with nothing written and
        ''' the error logged, when a statement fails.
        ''' </summary>
        Public Function UpdateIndentConversion(ByVal lstOrders As List(Of IndentsToConvert), ByVal strStoreCode As String, ByVal lstToDelete As List(Of IndentsToDelete)) As Boolean
            Try
                Using con As New NpgsqlConnection(ConnectionString)
                    con.Open()
                    ' Disposing the transaction before its Commit rolls it back.
                    Using trn As NpgsqlTransaction = con.BeginTransaction()
                        For Each objOrder As IndentsToConvert In lstOrders
                            Dim intPoNo As Integer = NewCommand(con, "INSERT INTO purchase_order (st_code, su_code, amount, delivery, payment, remark, despatch, expected_date, expiry_date) " &
                                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8) RETURNING po_no",
                                strStoreCode, objOrder.Supplier, objOrder.Amount, objOrder.Delivery, objOrder.Payment, objOrder.Remark, objOrder.Despatch, objOrder.ExpectedDate, objOrder.ExpiryDate).ExecuteScalar()
                            For Each objLine As IndentConversionDetailsDTO In objOrder.DetailsList
                                NewCommand(con, "INSERT INTO purchase_order_line (po_no, it_code, category, st_code, in_no, itn_slno, qu_no, quc_slno, inc_slno, tx_code, mrp, org_mrp, " &
                                    "strip_qty, pack_qty, purchase_type, free_type, phqoh, qoh, reorder, order_manual, free_qty, rate, ord_date) " &
                                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22)",
                                    intPoNo, objLine.Item, objLine.Category, objLine.Store, objLine.IndentNum, objLine.ITNslno, objLine.QuotationNum, objLine.quc_slno, objLine.INCslno,
                                    objLine.Tax, objLine.MRP, objLine.OrgMRP, objLine.StripQty, objLine.PackQty, objLine.PurchaseType, objLine.FreeType, objLine.PHQOH, objLine.QOH,
                                    objLine.Reorder, objLine.OrderManual, objLine.ornfree, objLine.Rate, objLine.ORDdate).ExecuteNonQuery()
                            Next
                        Next
                        For Each objDelete As IndentsToDelete In lstToDelete
                            NewCommand(con, "DELETE FROM pending_indent WHERE st_code = @p0 AND su_code = @p1 AND it_code = @p2 AND in_no = @p3 AND or_date = @p4",
                                       objDelete.Store, objDelete.Supplier, objDelete.Item, objDelete.IndentNum, objDelete.OrdDate).ExecuteNonQuery()
                        Next
                        trn.Commit()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Dim objGenFun As New GenFunction
                objGenFun.AddToLogFile("Method : UpdateIndentConversion , Exception: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

        Private ReadOnly Property ConnectionString As String
            Get
                Return Configuration.ConfigurationManager.ConnectionStrings("Pharmacy").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' A command whose values are bound in order to @p0, @p1, ...; Nothing is sent as NULL.
        ''' </summary>
        Private Function NewCommand(ByVal con As NpgsqlConnection, ByVal strSql As String, ByVal ParamArray arrValues() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(strSql, con)
            For i As Integer = 0 To arrValues.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(arrValues(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Function GetTable(ByVal strSql As String, ByVal ParamArray arrValues() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConnectionString)
                Using adp As New NpgsqlDataAdapter(NewCommand(con, strSql, arrValues))
                    adp.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

    End Class

End Namespace
