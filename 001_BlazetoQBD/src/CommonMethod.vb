Imports System.IO
Imports System.Xml.Serialization

''' <summary>Helpers shared by the forms: the log, file names, the settings XML and grid columns.</summary>
Public Module CommonMethod

    ''' <summary>Appends a time-stamped line to the log file; isError marks it as an error.</summary>
    Public Sub LogEntry(logFileName As String, message As String, Optional isError As Boolean = False)
        If String.IsNullOrEmpty(logFileName) Then Exit Sub
        File.AppendAllText(logFileName, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & If(isError, "  ERROR  ", "  ") & message & Environment.NewLine)
    End Sub

    Public Function BuildFullFilename(folder As String, fileName As String, separator As String) As String
        If String.IsNullOrEmpty(folder) Then Return fileName
        Return folder.TrimEnd(CChar(separator)) & separator & fileName
    End Function

    Public Function Deserialize(Of T)(fileName As String) As T
        Using reader As New StreamReader(fileName)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

    Public Sub InsertGridTextColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean, format As String)
        Dim column As New DataGridViewTextBoxColumn
        column.DefaultCellStyle.Format = format
        InsertGridColumn(grid, column, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    Public Sub InsertGridComboBoxColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        InsertGridColumn(grid, New DataGridViewComboBoxColumn, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    Public Sub InsertGridCheckboxColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        InsertGridColumn(grid, New DataGridViewCheckBoxColumn, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    ''' <summary>The column is named and headed by name; "Fill" columns share the spare width, other
    ''' columns size to their cells, each at least width wide.</summary>
    Private Sub InsertGridColumn(grid As DataGridView, column As DataGridViewColumn, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        column.Name = name
        column.HeaderText = name
        column.DataPropertyName = dataPropertyName
        column.ReadOnly = isReadOnly
        column.Visible = isVisible
        column.ToolTipText = toolTipText
        column.SortMode = If(isSortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        column.AutoSizeMode = If(autoSizeMode = "Fill", DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.AllCells)
        column.MinimumWidth = width
        grid.Columns.Insert(index, column)
    End Sub

End Module
