Imports System.Data.SqlClient
Public Class date_up
    Dim rsdata As New DataAccess1.access

    Private Sub bu_viwe_Click(sender As Object, e As EventArgs) Handles bu_viwe.Click
        ' Rows of sabeghe whose date falls between the two masked-box texts, bounds included,
        ' joined to daro on id; single quotes are doubled so each text stays inside its SQL
        ' literal.
        Dim table As DataTable = rsdata.filldatatable("select *,da.name from sabeghe sa left join daro da on sa.id=da.id where date between '" & MaskedTextBox1.Text.Replace("'", "''") & "' and '" & MaskedTextBox2.Text.Replace("'", "''") & "'")

        ' Cleared first so each view shows only the current range, and grid row i matches table
        ' row i.
        griddrug.Rows.Clear()
        For i = 0 To table.Rows.Count - 1
            With griddrug
                .Rows.Add()
                ' One-based running number.
                .Item(0, i).Value = i + 1
                ' With the left join, a row with no daro match has a DBNull name, which prints as
                ' an empty string before the hyphen.
                .Item(1, i).Value = table.Rows(i)("name").ToString + "-" + table.Rows(i)("id").ToString
                .Item(2, i).Value = table.Rows(i)("mablagh").ToString

                .Item(3, i).Value = table.Rows(i)("date").ToString
            End With
        Next
    End Sub
End Class
