' Shows a modal dialog that maps each event of an old tool to an event of a replacement tool's
' plug-in class. ShowReplaceTool builds a four-column table with one row per old event,
' preselecting the same-named new event or the "Delete Child Actions" entry. It binds that table
' to the grid through a table style whose combo box lists the new events, and AutoSize fits the
' column widths before the dialog opens. After the dialog closes, callers read the edited rows
' through Mappings, and each ShowReplaceTool call rebuilds the table.
Option Explicit On 

Imports System.Windows.Forms

Public Class frmReplaceTool
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the rows the user edits; it is replaced on each ShowReplaceTool call and is Nothing
    ''' before the first one.
    ''' </summary>
    Private mdtMappings As DataTable

    Public Enum eReturn
        replace_withmap = 0
        replace_deleteall = 1
        replace_cancel = 2
    End Enum

    Public Function ShowReplaceTool( _
        ByRef oOldTool As uiTool, _
        ByRef oNewTool As uiTool, _
        ByRef oMappings As Hashtable) As eReturn

        Try
            Dim colNewEvents As ArrayList = oNewTool.PlugInClass.Events
            Dim colOldEvents As ArrayList = oOldTool.Events
            Dim oNewEvent As uiEventClass
            Dim oOldHandler As uiEventHandler
            Dim strOldEvent As String
            Dim strNewHandler As String
            Dim dtLookup As DataTable
            Dim newRow() As String
            Dim strDeleteRow() As String

            mdtMappings = New DataTable("Mappings")
            mdtMappings.Columns.Add(New DataColumn("OldEvent", GetType(System.String)))
            mdtMappings.Columns.Add(New DataColumn("OldEventValue", GetType(System.String)))
            mdtMappings.Columns.Add(New DataColumn("NewHandler", GetType(System.String)))
            mdtMappings.Columns.Add(New DataColumn("NewHandlerValue", GetType(System.String)))
            'Iterate through the old events, using the new events as the lookup table
            For Each oOldHandler In colOldEvents
                strOldEvent = oOldHandler.Name
                ' Events are matched by name only: an old "Click" maps to the new "Click" if the
                ' plug-in class has one, otherwise the row defaults to deleting its child actions.
                If oNewTool.PlugInClass.HasEvent(strOldEvent) Then
                    strNewHandler = strOldEvent
                Else
                    strNewHandler = "Delete Child Actions"
                End If
                ' The old handler's value goes into both value columns, so the new value starts
                ' equal to the old one and can then be edited in the grid.
                newRow = New String() {strOldEvent, oOldHandler.Value, strNewHandler, oOldHandler.Value}
                mdtMappings.Rows.Add(newRow)
            Next
            dtLookup = New DataTable()
            'Create and add the lookup table to be used as the DatagridComboBoxColumn
            dtLookup.Columns.Add("NewEvent")
            ' The delete choice is added first, so the default given above to unmatched events is
            ' always one of the combo's values.
            strDeleteRow = New String() {"Delete Child Actions"}
            dtLookup.Rows.Add(strDeleteRow)
            For Each oNewEvent In colNewEvents
                newRow = New String() {oNewEvent.Name}
                dtLookup.Rows.Add(newRow)
            Next
            ' The style's MappingName "Mappings" matches the DataTable name, which is how the grid
            ' applies this style to the bound table.
            dgMapping.TableStyles.Add(CreateTableStyle(dtLookup))
            dgMapping.DataSource = mdtMappings
            ' A padding of one "M" width is added to every measured column.
            AutoSize(dgMapping, "Mappings", 1)
            ' The dialog result converts to eReturn by its number, so DialogResult.Cancel (2)
            ' comes back as replace_cancel.
            Return ShowDialog()
        Catch ex As Exception
            ' Any failure while building the table or grid is shown to the user and reported as a
            ' cancel.
            MsgBox(ex.Message)
            Return eReturn.replace_cancel
        End Try
    End Function

    Public ReadOnly Property Mappings() As DataTable
        Get
            Return mdtMappings
        End Get
    End Property

    ''' <summary>
    ''' Builds the columns in table order: the old event and value as text, the new handler as a
    ''' combo box fed by dtLookup, and the new value as text. This order matters because AutoSize
    ''' addresses styles by DataColumn ordinal.
    ''' </summary>
    Private Function CreateTableStyle(ByRef dtLookup As DataTable) As DataGridTableStyle
        Dim tsMaps As DataGridTableStyle
        Dim colComboBox As DataGridComboBoxColumn
        Dim colNewValue As DataGridTextBoxColumn
        Dim colOldValue As DataGridTextBoxColumn
        Dim colOldEvent As DataGridTextBoxColumn

        tsMaps = New DataGridTableStyle()
        tsMaps.MappingName = "Mappings"

        colOldEvent = New DataGridTextBoxColumn()
        colOldEvent.MappingName = "OldEvent"
        colOldEvent.HeaderText = "Old Event"
        colOldEvent.Width = 100
        tsMaps.GridColumnStyles.Add(colOldEvent)

        colOldValue = New DataGridTextBoxColumn()
        colOldValue.MappingName = "OldEventValue"
        colOldValue.HeaderText = "Value"
        colOldValue.Width = 40
        tsMaps.GridColumnStyles.Add(colOldValue)


        'Create a new DataGridComboBoxColumn & add it to the table style
        colComboBox = New DataGridComboBoxColumn(dtLookup, "NewEvent", "NewEvent")
        colComboBox.MappingName = "NewHandler"
        colComboBox.HeaderText = "New Event Handler"
        'Associate the combo box with the lookup table
        colComboBox.ComboBox.DataSource = dtLookup
        colComboBox.Width = 150
        tsMaps.GridColumnStyles.Add(colComboBox)


        colNewValue = New DataGridTextBoxColumn()
        colNewValue.MappingName = "NewHandlerValue"
        colNewValue.HeaderText = "Value"
        colNewValue.Width = 40
        tsMaps.GridColumnStyles.Add(colNewValue)

        Return tsMaps
    End Function

#Region "Method"
    ''' <summary>
    ''' Sizes each column to the widest of its header and cell texts, measured in the grid's font.
    ''' The grid must be bound to a DataTable or to a DataSet table named by DataMember, and an
    ''' empty table leaves the widths unchanged.
    ''' </summary>
    Public Sub AutoSize(ByVal dgData As DataGrid, ByVal strMappingName As String, ByVal intPadding As Integer)
        Dim dsData As DataSet
        Dim dtData As DataTable
        Dim e As New Exception("DataGrid must be databound")
        Dim ex As New Exception("DataSource must be DataSet or DataTable")
        Dim colData As DataColumn
        Dim rowData As DataRow
        Dim graphData As Graphics
        Dim intRow As Integer
        Dim dblPadding As Single
        Dim szData As SizeF
        If dgData.DataSource Is Nothing Then Throw e
        If TypeOf dgData.DataSource Is DataSet Then
            dsData = CType(dgData.DataSource, DataSet)
            dtData = dsData.Tables(dgData.DataMember)
        ElseIf TypeOf dgData.DataSource Is DataTable Then
            dtData = CType(dgData.DataSource, DataTable)
        Else
            Throw ex
        End If
        If dtData.Rows.Count <= 0 Then Exit Sub

        Try
            dgData.BeginInit()
            rowData = dtData.Rows(0)
            graphData = dgData.CreateGraphics
            szData = graphData.MeasureString(New String("M"c, intPadding), dgData.Font)
            dblPadding = szData.Width
            For Each colData In dtData.Columns
                ' This first pass sets each width from the header alone; for example, a 60-pixel
                ' header plus 12 pixels of padding gives 72.
                szData = graphData.MeasureString(dgData.TableStyles(strMappingName).GridColumnStyles(colData.Ordinal()).HeaderText, dgData.Font)
                dgData.TableStyles(0).GridColumnStyles(colData.Ordinal()).Width = CInt(szData.Width + dblPadding)
            Next
            For intRow = 0 To dgData.VisibleRowCount - 2
                For Each colData In dtData.Columns
                    rowData = dtData.Rows(intRow)
                    szData = graphData.MeasureString(rowData.Item(colData.Ordinal()).ToString(), dgData.Font)
                    ' Later passes only grow a column, keeping the larger of its current width and
                    ' the padded cell text width.
                    dgData.TableStyles(0).GridColumnStyles(colData.Ordinal()).Width = CInt(Math.Max(szData.Width + dblPadding, dgData.TableStyles(0).GridColumnStyles(colData.Ordinal()).Width))
                Next
            Next
        Catch ex5 As Exception
            MsgBox(ex5.ToString)
        Finally
            ' EndInit pairs with BeginInit, so layout resumes even if measuring fails.
            dgData.EndInit()
            graphData.Dispose()
        End Try
    End Sub
#End Region

    Private Sub frmReplaceTool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
