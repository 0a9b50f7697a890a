Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Shopaid.Interfaces

' Each test starts from the same rows in the test database: transfer-in TI 45 received at store 1
' from store 2, with two lines put in out of product-name order.
Public Class ZalvivioTests
    ''' <summary>
    ''' One fixed date is both the stored TransferIn date and the lookup key, which gives the
    ''' expected " Date : 15/12/2026".
    ''' </summary>
    Private ReadOnly TransferDate As New Date(2026, 12, 15)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts from these rows.
    ''' </summary>
    Public Sub New()
        Run("TRUNCATE Setup, Store, Options, TransferIn, TransferInDetail")
        Run("INSERT INTO Setup VALUES (@p0)", "Test Client")
        AddStore(1, "Central Store", "12 Main Road", "Kochi", "0484 222333", "DL-9")
        AddStore(2, "Harbour Branch", "4 Quay Street", "", "", "")
        ' Option 27 for store 1 holds the greeting that the first test expects as the report's
        ' last line.
        Run("INSERT INTO Options (KeyKind, KeyCode, KeyValue, OptionValue) VALUES (1, 27, 1, @p0)", "Visit again")
        ' Validity 0 is the uncancelled case; the total 230.50 is the two line values, 150 + 80.5,
        ' and 260 comes out as "MRPValue :260.00".
        Run("INSERT INTO TransferIn VALUES (1, 'TI', 45, 2, @p0, 'TO-77', 0, 230.50, 260, @p1)", TransferDate, "Handle with care")
        AddLine("Paracetamol 500", "B12", 2.1D, 150)
        ' This line is inserted after Paracetamol yet expected first, so the test holds the detail
        ' rows to product-name order.
        AddLine("Amoxicillin 250", "A7", 4.8D, 80.5D)
    End Sub

    <Fact>
    Public Sub PrintsTheTransferInThroughITIPrint()
        Dim Zalvivio As New Zalvivio With {.FromStoreCode = 2}
        Dim Print As ITIPrint = Zalvivio
        Print.StoreCode = 1
        Print.TransactionSeries = "TI"
        Print.TransactionNumber = 45
        Print.TransactionDate = TransferDate
        Print.Type = "Goods Received Note"

        ' The stub export puts each header or footer control on its own line and each detail row
        ' on one line.
        Dim Text = CType(Print.CreatePrint(), DevExpress.XtraReports.UI.XtraReport).ExportToText()

        ' vbCrLf marks breaks inside a control's text, and NL marks the line ends that AppendLine
        ' adds between controls.
        Dim NL = Environment.NewLine
        Assert.Contains(vbCrLf & "Test Client" & vbCrLf & "Goods Received Note" & vbCrLf & NL & "Harbour Branch", Text)
        Assert.Contains(": TI45" & NL & " Date : 15/12/2026" & NL & ": TI" & NL & ": Harbour Branch" & NL & ": Central Store" & NL & " TONumber : TO-77", Text)
        ' From AddLine: cost 4 shows as "4.00", quantity 10 as "10", MRP 5 as "5.00" with no
        ' option 20 or 33 row, and tax 12 as "12.00"; "230.50" is the footer's total.
        Assert.Contains("Amoxicillin 250 | 4.00 | A7 | 06/28 | Strip | 10 | 5.00 | 12.00 | 80.50 | Nos" & NL &
                        "Paracetamol 500 | 4.00 | B12 | 06/28 | Strip | 10 | 5.00 | 12.00 | 150.00 | Nos" & NL & "230.50" & NL, Text)
        Assert.Contains("MRPValue :260.00" & NL & "Goods received in good condition" & NL & "Signature & Seal" & NL &
                        "Remarks :" & vbCrLf & "Handle with care" & NL & "Visit again" & NL, Text)
        Assert.Equal(ConnectionState.Closed, ConnectionOf(Zalvivio).State)
    End Sub

    <Fact>
    Public Sub HeadsACancelledTransferInAsCancelled()
        Run("UPDATE TransferIn SET TransactionValidity = 1")
        Assert.Equal(vbCrLf & "Test Client" & vbCrLf & " TransferIn Copy  Cancelled" & vbCrLf, CreateReport().cellHead.Text)
    End Sub

    ''' <summary>
    ''' Of these cases, only both options at "-1" switch the caption and the binding to the unit
    ''' MRP; a NULL pair, or "-1" with "0", keeps the MRP.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, Nothing, "MRP", "ProductDetail.MRP")>
    <InlineData("-1", "-1", "UnitMRP", "ProductDetail.UnitMRP")>
    <InlineData("-1", "0", "MRP", "ProductDetail.MRP")>
    Public Sub Options20And33ChooseTheMrpColumn(ByVal Option20 As String, ByVal Option33 As String, ByVal Caption As String, ByVal Member As String)
        Run("INSERT INTO Options (KeyKind, KeyCode, KeyValue, OptionValue) VALUES (1, 20, 1, @p0), (1, 33, 1, @p1)", Option20, Option33)
        Dim Report = CreateReport()
        Assert.Equal(Caption, Report.CellMrpcaption.Text)
        Assert.Equal(Member, Report.CellNewMrp.DataBindings("Text"))
    End Sub

    <Fact>
    Public Sub LeavesEmptyAddressPartsOutOfTheStoreBlocks()
        Dim Report = CreateReport()
        ' Store 2 lacks a second address line, a phone and a DL number, so its block leaves those
        ' lines out entirely.
        Assert.Equal("Harbour Branch" & vbCrLf & "4 Quay Street" & vbCrLf & "TIN Number : TIN-2" & Environment.NewLine, Report.CellToStore.Text)
        Assert.Equal("Central Store" & vbCrLf & "12 Main Road" & vbCrLf & "Kochi" & vbCrLf & "Phone : 0484 222333" & Environment.NewLine &
                     "TIN Number : TIN-1" & Environment.NewLine & "DL Number  : DL-9", Report.CellFromStore.Text)
    End Sub

    <Fact>
    Public Sub NamesTheStepReachedForAnUnknownStore()
        ' Store 9 has no Store row, so the print fails; the message is expected to begin with
        ' "Error At: 2 ", the step reached.
        Dim Zalvivio As New Zalvivio With {.StoreCode = 9, .FromStoreCode = 2}
        Dim Failure = Assert.Throws(Of ApplicationException)(Function() Zalvivio.CreatePrint())
        Assert.StartsWith("Error At: 2 ", Failure.Message)
        Assert.Equal(ConnectionState.Closed, ConnectionOf(Zalvivio).State)
    End Sub

    <Fact>
    Public Sub GetTimeDiffTakesTheStoresValueOrTheOptionForCode0()
        Run("UPDATE Store SET TimeDiff = '+330' WHERE StoreCode = 1")
        ' A Zalvivio left at the default StoreCode 0 is expected to read this option row.
        Run("INSERT INTO Options (KeyKind, KeyCode, KeyName, KeyValue, OptionValue) VALUES (1, 0, 'TimeDiff', 0, '-60')")
        Assert.Equal("+330", New Zalvivio With {.StoreCode = 1}.GetTimeDiff())
        Assert.Equal("-60", New Zalvivio().GetTimeDiff())
    End Sub

    <Theory>
    <InlineData("+120", 120)>
    <InlineData("-60", -60)>
    <InlineData("30", 30)>
    Public Sub GetDateTimeShiftsNowByTheStoresSignedMinutes(ByVal TimeDiff As String, ByVal Minutes As Integer)
        ' Signed or not, the string is expected to shift now by that many minutes.
        Run("UPDATE Store SET TimeDiff = @p0 WHERE StoreCode = 1", TimeDiff)
        AssertNear(Date.Now.AddMinutes(Minutes), New Zalvivio With {.StoreCode = 1}.GetDateTime())
    End Sub

    <Fact>
    Public Sub GetDateTimeFallsBackToTheSettingAndFailsWithoutOne()
        ' AddStore leaves store 1's TimeDiff unset, so the expected shift of 1440 minutes, one
        ' day, comes from the test's app setting.
        AssertNear(Date.Now.AddMinutes(1440), New Zalvivio With {.StoreCode = 1}.GetDateTime())
        ' The app settings stand in for the host's web.config, which a running program reads once.
        Dim Domain = AppDomain.CreateDomain("NoTimeDiff", Nothing, New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NoTimeDiff.config")})
        ' Settings come from each domain's own configuration file, so the print must run inside a
        ' new domain given NoTimeDiff.config; Finally unloads that domain even when the assertion
        ' fails.
        Try
            ' The instance lives in the new domain and comes back as a proxy; its exception
            ' crosses back so it can be checked here.
            Dim Clock = CType(Domain.CreateInstanceAndUnwrap(GetType(ClockInDomain).Assembly.FullName, GetType(ClockInDomain).FullName), ClockInDomain)
            Dim Failure = Assert.Throws(Of ApplicationException)(Function() Clock.GetDateTime(1))
            Assert.Equal("TimeDiff Setting is not available in Session", Failure.Message)
        Finally
            AppDomain.Unload(Domain)
        End Try
    End Sub

    Public Class ClockInDomain
        Inherits MarshalByRefObject

        Public Function GetDateTime(ByVal StoreCode As Integer) As Date
            Return New Zalvivio With {.StoreCode = StoreCode}.GetDateTime()
        End Function
    End Class

    <Fact>
    Public Sub GetDateOnlyIsTheShiftedDate()
        Assert.Equal(Date.Now.AddDays(1).Date, Zalvivio.GetDateOnly())
    End Sub

    Private Function CreateReport() As RTIPrintForZalvivio
        Return CType(New Zalvivio With {.StoreCode = 1, .FromStoreCode = 2, .TransactionSeries = "TI", .TransactionNumber = 45, .TransactionDate = TransferDate}.CreatePrint(), RTIPrintForZalvivio)
    End Function

    ' The connection CreatePrint opened, which it must close again whether it succeeds or fails.
    Private Shared Function ConnectionOf(ByVal Zalvivio As Zalvivio) As Common.DbConnection
        ' This reads the private instance field Con by name, so renaming that field breaks both
        ' connection checks.
        Return CType(GetType(Zalvivio).GetField("Con", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Zalvivio), Common.DbConnection)
    End Function

    Private Shared Sub AddStore(ByVal Code As Integer, ByVal Name As String, ByVal Address1 As String, ByVal Address2 As String, ByVal LandLine As String, ByVal DL As String)
        ' Store 2 gets "TIN-2", as the store-block test expects.
        Run("INSERT INTO Store (StoreCode, StoreName, Address1, Address2, LandLine, TINNumber, DLNumber) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
            Code, Name, Address1, Address2, LandLine, "TIN-" & Code, DL)
    End Sub

    Private Shared Sub AddLine(ByVal Product As String, ByVal Batch As String, ByVal UnitMRP As Decimal, ByVal Value As Decimal)
        ' Both lines share cost 4, expiry '06/28', 'Strip', quantity 10, MRP 5, tax 12 and 'Nos';
        ' only name, batch, unit MRP and value differ.
        Run("INSERT INTO TransferInDetail VALUES (1, 'TI', 45, @p0, 4, @p1, '06/28', 'Strip', 10, 5, @p2, 12, @p3, 'Nos')", Product, Batch, UnitMRP, Value)
    End Sub

    Private Shared Sub Run(ByVal Sql As String, ParamArray Values() As Object)
        Using Connection = GetConnection()
            Connection.Open()
            Using Cmd = Connection.CreateCommand()
                Cmd.CommandText = Sql
                For i = 0 To Values.Length - 1
                    Dim Parameter = Cmd.CreateParameter()
                    Parameter.ParameterName = "p" & i
                    Parameter.Value = If(Values(i), DBNull.Value)
                    Cmd.Parameters.Add(Parameter)
                Next
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Sub AssertNear(ByVal Expected As Date, ByVal Actual As Date)
        ' Five seconds either way cover the time between reading the expected clock and the actual
        ' one.
        Assert.InRange(Actual, Expected.AddSeconds(-5), Expected.AddSeconds(5))
    End Sub
End Class
