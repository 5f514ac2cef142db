Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Data.OleDb
'ユーザ認証を行うコントロール
'入力項目はユーザIDとパスワード
Public Class WebLoginControl
	Inherits Control
	Implements INamingContainer
	''' <summary>
	''' Raised after each button click, carrying whether the entered user ID and password matched a
	''' stored record.
	''' </summary>
	Public Event Login(ByVal sender As Object, ByVal e As LoginEventArgs)
	Dim tbl As New Table
	Dim txtUserID As New TextBox
	Dim txtPassword As New TextBox
	Private WithEvents BtnLogin As New Button
	Property UserID() As String
		Get
			Return txtUserID.Text
		End Get
		Set(ByVal Value As String)
			txtUserID.Text = Value
		End Set
	End Property
	Property Password() As String
		Get
			Return txtPassword.Text
		End Get
		Set(ByVal Value As String)
			txtPassword.Text = Value
		End Set
	End Property
	Protected Overrides Sub CreateChildControls()
		Controls.Add(txtUserID)
		Controls.Add(txtPassword)
		Controls.Add(BtnLogin)
		Controls.Add(tbl)
		'パスワード入力欄をパスワードタイプにする
		txtPassword.TextMode = TextBoxMode.Password
		BtnLogin.Text = "Login"
		tbl.CellPadding = 2
		tbl.GridLines = GridLines.None
		With tbl.Rows
			' The layout has three rows of two cells: a label with the user ID box, a label with
			' the password box, then an empty cell beside the button.
			.AddRange(New TableRow() {New TableRow(), New TableRow(), New TableRow()})
		End With
		With tbl.Rows(0).Cells
			.AddRange(New TableCell() {New TableCell(), New TableCell})
		End With
		tbl.Rows(0).Cells(0).Text = "ユーザID"
		tbl.Rows(0).Cells(1).Controls.Add(txtUserID)
		With tbl.Rows(1).Cells
			.AddRange(New TableCell() {New TableCell(), New TableCell})
		End With
		tbl.Rows(1).Cells(0).Text = "パスワード"
		tbl.Rows(1).Cells(1).Controls.Add(txtPassword)
		With tbl.Rows(2).Cells
			.AddRange(New TableCell() {New TableCell(), New TableCell})
		End With
		tbl.Rows(2).Cells(1).Controls.Add(BtnLogin)
	End Sub
	''' <summary>
	''' The text boxes are read as posted back and checked against the database, and Login is raised
	''' with the result. If the check throws, no event is raised, but Free still runs.
	''' </summary>
	Private Sub BtnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLogin.Click
		Dim lc As LoginCheck
		Dim IsLogin As Boolean
		lc = New LoginCheck(UserID, Password)
		Try
			IsLogin = lc.isLogin
			RaiseEvent Login(Me, New LoginEventArgs(IsLogin))
		Finally
			lc.Free()
		End Try
	End Sub
	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
		EnsureChildControls() '子コントロールはRender前に初期化する
		RenderChildren(writer)
	End Sub
End Class


'ログインイベント用クラス
Public Class LoginEventArgs
	Private _IsLogin As Boolean
	Sub New(ByVal Value As Boolean)
		_IsLogin = Value
	End Sub
	''' <summary>
	''' True when the lookup found at least one matching row.
	''' </summary>
	ReadOnly Property IsValid() As Boolean
		Get
			Return _IsLogin
		End Get
	End Property
End Class

'ログイン処理
'データベースでユーザの有効性をチェックする
Public Class LoginCheck
  Private _UsrID As String
  Private _Pwd As String
  Private DB As OleDbConnection
  Sub New(ByVal UserID As String, ByVal Password As String)
	Dim constr As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=""C:\DB\User.mdb"";"
	'DBとの接続
	_UsrID = UserID
	_Pwd = Password
	Try
	  ' The connection is only created here. isLogin opens it and closes it on each call.
	  DB = New OleDbConnection(constr)
	Catch Excp As Exception
		DB.Close()
		DB.Dispose()
		Throw Excp
	End Try
  End Sub
  Function isLogin() As Boolean
	Dim sql As String
	Dim da As OleDbDataAdapter
	Dim tbl As New DataTable("TBL")
	' Both values are bound as parameters and matched to the ? marks by position, so USERID must
	' be added before PASSWORD.
	sql = "select * from LOGININFO where " & "USERID=? AND " & "PASSWORD=?"
	da = New OleDbDataAdapter(sql, DB)
	Try
	  If DB.State = ConnectionState.Closed Then
		DB.Open()
	  End If
	  ' A Nothing user ID or password is sent as an empty string.
	  da.SelectCommand.Parameters.AddWithValue("@USERID", If(_UsrID, String.Empty))
	  da.SelectCommand.Parameters.AddWithValue("@PASSWORD", If(_Pwd, String.Empty))
	  da.Fill(tbl)
	  ' Any matching row counts as success. The Finally block still closes the connection after
	  ' Return.
	  If tbl.Rows.Count > 0 Then
		Return True
	  End If
	  Return False
	Catch Excp As Exception
	  Throw Excp
	Finally
	  DB.Close()
	  tbl.Dispose()
	  da.Dispose()
	End Try
  End Function
  Sub Free()
	' The click handler calls this after the check, and by then isLogin's Finally has already
	' closed the connection.
	Finalize()
  End Sub
End Class
