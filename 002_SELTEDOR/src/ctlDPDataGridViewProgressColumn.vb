' Image column whose cells draw a progress bar and percentage label.
Imports System.Windows.Forms

Class ctlDPDataGridViewProgressColumn
    Inherits DataGridViewImageColumn

    Public Sub New()
        CType(Me, DataGridViewImageColumn).CellTemplate = New ctlDPDataGridViewProgressCell()
    End Sub

End Class
