Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Public Class TableView
  Inherits Control
  Private _Tbl As New Table
  Private _FixedBackColor As Color = Color.Blue
  Private _FixedForeColor As Color = Color.White
  Private _DataSource As Object
  Private _DTbl As DataTable
  ''' <summary>
  ''' When True, a "No" column holding 1-based row numbers is inserted as the first column.
  ''' </summary>
  Public HasSeqColumn As Boolean = True
  Sub New()
	With _Tbl
	  .CellPadding = 2
	  .GridLines = GridLines.Both
	  .Rows.Add(New TableRow)
	  .Rows(0).Cells.Add(New TableCell)
	  .Rows(0).Cells(0).Text = Me.GetType.Name
	End With
  End Sub
  Protected Overrides Sub OnUnload(ByVal e As EventArgs)
	MyBase.OnUnload(e)
	If Not _Tbl Is Nothing Then
	  _Tbl.Dispose()
	  _Tbl = Nothing
	End If
	If Not _DTbl Is Nothing Then
	  _DTbl.Dispose()
	  _DTbl = Nothing
	End If
	_DataSource = Nothing
  End Sub
  Public Property FixedBackColor() As Color
	Get
	  Return _FixedBackColor
	End Get
	Set(ByVal Value As Color)
	  _FixedBackColor = Value
	End Set
  End Property
  Public Property FixedForeColor() As Color
	Get
	  Return _FixedForeColor
	End Get
	Set(ByVal Value As Color)
	  _FixedForeColor = Value
	End Set
  End Property
  Public Property DataSource() As Object
	Get
	  Return _DataSource
	End Get
	Set(ByVal Value As Object)
	  _DataSource = Value
	  ' The source is converted at assignment, and a DataView is copied through ToTable, so later
	  ' filter changes to the view are not seen. DataBind must follow to rebuild the table.
	  SetDataSourceToDataTable(Value, _DTbl)
	End Set
  End Property
  ReadOnly Property RowCount() As Long
	Get
	  ' The header row is subtracted: 3 data rows make 4 table rows and return 3. Before DataBind,
	  ' the single placeholder row gives 0.
	  Return _Tbl.Rows.Count - 1
	End Get
  End Property
  Private Sub SetDataSourceToDataTable(ByVal Source As Object, ByRef Tbl As DataTable)
	' The exact-type test sends a derived DataTable to the final cast, which still succeeds. Any
	' other type makes that cast throw, and a Nothing source throws on GetType.
	If Source.GetType Is GetType(DataTable) Then
	  Tbl = CType(Source, DataTable)
	ElseIf TypeOf Source Is DataView Then
	  Tbl = CType(Source, DataView).ToTable()
	ElseIf TypeOf Source Is DataSet Then
	  Tbl = CType(Source, DataSet).Tables(0)
	Else
	  Tbl = CType(Source, DataTable)
	End If
  End Sub
  Private Sub CreateTable(ByVal Tbl As DataTable)
	With _Tbl
	  .Rows.Clear()
	  .Rows.Add(New TableRow)
	  Dim i As Integer
	  For i = 0 To Tbl.Columns.Count - 1
		.Rows(0).Cells.Add(New TableCell)
		.Rows(0).Cells(i).Text = HttpUtility.HtmlEncode(Tbl.Columns(i).ColumnName)
		.Rows(0).Cells(i).HorizontalAlign = HorizontalAlign.Center
		.Rows(0).Cells(i).BackColor = FixedBackColor
		.Rows(0).Cells(i).ForeColor = FixedForeColor
	  Next
	  If HasSeqColumn Then
		' The number cell is inserted after the header loop so that the loop's index i still
		' matches column i. The data rows below follow the same order.
		.Rows(0).Cells.AddAt(0, New TableCell)
		.Rows(0).Cells(0).Text = "No"
		.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
		.Rows(0).Cells(0).BackColor = FixedBackColor
		.Rows(0).Cells(0).ForeColor = FixedForeColor
	  End If
	  Dim iRow As Long
	  For iRow = 0 To Tbl.Rows.Count - 1
		.Rows.Add(New TableRow)
		Dim iCol As Integer
		For iCol = 0 To Tbl.Columns.Count - 1
		  .Rows(iRow + 1).Cells.Add(New TableCell)
		  ' Type names are compared, so only Int32 columns are right-aligned; other numeric types
		  ' align left.
		  If Tbl.Columns(iCol).DataType.Name = GetType(Int32).Name Then
			.Rows(iRow + 1).Cells(iCol).HorizontalAlign = HorizontalAlign.Right
		  Else
			.Rows(iRow + 1).Cells(iCol).HorizontalAlign = HorizontalAlign.Left
		  End If
		  ' DBNull shows as "(null)". Every value is converted with CStr and HTML-encoded before
		  ' it becomes literal text.
		  .Rows(iRow + 1).Cells(iCol).Controls.Add(New LiteralControl(HttpUtility.HtmlEncode(CStr(IIf(IsDBNull(Tbl.Rows(iRow).Item(iCol)), "(null)", Tbl.Rows(iRow).Item(iCol))))))
		Next
		If HasSeqColumn Then
		  .Rows(iRow + 1).Cells.AddAt(0, New TableCell)
		  ' Source row iRow becomes table row iRow + 1 because row 0 is the header, so the first
		  ' data row is numbered 1.
		  .Rows(iRow + 1).Cells(0).Text = (iRow + 1).ToString
		  .Rows(iRow + 1).Cells(0).HorizontalAlign = HorizontalAlign.Right
		  .Rows(iRow + 1).Cells(0).BackColor = FixedBackColor
		  .Rows(iRow + 1).Cells(0).ForeColor = FixedForeColor
		End If
	  Next
	End With
  End Sub
  Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
	_Tbl.RenderControl(writer)
  End Sub
  Public Overrides Sub DataBind()
	MyBase.DataBind()
	' The table is built here from the last assigned source, not in Render. Without a DataBind
	' call, the placeholder row is what renders.
	CreateTable(_DTbl)
  End Sub
End Class
