''' <summary>
''' Renders controls straight to HTML strings, with no page around them, and checks the markup. It
''' covers TableView bound to a DataTable, a DataSet or a DataView, with and without its numbering
''' column, and a DynamicMenuBar that has no XML source. Render and BoundTableView build what the
''' tests share.
''' </summary>
Public Class ControlTests
  ''' <summary>
  ''' RenderControl writes the markup through an HtmlTextWriter into the StringWriter, so each test
  ''' can match substrings of the returned text.
  ''' </summary>
  Private Function Render(ByVal Control As System.Web.UI.Control) As String
	Dim Html As New StringWriter()
	Control.RenderControl(New System.Web.UI.HtmlTextWriter(Html))
	Return Html.ToString()
  End Function

  Private Function BoundTableView(ByVal HasSeqColumn As Boolean) As WebCustomControl.TableView
	Dim Data As New DataTable()
	Data.Columns.Add("Name", GetType(String))
	Data.Columns.Add("Age", GetType(Int32))
	' The tags in Ann's name test HTML encoding, and Bob's DBNull age tests the "(null)" text.
	Data.Rows.Add("<b>Ann</b>", 30)
	Data.Rows.Add("Bob", DBNull.Value)
	Dim View As New WebCustomControl.TableView()
	View.HasSeqColumn = HasSeqColumn
	View.DataSource = Data
	View.DataBind()
	Return View
  End Function

  <Fact>
  Sub TableViewRendersHeaderNumberedRowsAndEncodedValues()
	Dim View As WebCustomControl.TableView = BoundTableView(True)
	Dim Html As String = Render(View)
	' Header cells and number cells share this fixed blue and white style. Data cells carry only
	' an alignment: left for the String column and right for the Int32 column.
	Dim Fixed As String = "style=""background-color:Blue;color:White;"""
	Assert.Contains("<td align=""center"" " & Fixed & ">No</td><td align=""center"" " & Fixed & ">Name</td><td align=""center"" " & Fixed & ">Age</td>", Html)
	Assert.Contains("<td align=""right"" " & Fixed & ">1</td><td align=""left"">&lt;b&gt;Ann&lt;/b&gt;</td><td align=""right"">30</td>", Html)
	Assert.Contains("<td align=""right"" " & Fixed & ">2</td><td align=""left"">Bob</td><td align=""right"">(null)</td>", Html)
	' RowCount is compared as a Long and matches the two bound rows.
	Assert.Equal(2L, View.RowCount)
  End Sub

  <Fact>
  Sub TableViewWithoutSeqColumnHasNoNumbers()
	Dim Html As String = Render(BoundTableView(False))
	Assert.DoesNotContain(">No</td>", Html)
	' With HasSeqColumn False, the first cell of each row is the data's first column.
	Assert.Matches("<tr>\s*<td[^>]*>Name</td>", Html)
	Assert.Matches("<tr>\s*<td align=""left"">Bob</td>", Html)
  End Sub

  <Fact>
  Sub TableViewTakesTheTableOfADataSetAndTheRowsOfADataView()
	Dim Data As New DataTable()
	Data.Columns.Add("Name", GetType(String))
	Data.Rows.Add("Ann")
	Data.Rows.Add("Bob")
	Dim Tables As New DataSet()
	Tables.Tables.Add(Data)
	Dim FromSet As New WebCustomControl.TableView()
	FromSet.DataSource = Tables
	FromSet.DataBind()
	Assert.Contains(">2</td><td align=""left"">Bob</td>", Render(FromSet))
	Dim FromView As New WebCustomControl.TableView()
	' The row filter keeps only Bob, so numbering starts at 1 here, while through the DataSet Bob
	' is row 2.
	FromView.DataSource = New DataView(Data, "Name = 'Bob'", "", DataViewRowState.CurrentRows)
	FromView.DataBind()
	Assert.Contains(">1</td><td align=""left"">Bob</td>", Render(FromView))
	Assert.Equal(1L, FromView.RowCount)
  End Sub

  <Fact>
  Sub XmlMenuWithoutXmlSourceRendersItsPlaceholder()
	' With no XmlSource set, the menu renders a single row whose cell holds its own type name.
	Assert.Matches("<tr>\s*<td>DynamicMenuBar</td>\s*</tr>", Render(New WebControlLibrary1.DynamicMenuBar()))
  End Sub
End Class
