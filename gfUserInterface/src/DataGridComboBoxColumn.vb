Imports System.Data

''' <summary>
''' A grid column whose cell is chosen from a list: the values of a lookup table's column, shown
''' over the cell while it is edited. A choice goes into the row at once.
''' </summary>
Public Class DataGridComboBoxColumn
    Inherits DataGridTextBoxColumn

    Private WithEvents moComboBox As New ComboBox
    Private moSource As CurrencyManager
    Private miRow As Integer

    Public Sub New(ByVal dtLookup As DataTable, ByVal sDisplayMember As String, ByVal sValueMember As String)
        moComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' Its own, so that the list is filled from the table before the list is on a form.
        moComboBox.BindingContext = New BindingContext
        moComboBox.DisplayMember = sDisplayMember
        moComboBox.ValueMember = sValueMember
        moComboBox.DataSource = dtLookup
        moComboBox.Visible = False
    End Sub

    Public ReadOnly Property ComboBox() As ComboBox
        Get
            Return moComboBox
        End Get
    End Property

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal displayText As String, ByVal cellIsVisible As Boolean)
        moSource = source
        miRow = rowNum
        If moComboBox.Parent Is Nothing Then DataGridTableStyle.DataGrid.Controls.Add(moComboBox)
        moComboBox.Bounds = bounds
        moComboBox.SelectedValue = GetColumnValueAtRow(source, rowNum)
        moComboBox.Visible = cellIsVisible
        moComboBox.BringToFront()
        moComboBox.Focus()
    End Sub

    Private Sub moComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles moComboBox.SelectedIndexChanged
        If moComboBox.Visible AndAlso Not moSource Is Nothing Then SetColumnValueAtRow(moSource, miRow, moComboBox.SelectedValue)
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        moComboBox.Visible = False
        Return True
    End Function

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        moComboBox.Visible = False
    End Sub

    Protected Overrides Sub ConcedeFocus()
        moComboBox.Visible = False
    End Sub

End Class
