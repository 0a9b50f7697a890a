' Stand-in for the part of the reporting library (DevExpress.XtraReports) that the layout and
' Zalvivio use: a report of bands holding labels and table cells, text bindings, parameters, and
' a text export in place of the library's renderer.
Namespace DevExpress.XtraReports.Parameters
    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ParameterCollection
        Inherits Collections.ObjectModel.KeyedCollection(Of String, Parameter)

        Protected Overrides Function GetKeyForItem(ByVal Item As Parameter) As String
            Return Item.Name
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI
    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Parameters As New Parameters.ParameterCollection
        Public ReadOnly Property Bands As New List(Of Band)

        ''' <summary>Each control's text in band order; the detail band once a row of the DataMember table.</summary>
        Public Function ExportToText() As String
            Dim Text As New StringBuilder
            For Each Band In Bands
                If TypeOf Band Is DetailBand Then
                    Dim Table = CType(DataSource, DataSet).Tables(DataMember)
                    If Table Is Nothing Then Continue For
                    For Each Row As DataRow In Table.Rows
                        Text.AppendLine(String.Join(" | ", Band.Controls.Select(Function(C) C.BoundText(Row))))
                    Next
                Else
                    For Each Control In Band.Controls
                        Text.AppendLine(Control.Text)
                    Next
                End If
            Next
            Return Text.ToString()
        End Function
    End Class

    Public Class Band
        Public ReadOnly Property Controls As New List(Of XRControl)
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XRControl
        Public Property Text As String
        Public ReadOnly Property DataBindings As New XRBindingCollection

        ' The Text binding's column of the row, or the control's own text when it has none.
        Friend Function BoundText(ByVal Row As DataRow) As String
            If Not DataBindings.ContainsKey("Text") Then Return Text
            Dim Member = DataBindings("Text")
            Return Row(Member.Substring(Member.LastIndexOf("."c) + 1)).ToString()
        End Function
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    ''' <summary>Each property's data member; a later binding of a property replaces the earlier.</summary>
    Public Class XRBindingCollection
        Inherits Dictionary(Of String, String)

        Public Overloads Sub Add(ByVal PropertyName As String, ByVal DataSource As Object, ByVal DataMember As String)
            Me(PropertyName) = DataMember
        End Sub
    End Class
End Namespace
