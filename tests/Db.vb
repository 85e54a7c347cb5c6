''' <summary>
''' The tests' own rows in the site's database. Each test uses a store of its own, of hospital
''' H01, with the sample suppliers SU1 (Acme Pharma Distributors), SU2 and items IT1 to IT3.
''' </summary>
Public Module Db
    Private Const ConnectionString As String = "Host=127.0.0.1;Port=5433;Database=pharmacy;Username=pharmacy"

    Public Function Table(ByVal strSql As String, ByVal ParamArray arrValues() As Object) As DataTable
        Dim dt As New DataTable
        Using con As New NpgsqlConnection(ConnectionString)
            Dim cmd As New NpgsqlCommand(strSql, con)
            For i As Integer = 0 To arrValues.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(arrValues(i), DBNull.Value))
            Next
            Using adp As New NpgsqlDataAdapter(cmd)
                adp.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' A store with its PO settings (Nothing for a null) and pending lines, each as
    ''' {indent, item, supplier, quotation or Nothing, manual quantity, rate}.
    ''' </summary>
    Public Sub AddStore(ByVal strStore As String, ByVal objExpDays As Object, ByVal objValidityDays As Object, ByVal ParamArray arrLines()() As Object)
        Table("DELETE FROM pending_indent WHERE st_code = @p0; DELETE FROM po_settings WHERE st_code = @p0; " &
              "DELETE FROM purchase_order_line WHERE st_code = @p0; DELETE FROM purchase_order WHERE st_code = @p0; " &
              "INSERT INTO po_settings VALUES (@p0, 'H01', @p1, @p2)", strStore, objExpDays, objValidityDays)
        For i As Integer = 0 To arrLines.Length - 1
            Table("INSERT INTO pending_indent (st_code, in_no, itn_slno, it_code, su_code, or_date, qu_no, quc_slno, itn_mrp, orn_manual, pdn_rate) " &
                  "VALUES (@p0, @p1, @p2, @p3, @p4, '2026-12-01', @p5, 1, 10, @p6, @p7)",
                  strStore, arrLines(i)(0), i + 1, arrLines(i)(1), arrLines(i)(2), arrLines(i)(3), arrLines(i)(4), arrLines(i)(5))
        Next
    End Sub
End Module
