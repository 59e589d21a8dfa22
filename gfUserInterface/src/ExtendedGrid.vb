''' <summary>
''' The Replace Tool dialog's mapping grid: a DataGrid whose table style holds a
''' DataGridComboBoxColumn.
''' </summary>
Public Class ExtendedGrid
    Inherits System.Windows.Forms.DataGrid
End Class
