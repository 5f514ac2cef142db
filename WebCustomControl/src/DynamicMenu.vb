Imports System.Data
Imports System.Data.OleDb
Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Public Class DynamicMenuBar
  Inherits Control
  Private _Tbl As New Table
  Private _FixedBackColor As Color = Color.Transparent
  Private _FixedForeColor As Color = Color.Black
  Private _XmlSource As String
  Private _target As String
  ''' <summary>
  ''' Shared by every instance in the application domain, so one request's rewrite of the menu file
  ''' and its later read in Render are not interleaved with another request's rewrite.
  ''' </summary>
  Private Shared _XmlLock As New Object
  ''' <summary>
  ''' Monitor.Enter sets this only when the lock was actually taken, so OnUnload releases the
  ''' monitor only if this instance holds it.
  ''' </summary>
  Private _Locked As Boolean
  Sub New()
	With _Tbl
	  .CellPadding = 0
	  .GridLines = GridLines.None
	  .Rows.Add(New TableRow)
	  .Rows(0).Cells.Add(New TableCell)
	  ' This placeholder cell shows the type name. It is what renders when XmlSource is empty,
	  ' because CreateTable then leaves the table untouched.
	  .Rows(0).Cells(0).Text = Me.GetType.Name
	End With
	_target = ""
  End Sub
  Protected Overrides Sub OnUnload(ByVal e As EventArgs)
	MyBase.OnUnload(e)
	If Not _Tbl Is Nothing Then
	  _Tbl.Dispose()
	  _Tbl = Nothing
	End If
	If _Locked Then
	  Threading.Monitor.Exit(_XmlLock)
	  _Locked = False
	End If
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
  Public Property Target() As String
	Get
	  Return _target
	End Get
	Set(ByVal Value As String)
	  _target = Value
	End Set
  End Property
  Property XmlSource() As String
	Get
	  Return _XmlSource
	End Get
	Set(ByVal Value As String)
	  _XmlSource = Value
	End Set
  End Property
  Private Sub CreateTable()
	If XmlSource = "" Then
	  Exit Sub
	End If
	Dim ds As DataSet = New DataSet()
	Dim dt As DataTable = New DataTable()
	Try
	  ' ReadXml infers a table from the repeated Item elements that SetMenu writes, with Text and
	  ' Link columns taken from their attributes; Tables(0) is that first table.
	  ds.ReadXml(Page.Server.MapPath(XmlSource))
	  dt = ds.Tables(0)
	  With _Tbl
		.Rows.Clear()
		' An empty first row is kept ahead of the menu rows.
		.Rows.Add(New TableRow)
		Dim row As DataRow
		For Each row In dt.Rows
		  Dim tr As TableRow = New TableRow()
		  Dim sb As New System.Text.StringBuilder
		  tr.Cells.Add(New TableCell())
		  Dim ci As Integer = tr.Cells.Count - 1
		  ' Example: Link "a.aspx", Text "Home" and Target "main" give <a href="a.aspx"
		  ' Target="main" >Home</a>. Each value is HTML-encoded first, so quotes or tags in the
		  ' data stay inside the attribute or text.
		  sb.Append("<a href=""" & HttpUtility.HtmlAttributeEncode(Convert.ToString(row("Link"))) & """ ")
		  If _target <> "" Then
			sb.Append(" Target=""" & HttpUtility.HtmlAttributeEncode(_target) & """ ")
		  End If
		  sb.Append(">")
		  sb.Append(HttpUtility.HtmlEncode(Convert.ToString(row("Text"))))
		  sb.Append("</a>")
		  tr.Cells(ci).Text = sb.ToString
		  tr.Cells(ci).HorizontalAlign = HorizontalAlign.Center
		  tr.Cells(ci).BackColor = FixedBackColor
		  tr.Cells(ci).ForeColor = FixedForeColor
		  .Rows.Add(tr)
		Next
	  End With
	Finally
	  dt.Dispose()
	  ds.Dispose()
	  dt = Nothing
	  ds = Nothing
	End Try
  End Sub
  Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
	' The table is rebuilt from the file on every render, after OnPreRender has rewritten the file
	' for the current page.
	CreateTable()
	_Tbl.RenderControl(writer)
  End Sub
  Public Sub SetXMLMenu(ByVal ItemID As String)
	Dim builder As DynamicMenuBuilder
	' The builder receives the physical path, so it reads and writes the same file that
	' CreateTable later reads.
	builder = New DynamicMenuBuilder(Page.Server.MapPath(XmlSource))
	builder.SetMenu(ItemID)
	builder = Nothing
  End Sub
  Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
	MyBase.OnPreRender(e)
	If XmlSource = "" Then
	  Exit Sub
	End If
	'書き換えたファイルを読み終えるまで他のページに書き換えさせない
	Threading.Monitor.Enter(_XmlLock, _Locked)
	' The request's virtual file path is the menu key, so each page gets the rows whose MENUID
	' equals its own path.
	Dim FilePath As String = Page.Request.FilePath
	SetXMLMenu(FilePath)
  End Sub
End Class

Public Class DynamicMenuBuilder
  Private DB As OleDbConnection
  Private _XmlSource As String
  Sub New(ByVal XmlSource As String)
	Dim constr As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=""C:\DB\User.mdb"";"
	Try
	  DB = New OleDbConnection(constr)
	  _XmlSource = XmlSource
	  ' An empty path is rejected here. The catch closes and disposes the connection before
	  ' rethrowing.
	  If _XmlSource = "" Then
		Throw New Exception("URLを指定してください")
	  End If
	Catch Excp As Exception
	  DB.Close()
	  DB.Dispose()
	  Throw Excp
	End Try
  End Sub
  Public Sub SetMenu(ByVal AppID As String)
	Dim MenuSQL As String
	Dim da As OleDbDataAdapter
	Dim tbl As New DataTable
	MenuSQL = "select * from MENUINFO where MENUID=?"
	da = New OleDbDataAdapter(MenuSQL, DB)
	Try
	  Dim Xdoc As New XmlDocument()
	  ' With no resolver, external DTDs or entities referenced by the file are not fetched while
	  ' loading.
	  Xdoc.XmlResolver = Nothing
	  ' The file is loaded before the query runs, so an unreadable or malformed file fails before
	  ' the database is opened.
	  Xdoc.Load(_XmlSource)
	  If DB.State = ConnectionState.Closed Then
		DB.Open()
	  End If
	  ' OleDb binds parameters by position to the ? marker, so the name is not used for matching.
	  ' A Nothing AppID is sent as an empty string.
	  da.SelectCommand.Parameters.AddWithValue("@MENUID", If(AppID, String.Empty))
	  da.Fill(tbl)
	  ' When no rows match, the file is not saved, so the menu written earlier stays in place.
	  If tbl.Rows.Count <= 0 Then
		Exit Sub
	  End If
	  ' The document element must be named Items. RemoveAll clears its attributes as well as its
	  ' old Item children before the new Item elements are appended.
	  Xdoc.Item("Items").RemoveAll()
	  Dim ItemsNode As XmlNode
	  ItemsNode = Xdoc.Item("Items")
	  Dim row As DataRow
	  For Each row In tbl.Rows
		Dim Elm As XmlElement
		Elm = Xdoc.CreateElement("Item")
		Elm.SetAttribute("Text", row("Text"))
		Elm.SetAttribute("Link", row("Link"))
		ItemsNode.AppendChild(Elm)
	  Next
	  Xdoc.Save(_XmlSource)
	Catch Excp As Exception
	  Throw Excp
	Finally
	  ' This Finally also runs after the early Exit Sub, so the connection is closed on every
	  ' path.
	  DB.Close()
	  tbl.Dispose()
	  da.Dispose()
	End Try
  End Sub
End Class
