' Stand-in for the host's print interface (Fennoren.Shopaid.Interfaces), through which the
' store-management host loads and drives a print plug-in such as Zalvivio.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface ITIPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property ImagePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
    End Interface
End Namespace
