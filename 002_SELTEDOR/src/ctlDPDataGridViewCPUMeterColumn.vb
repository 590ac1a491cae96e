' Image column whose cells paint a CPU meter from integer values.
Imports System.Windows.Forms

Class ctlDPDataGridViewCPUMeterColumn
    Inherits DataGridViewImageColumn

    Public Sub New()
        CType(Me, DataGridViewImageColumn).CellTemplate = New ctlDPDataGridViewPCPUMeterCell()
    End Sub

End Class
