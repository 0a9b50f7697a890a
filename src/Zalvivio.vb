' Builds a DevExpress transfer-in print report for one transaction. The caller sets the store
' codes, date, number and series properties, then calls CreatePrint, which opens a connection,
' reads header and detail XML through helper queries and sorts the detail lines by product name.
' It then reads both stores' address details from a stored procedure and fills report cells and
' data bindings. The Print_ fields are the only state shared between the setters and CreatePrint,
' so they must be set first. GetDateTime and GetTimeDiff shift the server clock by a minute offset
' taken from the store, an option or a web configuration value.
Imports System.IO
Imports System.Data.Common
Imports System.Text
Imports System.Web
Imports System.Web.Mail
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Web.Help
Imports Fennoren.Web
Imports Fennoren.Web.Util4TIPrint.TIPrintHelper
Imports DevExpress.XtraReports.Web
Imports DevExpress.XtraReports.UI
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Linq
Imports System.Xml.Linq

Public Class Zalvivio
    Implements Fennoren.Shopaid.Interfaces.ITIPrint
    ''' <summary>
    ''' Con is a field so the Finally block in CreatePrint can close whatever connection was opened;
    ''' GetTimeDiff opens its own separate connection.
    ''' </summary>
    Private Con As DbConnection
    Private Cmd As DbCommand

    Private Print_FilePath As String
    Private Print_ImagePath As String
    Private Print_Mode As String
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As DateTime
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    ''' <summary>
    ''' Set only through FromStoreCode, and used as the FSCode key for both queries and as the key
    ''' for the second store-details lookup.
    ''' </summary>
    Private Print_ToStoreCode As Integer

    ''' <summary>
    ''' Returns the filled RTIPrintForZalvivio as Object. Any exception is rethrown as an
    ''' ApplicationException that starts with the last State value reached, so a failed second store
    ''' lookup reads "Error At: 14 ... Error : ...". The original exception is not kept as
    ''' InnerException.
    ''' </summary>
    Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.ITIPrint.CreatePrint
        Dim ClientName As String
        Dim ToStoreAddress1, ToStoreAddress2, ToStoreAddress3, ToStoreLandLine, ToStoreName, ToStoreTIN, ToStoreDL As String
        Dim ToClientName As String
        Dim ds As DataSet
        Dim State As String = ""
        Dim FromStoreAddress1, FromStoreAddress2, FromStoreAddress3, FromStoreLandLine, FromStoreName, FromStoreTIN, FromStoreDL As String
        Dim FromClientName As String
        Dim xmlStr As String
        Dim ItemFreeQty As Integer
        Dim PrecisionString, PrecisionQty As String
        Dim ToStoreAddressNode, FromStoreAddressNode As XmlNode
        Dim xmldocTin, xmlDoc As XmlDocument
        Dim TransferInRoot As XmlNode
        Dim FromInvoicenumber As String
        Dim SR As StringReader
        Dim xdocDetail, xdocSorted As XDocument
        Try
            State = "1"
            Con = GetConnection()
            ' Open is called only when the connection is not already open, since opening an open
            ' DbConnection throws InvalidOperationException.
            If Con.State <> ConnectionState.Open Then Con.Open()

            State = "2"
            Dim store_toprint As New Fennoren.Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, Con)
            State = "3"
            PrecisionString = GetPrecision4FormatFnc(store_toprint.Precision)
            PrecisionQty = GetPrecision4XtraReportQty(Con, False, Print_StoreCode)
            FromInvoicenumber = Print_TransactionSeries & Print_TransactionNumber

            State = "4"
            Dim KeyValue As New Hashtable
            Dim DetailKeyValue As New Hashtable

            ' The header table passes the transaction date under FDate, while the detail table
            ' below passes it under gDate; that is the only key that differs between the two.
            KeyValue.Add("FDate", Print_TransactionDate)
            KeyValue.Add("gNumber", Print_TransactionNumber)
            KeyValue.Add("gSeries", Print_TransactionSeries)
            KeyValue.Add("SCode", Print_StoreCode)
            KeyValue.Add("FSCode", Print_ToStoreCode)
            State = "5"
            xmlStr = GetTransferInCopyHeader4Print(Con, KeyValue)
            State = "6"
            DetailKeyValue.Add("gDate", Print_TransactionDate)
            DetailKeyValue.Add("gNumber", Print_TransactionNumber)
            DetailKeyValue.Add("gSeries", Print_TransactionSeries)
            DetailKeyValue.Add("SCode", Print_StoreCode)
            DetailKeyValue.Add("FSCode", Print_ToStoreCode)


            State = "7"
            Dim xmlStrDetail As String = GetTransferInCopyDetail4Print(Con, DetailKeyValue, 0, "0.00")

            State = "8"
            xdocDetail = XDocument.Parse(xmlStrDetail)
            ' Sort XDocument, to do that first create a new one
            xdocSorted = New XDocument
            ' Adding a root that already has a parent makes a copy, so RemoveNodes clears only the
            ' copy and xdocDetail.Root keeps the children that are re-added in order below.
            xdocSorted.Add(xdocDetail.Root)
            xdocSorted.Root.RemoveNodes()
            ' Elements are re-added in ascending ProductName order, and the DataSet built later
            ' keeps document order, so this sets the printed line order. An element without
            ' ProductName makes Attribute return Nothing, and reading its Value throws, reported
            ' at step 8.
            xdocSorted.Root.Add(From b In xdocDetail.Root.Elements Order By b.Attribute("ProductName").Value)

            State = "9"
            ' A result without a <StoreDetails> element is treated as error text and rethrown with
            ' the procedure name appended.
            Dim xmlStr4FromStoreDetails = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", CStr(Print_StoreCode))
            State = "10"
            If xmlStr4FromStoreDetails.Contains("<StoreDetails>") Then
                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(xmlStr4FromStoreDetails)
            Else
                Throw New ApplicationException(xmlStr4FromStoreDetails + "-ssp_GetStoreDetails4PrintOut")
            End If

            State = "11"
            ' SelectSingleNode takes the first Store element. Its attributes are read without null
            ' checks, so a missing Store element or attribute fails at step 12.
            FromStoreAddressNode = xmlDoc.SelectSingleNode("//StoreDetails/Store")

            State = "12"
            FromStoreAddress1 = FromStoreAddressNode.Attributes("Address1").Value
            FromStoreAddress2 = FromStoreAddressNode.Attributes("Address2").Value
            FromStoreAddress3 = FromStoreAddressNode.Attributes("Address3").Value
            FromStoreLandLine = FromStoreAddressNode.Attributes("LandLine").Value
            ClientName = Fennoren.Shopaid.Data4Sql.Setup.GetClientName(Con)
            FromStoreName = FromStoreAddressNode.Attributes("StoreName").Value
            ' ToClientName comes from the StoreCode store's lookup and later fills lblToStore and
            ' lblCusName.
            ToClientName = FromStoreAddressNode.Attributes("StoreName").Value
            FromStoreTIN = FromStoreAddressNode.Attributes("TINNumber").Value
            FromStoreDL = FromStoreAddressNode.Attributes("DLNumber").Value
            State = "13"

            ' Same lookup for Print_ToStoreCode. xmlDoc is replaced here, so the first store's
            ' values must already be copied out, as they are above.
            Dim xmlStr4ToStoreDetails = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", CStr(Print_ToStoreCode))
            State = "14"
            If xmlStr4ToStoreDetails.Contains("<StoreDetails>") Then
                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(xmlStr4ToStoreDetails)
            Else
                Throw New ApplicationException(xmlStr4ToStoreDetails + "-ssp_GetStoreDetails4PrintOut")
            End If

            State = "15"
            ToStoreAddressNode = xmlDoc.SelectSingleNode("//StoreDetails/Store")

            State = "16"

            ToStoreAddress1 = ToStoreAddressNode.Attributes("Address1").Value
            ToStoreAddress2 = ToStoreAddressNode.Attributes("Address2").Value
            ToStoreAddress3 = ToStoreAddressNode.Attributes("Address3").Value
            ToStoreName = ToStoreAddressNode.Attributes("StoreName").Value
            ToStoreTIN = ToStoreAddressNode.Attributes("TINNumber").Value
            ToStoreDL = ToStoreAddressNode.Attributes("DLNumber").Value
            ToStoreLandLine = ToStoreAddressNode.Attributes("LandLine").Value
            ' FromClientName comes from the Print_ToStoreCode lookup and heads the CellToStore
            ' block.
            FromClientName = ToStoreAddressNode.Attributes("StoreName").Value
            State = "17"

            xmldocTin = New XmlDocument
            xmldocTin.LoadXml(xmlStr)

            State = "18"
            ' The XPath begins with //, so it searches from the document root. If no TransferIn
            ' element exists, TransferInRoot is Nothing and the first attribute read fails at step
            ' 38.
            TransferInRoot = xmldocTin.DocumentElement.SelectSingleNode("//TransferInCopy/TransferIn")
            State = "19"
            ' Option 27 for the store is read here but placed in lblGreetings only at the end.
            Dim GreetingRemarks = CStr(GetOptionValue(KeyKind:=1, KeyCode:=27, KeyValue:=Print_StoreCode, _
                        Connection:=Con))
            State = "20"
            Dim report As New RTIPrintForZalvivio()

            State = "21"
            report.Parameters("Precision").Value = PrecisionString
            State = "22"
            Dim sb4AddressState As New StringBuilder

            State = "23"
            ' Each non-empty field adds its text plus a line break, and the DL line is added last
            ' without one. For example, name "B", Address1 "X", empty Address2, Address3 "Y", no
            ' phone, TIN "T" and no DL give B, X, Y and "TIN Number : T" on four lines.
            sb4AddressState.Append(FromClientName)
            sb4AddressState.Append(ControlChars.NewLine)
            If ToStoreAddress1 <> "" Then
                sb4AddressState.Append(ToStoreAddress1)
                sb4AddressState.Append(ControlChars.NewLine)
            End If

            State = "24"
            If ToStoreAddress2 <> "" Then
                sb4AddressState.Append(ToStoreAddress2)
                sb4AddressState.Append(ControlChars.NewLine)
            End If

            State = "25"
            If ToStoreAddress3 <> "" Then
                sb4AddressState.Append(ToStoreAddress3)
                sb4AddressState.Append(ControlChars.NewLine)
            End If

            State = "26"
            If ToStoreLandLine <> "" Then
                sb4AddressState.Append(Trim("Phone : " + ToStoreLandLine))
                sb4AddressState.AppendLine()
            End If

            State = "27"
            If ToStoreTIN <> "" Then
                sb4AddressState.Append(Trim("TIN Number : " + ToStoreTIN))
                sb4AddressState.AppendLine()
            End If

            State = "28"
            If ToStoreDL <> "" Then
                sb4AddressState.Append(Trim("DL Number  : " + ToStoreDL))
            End If

            State = "29"
            report.CellToStore.Text = sb4AddressState.ToString


            State = "30"
            Dim sb4FromAddressState As New StringBuilder

            State = "31"
            ' Same layout as the block above, built from the StoreCode store's own name and
            ' address.
            sb4FromAddressState.Append(FromStoreName)
            sb4FromAddressState.Append(ControlChars.NewLine)
            If FromStoreAddress1 <> "" Then
                sb4FromAddressState.Append(FromStoreAddress1)
                sb4FromAddressState.Append(ControlChars.NewLine)
            End If

            State = "32"
            If FromStoreAddress2 <> "" Then
                sb4FromAddressState.Append(FromStoreAddress2)
                sb4FromAddressState.Append(ControlChars.NewLine)
            End If

            State = "33"
            If FromStoreAddress3 <> "" Then
                sb4FromAddressState.Append(FromStoreAddress3)
                sb4FromAddressState.Append(ControlChars.NewLine)
            End If

            State = "34"
            If FromStoreLandLine <> "" Then
                sb4FromAddressState.Append(Trim("Phone : " + FromStoreLandLine))
                sb4FromAddressState.AppendLine()
            End If

            State = "35"

            If FromStoreTIN <> "" Then
                sb4FromAddressState.Append(Trim("TIN Number : " + FromStoreTIN))
                sb4FromAddressState.AppendLine()
            End If

            State = "36"
            If FromStoreDL <> "" Then
                sb4FromAddressState.Append(Trim("DL Number  : " + FromStoreDL))
            End If

            State = "37"
            report.CellFromStore.Text = sb4FromAddressState.ToString

            State = "38"

            ' VB converts the attribute string to a number for this comparison, so a non-numeric
            ' value throws at step 38. A value of 0 prints the Type property as the heading, 1
            ' prints the cancelled heading, and any other value leaves cellHead as designed.
            If TransferInRoot.Attributes("TransactionValidity").Value = 0 Then
                report.cellHead.Text = vbCrLf + ClientName + vbCrLf + Type + vbCrLf
            ElseIf TransferInRoot.Attributes("TransactionValidity").Value = 1 Then
                report.cellHead.Text = vbCrLf + ClientName + vbCrLf + " TransferIn Copy  Cancelled" + vbCrLf
            End If

            State = "39"
            report.lblTONo.Text = ": " & FromInvoicenumber
            State = "39.1"
            report.lblTODate.Text = " Date : " & TransferInRoot.Attributes("TransferInDate").Value
            State = "39.2"
            report.lblTOSeries.Text = ": " & Print_TransactionSeries
            State = "39.3"
            ' lblFrmStore shows the Print_ToStoreCode store's name, and lblToStore shows the
            ' StoreCode store's name.
            report.lblFrmStore.Text = ": " & ToStoreName
            State = "39.4"
            report.lblToStore.Text = ": " & ToClientName
            State = "39.5"
            report.lblTransferInNo.Text = " TONumber : " & TransferInRoot.Attributes("TONumber").Value
            State = "40"


            ' ReadXml infers the schema from the sorted document and turns each repeated element
            ' into a row of a table named after it. DataMember and the binding paths below expect
            ' that table to be ProductDetail.
            ds = New DataSet("ProductDetail")
            State = "41"
            SR = New StringReader(xdocSorted.ToString())
            State = "42"
            ds.ReadXml(SR)
            State = "43"
            report.DataSource = ds
            report.DataMember = "ProductDetail"
            ' Each "Table.Column" path names a column that ReadXml must have inferred from the
            ' detail element's attributes.
            report.cellPName.DataBindings.Add("Text", ds, "ProductDetail.ProductName")
            report.CellItemCost.DataBindings.Add("Text", ds, "ProductDetail.UnitItemCost")
            report.cellBatch.DataBindings.Add("Text", ds, "ProductDetail.BatchDescription")
            report.CellExpDate.DataBindings.Add("Text", ds, "ProductDetail.ExpiryDate")
            report.cellPUnit.DataBindings.Add("Text", ds, "ProductDetail.PurchaseUnit")
            report.CellQty.DataBindings.Add("Text", ds, "ProductDetail.Quantity")
            report.CellNewMrp.DataBindings.Add("Text", ds, "ProductDetail.MRP")
            report.cellTaxRate.DataBindings.Add("Text", ds, "ProductDetail.PurchaseTax")
            report.cellAmount.DataBindings.Add("Text", ds, "ProductDetail.TValue")
            report.CellUnitDesc.DataBindings.Add("Text", ds, "ProductDetail.UnitDescription")

            State = "44"
            ' CInt throws on a non-numeric option value, reported at step 44. Only -1 leads to the
            ' branch that consults option 33.
            ItemFreeQty = CInt(GetOptionValue(KeyKind:=1, KeyCode:=20, KeyValue:=Print_StoreCode, Connection:=Con))

            State = "45"
            If ItemFreeQty = -1 Then
                State = "46"
                Dim MRP As Integer = CInt(GetOptionValue(KeyKind:=1, KeyCode:=33, KeyValue:=Print_StoreCode, Connection:=Con))
                State = "47"
                ' When option 33 is also -1, the MRP cell gets the UnitMRP column and a UnitMRP
                ' caption; otherwise the caption reads MRP.
                If MRP = -1 Then
                    State = "48"
                    report.CellMrpcaption.Text = "UnitMRP"
                    report.CellNewMrp.DataBindings.Add("Text", ds, "ProductDetail.UnitMRP")
                    State = "49"
                Else
                    State = "50"
                    report.CellMrpcaption.Text = "MRP"
                    report.CellNewMrp.DataBindings.Add("Text", ds, "ProductDetail.MRP")
                    State = "51"
                End If
            Else
                State = "51"
                report.CellNewMrp.DataBindings.Add("Text", ds, "ProductDetail.MRP")
                State = "52"
            End If

            State = "54"
            report.cellTotAmount.Text = TransferInRoot.Attributes("TotalAmount").Value
            report.lblCusName.Text = ToClientName
            ' Parts are joined with single spaces and only the ends are trimmed, so "A", "" and
            ' "C" give "A  C".
            report.lblCusAddress.Text = Trim(FromStoreAddress1 + " " + FromStoreAddress2 + " " + FromStoreAddress3)
            report.lblTrNo.Text = "Transfer Memo No   : " & Print_TransactionNumber
            ' The memo date comes from GetDateOnly's current date, not from the transaction's
            ' TransferInDate.
            report.lblTrDate.Text = "Date :" & Format(GetDateOnly(), "dd/MM/yyyy")
            State = "55"
            report.lblStore.Text = ToStoreName
            report.lblStrAddress.Text = Trim(ToStoreAddress1 + " " + ToStoreAddress2 + " " + ToStoreAddress3)
            State = "56"
            ' lblDLNo receives the TIN line and keeps its designed text when the TIN is empty.
            If ToStoreTIN <> "" Then
                report.lblDLNo.Text = Trim("TIN Number : " + ToStoreTIN)
            End If
            State = "57"
            report.lblMRPValue.Text = "MRPValue :" & TransferInRoot.Attributes("MRPValue").Value
            report.lblStatus.Text = "Goods received in good condition"
            report.lblSign.Text = "Signature & Seal"
            ' Remarks is read without a null check, so the header XML must carry that attribute
            ' even when it is empty.
            If TransferInRoot.Attributes("Remarks").Value <> "" Then
                report.lblRemarks.Text = "Remarks :" + vbCrLf + TransferInRoot.Attributes("Remarks").Value
            Else
                report.lblRemarks.Text = ""
            End If
            State = "58"
            report.lblGreetings.Text = GreetingRemarks

            State = "59"
            Return report
        Catch ex As Exception
            Throw New ApplicationException("Error At: " + State + "       " + "Error : " + ex.Message)
        Finally
            ' Runs on success and on error; the Nothing check covers a failure before any
            ' connection was assigned to Con.
            If Not Con Is Nothing Then Con.Close()
        End Try
    End Function

    Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.ITIPrint.FilePath
        Get
            Return Print_FilePath
        End Get

        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    Property ImagePath() As String Implements Fennoren.Shopaid.Interfaces.ITIPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get

        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property

    Property Mode() As String Implements Fennoren.Shopaid.Interfaces.ITIPrint.Mode
        Get
            Return Print_Mode
        End Get

        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.ITIPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get

        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITIPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get

        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.ITIPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get

        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITIPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get

        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.ITIPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get

        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' Not part of ITIPrint, so it can be set only through the Zalvivio type. It stores into
    ''' Print_ToStoreCode, which CreatePrint uses as the FSCode key and for the second store lookup.
    ''' </summary>
    Property FromStoreCode() As Integer
        Get
            Return Print_ToStoreCode
        End Get

        Set(ByVal Value As Integer)
            Print_ToStoreCode = Value
        End Set
    End Property

    Property Type() As String Implements Fennoren.Shopaid.Interfaces.ITIPrint.Type
        Get
            Return Print_Type
        End Get

        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
    ''' <summary>
    ''' Calls GetDateTime on a new UtilPage rather than on this class and drops the time part with
    ''' .Date. CreatePrint uses it for the memo date.
    ''' </summary>
    Public Shared Function GetDateOnly() As DateTime
        Try
            Return New UtilPage().GetDateTime.Date
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Shifts Date.Now by a minute offset taken from GetTimeDiff, then from the TimeDiff web
    ''' configuration value; an empty result throws. A leading + adds and a leading - subtracts, so
    ''' "+330" adds 330 minutes, "-60" subtracts 60 and an unsigned "45" adds 45. Val reads only the
    ''' leading number, so "330min" counts as 330.
    ''' </summary>
    Public Function GetDateTime() As DateTime
        Dim timediff As String
        Try

            If timediff = "" Then timediff = GetTimeDiff()

            If timediff = "" Then timediff = CStr(GetWebConfigValue("TimeDiff"))
            If timediff = "" Then Throw New ApplicationException("TimeDiff Setting is not available in Session")
            Dim NewTime As DateTime
            If timediff.IndexOf("+") > -1 Or timediff.IndexOf("-") > -1 Then
                Dim Ministring As String
                Ministring = Microsoft.VisualBasic.Left(timediff, 1)
                If Ministring = "+" Then
                    timediff = Replace(timediff, "+", "")
                    NewTime = DateAdd(DateInterval.Minute, Val(timediff), Date.Now)
                ElseIf Ministring = "-" Then
                    timediff = Replace(timediff, "-", "")
                    NewTime = DateAdd(DateInterval.Minute, -1 * Val(timediff), Date.Now)
                End If
            Else
                NewTime = DateAdd(DateInterval.Minute, Val(timediff), Date.Now)
            End If
            Return NewTime
        Catch ex As System.ApplicationException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Opens its own connection rather than using Con and closes it in Finally. Any nonzero
    ''' Print_StoreCode counts as True and selects that store's TimeDiff; a code of 0 falls back to
    ''' the TimeDiff option with key 0. Failures are rethrown with "Could not get TimeDiff Setting"
    ''' appended.
    ''' </summary>
    Public Function GetTimeDiff() As String
        Dim Connection As DbConnection
        Dim timediff As String
        Try

            Connection = GetConnection()
            Connection.Open()
            If Print_StoreCode Then
                Dim Store As New Fennoren.Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, Connection)
                timediff = Store.TimeDiff
            Else
                timediff = CStr(Fennoren.Web.Help.Helper.GetOptionValue4ParamKey("TimeDiff", 0, Connection))
            End If


            Return timediff

        Catch ex As Exception
            Throw New ApplicationException(ex.Message & "; " & "Could not get TimeDiff Setting")
        Finally
            If Not Connection Is Nothing Then Connection.Close()
        End Try

    End Function
End Class
