Imports DevExpress.XtraReports.UI

''' <summary>
''' The goods-received transfer-in report's layout: the heading, both store blocks and the
''' transfer's numbers above the lines, one detail row a product line, then the totals, the memo,
''' remarks and greeting. Zalvivio sets the texts and binds the detail cells.
''' </summary>
Public Class RTIPrintForZalvivio
    Inherits XtraReport

    Public cellHead, CellToStore, CellFromStore, CellMrpcaption, cellTotAmount As New XRTableCell
    Public lblTONo, lblTODate, lblTOSeries, lblFrmStore, lblToStore, lblTransferInNo As New XRLabel
    Public cellPName, CellItemCost, cellBatch, CellExpDate, cellPUnit, CellQty, CellNewMrp, cellTaxRate, cellAmount, CellUnitDesc As New XRTableCell
    Public lblCusName, lblCusAddress, lblTrNo, lblTrDate, lblStore, lblStrAddress, lblDLNo, lblMRPValue, lblStatus, lblSign, lblRemarks, lblGreetings As New XRLabel

    Public Sub New()
        CellMrpcaption.Text = "MRP"
        Parameters.Add(New DevExpress.XtraReports.Parameters.Parameter With {.Name = "Precision"})
        Dim Header As New ReportHeaderBand, Detail As New DetailBand, Footer As New ReportFooterBand
        Header.Controls.AddRange({cellHead, CellToStore, CellFromStore, lblTONo, lblTODate, lblTOSeries, lblFrmStore, lblToStore, lblTransferInNo, CellMrpcaption})
        Detail.Controls.AddRange({cellPName, CellItemCost, cellBatch, CellExpDate, cellPUnit, CellQty, CellNewMrp, cellTaxRate, cellAmount, CellUnitDesc})
        Footer.Controls.AddRange({cellTotAmount, lblCusName, lblCusAddress, lblTrNo, lblTrDate, lblStore, lblStrAddress, lblDLNo, lblMRPValue, lblStatus, lblSign, lblRemarks, lblGreetings})
        Bands.AddRange({Header, Detail, Footer})
    End Sub
End Class
