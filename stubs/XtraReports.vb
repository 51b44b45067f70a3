' A plain stand-in of the XtraReports report library, a renderer that no registry here serves.
' It keeps only what the print plug-ins set and what a host reads back: the report's data source,
' the controls' texts and their data bindings. It draws nothing.
Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
    End Class

    Public Class XRControl
        Public Property Text As String
        Public ReadOnly Property DataBindings As New XRBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRBindingCollection
        Inherits Collection(Of XRBinding)

        Public Overloads Function Add(PropertyName As String, DataSource As Object, DataMember As String) As XRBinding
            Dim Binding As New XRBinding With {.PropertyName = PropertyName, .DataSource = DataSource, .DataMember = DataMember}
            Add(Binding)
            Return Binding
        End Function
    End Class

    Public Class XRBinding
        Public Property PropertyName As String
        Public Property DataSource As Object
        ' "Table.Column" of the DataSet that is the DataSource.
        Public Property DataMember As String

        ''' <summary>The bound value in the given row of the member's table.</summary>
        Public Function GetValue(Row As Integer) As Object
            Dim Member() As String = DataMember.Split("."c)
            Return CType(DataSource, DataSet).Tables(Member(0)).Rows(Row)(Member(1))
        End Function
    End Class

End Namespace
