' The page class of Default.aspx, built by Example.vbproj into bin.
Public Class DefaultPage
  Inherits System.Web.UI.Page
  Protected WithEvents Menu1 As WebControlLibrary1.DynamicMenuBar
  Protected Table1 As WebCustomControl.TableView
  Protected WithEvents Login1 As WebCustomControl.WebLoginControl
  Protected Result As System.Web.UI.WebControls.Label
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
	' A fresh two-row table is built and bound on every request. ExamplePageTests expect row 1 to
	' show Apple, left-aligned, and 3, right-aligned.
	Dim Fruit As New DataTable()
	Fruit.Columns.Add("Fruit", GetType(String))
	Fruit.Columns.Add("Count", GetType(Int32))
	Fruit.Rows.Add("Apple", 3)
	Fruit.Rows.Add("Pear", 5)
	Table1.DataSource = Fruit
	Table1.DataBind()
  End Sub
  Private Sub Menu1_BeforeReadXMLSource(ByVal sender As Object, ByVal e As EventArgs) Handles Menu1.BeforeReadXMLSource
	' The source is set inside the BeforeReadXMLSource event, so the menu reads Menu1.xml rather
	' than any earlier value.
	Menu1.XmlSource = "Menu1.xml"
  End Sub
  Private Sub Login1_Login(ByVal sender As Object, ByVal e As WebCustomControl.LoginEventArgs) Handles Login1.Login
	' The message depends only on e.IsValid. The page tests expect "valid" for guest/guest and
	' "not valid" for a wrong password.
	Result.Text = If(e.IsValid, "Login is valid", "Login is not valid")
  End Sub
End Class
