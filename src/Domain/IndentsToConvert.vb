Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' One purchase order to be written for a supplier, with its order lines.
    ''' </summary>
    Public Class IndentsToConvert
        Public Property Supplier As String
        Public Property Amount As Decimal
        Public Property Delivery As String
        Public Property Payment As Decimal
        Public Property Remark As String
        Public Property Despatch As String
        Public Property ExpectedDate As Date
        Public Property ExpiryDate As Date
        Public Property DetailsList As List(Of IndentConversionDetailsDTO)
    End Class

    ''' <summary>
    ''' A pending indent line to be taken off the pending list once its order is written.
    ''' </summary>
    Public Class IndentsToDelete
        Public Property Supplier As String
        Public Property Item As String
        Public Property Store As String
        Public Property IndentNum As String
        Public Property OrdDate As Date
    End Class

    ''' <summary>
    ''' One purchase order line, taken from a pending indent line.
    ''' </summary>
    Public Class IndentConversionDetailsDTO
        Public Property Category As String
        Public Property Supplier As String
        Public Property Item As String
        Public Property Store As String
        Public Property IndentNum As String
        Public Property ornfree As Decimal
        Public Property ITNslno As Integer
        Public Property QuotationNum As Integer
        Public Property quc_slno As Integer
        Public Property MRP As Decimal
        Public Property OrgMRP As Decimal
        Public Property Tax As String
        Public Property StripQty As Decimal
        Public Property PurchaseType As String
        Public Property FreeType As String
        Public Property PackQty As Decimal
        Public Property INCslno As Integer
        Public Property PHQOH As Decimal
        Public Property QOH As Decimal
        Public Property Reorder As Decimal
        Public Property OrderManual As Decimal
        Public Property Rate As Decimal
        Public Property ORDdate As Date
    End Class

End Namespace
