' The host's part, and no more: Example StoreCode FromStoreCode Series Number Date Type
Module Program
    Function Main(ByVal Args As String()) As Integer
        ' FromStoreCode is set on the class itself, since ITIPrint declares no such property; the
        ' other values go through the interface.
        Dim Zalvivio As New Zalvivio With {.FromStoreCode = CInt(Args(1))}
        Dim Print As Fennoren.Shopaid.Interfaces.ITIPrint = Zalvivio
        Print.StoreCode = CInt(Args(0))
        Print.TransactionSeries = Args(2)
        Print.TransactionNumber = CInt(Args(3))
        ' The invariant culture makes the date's parsing independent of the machine's culture.
        Print.TransactionDate = Date.Parse(Args(4), Globalization.CultureInfo.InvariantCulture)
        Print.Type = Args(5)
        Try
            Console.Write(CType(Print.CreatePrint(), DevExpress.XtraReports.UI.XtraReport).ExportToText())
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
