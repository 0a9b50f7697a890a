' Stand-in for the host's transfer-in print helpers (Fennoren.Web.Util4TIPrint): number formats
' and the transfer-in's header and lines as XML, read from the tables in schema.sql.
Namespace Fennoren.Web.Util4TIPrint
    Public Class TIPrintHelper
        ''' <summary>The number format for that many decimals: 2 gives "0.00", 0 gives "0".</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Precision As Integer) As String
            If Precision <= 0 Then Return "0"
            Return "0." & New String("0"c, Precision)
        End Function

        ''' <summary>The report's quantity format: whole numbers, or the store's decimals when DecimalQty.</summary>
        Public Shared Function GetPrecision4XtraReportQty(ByVal Connection As DbConnection, ByVal DecimalQty As Boolean, ByVal StoreCode As Integer) As String
            Dim Precision As Integer = 0
            If DecimalQty Then
                Precision = CInt(ExecuteScalar(Connection, "SELECT Precision FROM Store WHERE StoreCode = @StoreCode", New Hashtable From {{"StoreCode", StoreCode}}))
            End If
            Return "{0:" & GetPrecision4FormatFnc(Precision) & "}"
        End Function

        Public Shared Function GetTransferInCopyHeader4Print(ByVal Connection As DbConnection, ByVal KeyValue As Hashtable) As String
            Return ReadAsXml(Connection, "SELECT TransactionValidity AS ""TransactionValidity"", to_char(TransferInDate, 'DD/MM/YYYY') AS ""TransferInDate"", " &
                             "TONumber AS ""TONumber"", TotalAmount AS ""TotalAmount"", MRPValue AS ""MRPValue"", Remarks AS ""Remarks"" FROM TransferIn " &
                             "WHERE TransferInDate = @FDate::date AND TransferInNumber = @gNumber AND TransferInSeries = @gSeries AND StoreCode = @SCode AND FromStoreCode = @FSCode",
                             KeyValue, "TransferInCopy", "TransferIn", Function(Name, Value) Value)
        End Function

        ''' <summary>The lines, quantities with QtyPrecision decimals and other amounts in AmountFormat.</summary>
        Public Shared Function GetTransferInCopyDetail4Print(ByVal Connection As DbConnection, ByVal KeyValue As Hashtable, ByVal QtyPrecision As Integer, ByVal AmountFormat As String) As String
            Return ReadAsXml(Connection, "SELECT d.ProductName AS ""ProductName"", d.UnitItemCost AS ""UnitItemCost"", d.BatchDescription AS ""BatchDescription"", " &
                             "d.ExpiryDate AS ""ExpiryDate"", d.PurchaseUnit AS ""PurchaseUnit"", d.Quantity AS ""Quantity"", d.MRP AS ""MRP"", d.UnitMRP AS ""UnitMRP"", " &
                             "d.PurchaseTax AS ""PurchaseTax"", d.TValue AS ""TValue"", d.UnitDescription AS ""UnitDescription"" " &
                             "FROM TransferInDetail d JOIN TransferIn t USING (StoreCode, TransferInSeries, TransferInNumber) " &
                             "WHERE t.TransferInDate = @gDate::date AND t.TransferInNumber = @gNumber AND t.TransferInSeries = @gSeries AND t.StoreCode = @SCode AND t.FromStoreCode = @FSCode",
                             KeyValue, "TransferInDetail", "ProductDetail",
                             Function(Name, Value)
                                 If Not TypeOf Value Is Decimal Then Return Value
                                 Return Format(Value, If(Name = "Quantity", GetPrecision4FormatFnc(QtyPrecision), AmountFormat))
                             End Function)
        End Function

        ' One RowName element a row under RootName, with a column an attribute.
        Private Shared Function ReadAsXml(ByVal Connection As DbConnection, ByVal Sql As String, ByVal KeyValue As Hashtable, ByVal RootName As String,
                                          ByVal RowName As String, ByVal FormatValue As Func(Of String, Object, Object)) As String
            Dim Root As New XElement(RootName)
            Using Cmd = CreateCommand(Connection, Sql, KeyValue)
                Using Reader = Cmd.ExecuteReader()
                    While Reader.Read()
                        Dim Row As New XElement(RowName)
                        For i = 0 To Reader.FieldCount - 1
                            Row.SetAttributeValue(Reader.GetName(i), FormatValue(Reader.GetName(i), Reader(i)))
                        Next
                        Root.Add(Row)
                    End While
                End Using
            End Using
            Return Root.ToString()
        End Function
    End Class
End Namespace
