Imports System.IO
Imports System.Xml.Serialization

''' <summary>Helpers shared by the forms: the log, file names, the settings XML and grid columns.</summary>
Public Module CommonMethod

    ''' <summary>Appends a time-stamped line to the log file; isError marks it as an error.</summary>
    Public Sub LogEntry(logFileName As String, message As String, Optional isError As Boolean = False)
        ' An empty or Nothing log file name turns logging off, so the entry is dropped without an
        ' error.
        If String.IsNullOrEmpty(logFileName) Then Exit Sub
        ' Each entry is one line, such as "2024-03-05 14:02:11  ERROR  Could not delete 1042:
        ' ...". Error entries carry "  ERROR  " between the stamp and the message, and other
        ' entries carry two spaces. The year-first stamp makes the lines sort in time order.
        File.AppendAllText(logFileName, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & If(isError, "  ERROR  ", "  ") & message & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Trailing separators are trimmed from the folder before exactly one is added. For example,
    ''' ("C:\Logs\\", "run.log", "\") gives "C:\Logs\run.log". An empty folder returns fileName
    ''' unchanged. Only the first character of separator is trimmed.
    ''' </summary>
    Public Function BuildFullFilename(folder As String, fileName As String, separator As String) As String
        If String.IsNullOrEmpty(folder) Then Return fileName
        Return folder.TrimEnd(CChar(separator)) & separator & fileName
    End Function

    ''' <summary>
    ''' The XML root must match type T. The Using block closes the file even when deserialization
    ''' throws or the Return runs, and a missing file throws from the StreamReader.
    ''' </summary>
    Public Function Deserialize(Of T)(fileName As String) As T
        Using reader As New StreamReader(fileName)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

    ''' <summary>
    ''' format goes into the column's default cell style, so every cell in the column is shown with
    ''' it, such as "N2" for two decimals.
    ''' </summary>
    Public Sub InsertGridTextColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean, format As String)
        Dim column As New DataGridViewTextBoxColumn
        column.DefaultCellStyle.Format = format
        InsertGridColumn(grid, column, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    ''' <summary>
    ''' The ListComboBoxCell template makes every cell of the column map values through the column's
    ''' DataSource, ValueMember and DisplayMember.
    ''' </summary>
    Public Sub InsertGridComboBoxColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        InsertGridColumn(grid, New DataGridViewComboBoxColumn With {.CellTemplate = New ListComboBoxCell}, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    ''' <summary>
    ''' A combo box cell that shows the DisplayMember of the column's entry whose ValueMember is the
    ''' cell's value, and keeps the ValueMember of the entry chosen (the Mono runtime's own cell
    ''' shows and keeps the value as it is).
    ''' </summary>
    Private Class ListComboBoxCell
        Inherits DataGridViewComboBoxCell

        ''' <summary>
        ''' This yields no entries when the owning column isn't a combo column or its DataSource
        ''' isn't an IList, for example a DataTable. Both overrides then fall back to the base cell.
        ''' </summary>
        Private Function Entries() As IEnumerable(Of Object)
            Dim column = TryCast(OwningColumn, DataGridViewComboBoxColumn)
            If column Is Nothing OrElse TypeOf column.DataSource IsNot IList Then Return New List(Of Object)
            Return CType(column.DataSource, IList).Cast(Of Object)()
        End Function

        ''' <summary>
        ''' A property is read by name through TypeDescriptor. If memberName names no property, the
        ''' collection returns Nothing and GetValue throws.
        ''' </summary>
        Private Function Member(entry As Object, memberName As String) As Object
            Return ComponentModel.TypeDescriptor.GetProperties(entry)(memberName).GetValue(entry)
        End Function

        ''' <summary>
        ''' The first entry whose ValueMember equals the cell value supplies the text. For example,
        ''' with entries {Id=2, Name="Flower"}, a value of 2 shows "Flower". Object.Equals compares
        ''' boxed values, so an Integer 2 does not match a Long 2.
        ''' </summary>
        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As ComponentModel.TypeConverter, formattedValueTypeConverter As ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
            Dim column = CType(OwningColumn, DataGridViewComboBoxColumn)
            Dim entry = Entries().FirstOrDefault(Function(x) Object.Equals(Member(x, column.ValueMember), value))
            If entry IsNot Nothing Then Return CStr(Member(entry, column.DisplayMember))
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End Function

        ''' <summary>
        ''' This is the reverse of GetFormattedValue. It accepts either the entry object itself,
        ''' matched by reference, or the text of its DisplayMember, and it stores that entry's
        ''' ValueMember, so "Flower" parses to 2. When display texts are duplicated, the first entry
        ''' wins.
        ''' </summary>
        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As ComponentModel.TypeConverter, valueTypeConverter As ComponentModel.TypeConverter) As Object
            Dim column = CType(OwningColumn, DataGridViewComboBoxColumn)
            Dim entry = Entries().FirstOrDefault(Function(x) x Is formattedValue OrElse Object.Equals(Member(x, column.DisplayMember), formattedValue))
            If entry IsNot Nothing Then Return Member(entry, column.ValueMember)
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    Public Sub InsertGridCheckboxColumn(grid As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        InsertGridColumn(grid, New DataGridViewCheckBoxColumn, index, name, dataPropertyName, isReadOnly, isVisible, width, autoSizeMode, toolTipText, isSortable)
    End Sub

    ''' <summary>The column is named and headed by name; "Fill" columns share the spare width (at
    ''' least width), other columns are width wide.</summary>
    Private Sub InsertGridColumn(grid As DataGridView, column As DataGridViewColumn, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, isVisible As Boolean, width As Integer, autoSizeMode As String, toolTipText As String, isSortable As Boolean)
        ' The header text is the column name, so the name callers pass is what the user sees.
        column.Name = name
        column.HeaderText = name
        column.DataPropertyName = dataPropertyName
        column.ReadOnly = isReadOnly
        column.Visible = isVisible
        column.ToolTipText = toolTipText
        column.SortMode = If(isSortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        ' The comparison is case-sensitive. Any value other than "Fill", including Nothing, gives
        ' a fixed width and leaves AutoSizeMode at the column's default.
        If autoSizeMode = "Fill" Then
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            column.MinimumWidth = width
        Else
            column.Width = width
        End If
        ' index must be between 0 and the current column count, or Insert throws.
        grid.Columns.Insert(index, column)
    End Sub

End Module
