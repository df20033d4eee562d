' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' The grid: GridControl is a read-only DataGridView that shows its GridView's visible columns.

Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DocumentFormat.OpenXml.Packaging
Imports Xl = DocumentFormat.OpenXml.Spreadsheet

Namespace DevExpress.XtraGrid

    ''' <summary>
    ''' Shows the rows of DataSource (a list of objects, or a DataTable) in the visible columns of
    ''' MainView, in VisibleIndex order, each bound to its FieldName. A DataSource that is no list
    ''' (the designer sets a Type) shows no rows.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView

        Private mDataSource As Object

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            [ReadOnly] = True
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            RowHeadersVisible = False
        End Sub

        Public Property MainView As BaseView
        Public Property MenuManager As Object
        Public ReadOnly Property ViewCollection As New List(Of BaseView)

        Public Shadows Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(value As Object)
                mDataSource = value
                If ColumnCount = 0 Then ShowColumns()
                MyBase.DataSource = If(TypeOf value Is IList OrElse TypeOf value Is IListSource, value, Nothing)
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            If ColumnCount = 0 Then ShowColumns()
            MyBase.OnCreateControl()
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            If MainView IsNot Nothing Then MainView.RaiseDoubleClick(e)
        End Sub

        Private Sub ShowColumns()
            Dim view = TryCast(MainView, GridView)
            If view Is Nothing Then Return
            For Each col In view.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex)
                ' Without a caption the header is the field name split at its capitals.
                Dim header As String = If(String.IsNullOrEmpty(col.Caption), Regex.Replace(col.FieldName, "(?<=[a-z])(?=[A-Z])", " "), col.Caption)
                Columns.Add(New DataGridViewTextBoxColumn With {.Name = col.Name, .DataPropertyName = col.FieldName, .HeaderText = header})
            Next
            [ReadOnly] = view.OptionsBehavior.ReadOnly OrElse Not view.OptionsBehavior.Editable
        End Sub

        ''' <summary>
        ''' Writes the shown columns (headers in the first row) and every row to a one-sheet .xlsx
        ''' workbook: numbers as numbers, dates as dates, anything else as text.
        ''' </summary>
        Public Sub ExportToXlsx(filePath As String)
            Dim shown = Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim data As New Xl.SheetData()
            data.Append(SheetRow(shown.Select(Function(c) CObj(c.HeaderText))))
            For Each row As DataGridViewRow In Rows
                data.Append(SheetRow(shown.Select(Function(c) row.Cells(c.Index).Value)))
            Next
            Using doc = SpreadsheetDocument.Create(filePath, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
                Dim book = doc.AddWorkbookPart()
                book.Workbook = New Xl.Workbook()
                ' Style 1 is the built-in short date format (number format 14).
                book.AddNewPart(Of WorkbookStylesPart)().Stylesheet = New Xl.Stylesheet(
                    New Xl.Fonts(New Xl.Font()),
                    New Xl.Fills(New Xl.Fill(New Xl.PatternFill() With {.PatternType = Xl.PatternValues.None}),
                                 New Xl.Fill(New Xl.PatternFill() With {.PatternType = Xl.PatternValues.Gray125})),
                    New Xl.Borders(New Xl.Border()),
                    New Xl.CellFormats(New Xl.CellFormat(), New Xl.CellFormat() With {.NumberFormatId = 14UI, .ApplyNumberFormat = True}))
                Dim sheet = book.AddNewPart(Of WorksheetPart)()
                sheet.Worksheet = New Xl.Worksheet(data)
                book.Workbook.AppendChild(New Xl.Sheets(New Xl.Sheet() With {.Id = book.GetIdOfPart(sheet), .SheetId = 1UI, .Name = "Sheet1"}))
            End Using
        End Sub

        Private Shared Function SheetRow(values As IEnumerable(Of Object)) As Xl.Row
            Dim row As New Xl.Row()
            For Each value In values
                Select Case Type.GetTypeCode(If(value Is Nothing, GetType(Object), value.GetType()))
                    Case TypeCode.Byte To TypeCode.Decimal
                        row.Append(New Xl.Cell() With {.CellValue = New Xl.CellValue(Convert.ToDouble(value))})
                    Case TypeCode.DateTime
                        row.Append(New Xl.Cell() With {.CellValue = New Xl.CellValue(CDate(value).ToOADate()), .StyleIndex = 1UI})
                    Case Else
                        row.Append(New Xl.Cell() With {.DataType = Xl.CellValues.InlineString, .InlineString = New Xl.InlineString(New Xl.Text(Convert.ToString(value)))})
                End Select
            Next
            Return row
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Class BaseView
        Implements ISupportInitialize

        Public Event DoubleClick As EventHandler

        Public Property Name As String
        Public Property GridControl As GridControl

        Friend Sub RaiseDoubleClick(e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    ''' <summary>The columns and options of a grid, and its row lookups: row handles are row indexes.</summary>
    Public Class GridView
        Inherits BaseView

        Public ReadOnly Property Columns As New List(Of GridColumn)
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsView As New GridOptionsView()
        Public Property BorderStyle As BorderStyles

        ''' <summary>The row object (or DataRowView) of the focused row, or Nothing.</summary>
        Public Function GetFocusedRow() As Object
            If GridControl Is Nothing OrElse GridControl.CurrentRow Is Nothing Then Return Nothing
            Return GridControl.CurrentRow.DataBoundItem
        End Function

        ''' <summary>Indexes of the selected rows; the focused row when none is selected.</summary>
        Public Function GetSelectedRows() As Integer()
            If GridControl Is Nothing Then Return New Integer() {}
            Dim selected = GridControl.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).OrderBy(Function(i) i).ToArray()
            If selected.Length = 0 AndAlso GridControl.CurrentRow IsNot Nothing Then selected = {GridControl.CurrentRow.Index}
            Return selected
        End Function

        Public Function GetRow(rowHandle As Integer) As Object
            If GridControl Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= GridControl.Rows.Count Then Return Nothing
            Return GridControl.Rows(rowHandle).DataBoundItem
        End Function

        Public Sub BestFitColumns()
            If GridControl IsNot Nothing Then GridControl.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub
    End Class

    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property AllowAddRows As DefaultBoolean
        Public Property AllowDeleteRows As DefaultBoolean
    End Class

    Public Class GridOptionsView
        Public Property ShowGroupPanel As Boolean = True
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A grid column: shown only when Visible, in VisibleIndex order.</summary>
    Public Class GridColumn
        Public Property Caption As String
        Public Property FieldName As String = ""
        Public Property Name As String
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
    End Class

End Namespace
