''' <summary>
''' A DataTable whose default indexer gives row index, as in table(i)("name").
''' </summary>
Public Class DataTable
    Inherits System.Data.DataTable

    Default Public ReadOnly Property Item(ByVal index As Integer) As DataRow
        Get
            Return Rows(index)
        End Get
    End Property
End Class
