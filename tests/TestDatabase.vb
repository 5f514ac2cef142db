' User.mdb made in a temporary folder from User.sql, the example's rows and the tests' own;
' OLEDB_DATA_ROOT points at that folder.
Module TestDatabase
  Public ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
  Public ReadOnly Root As String = Make()

  Private Function Make() As String
	Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
	Directory.CreateDirectory(Folder & "/DB")
	Using Db As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Folder & "/DB/User.mdb")
	  Db.Open()
	  Dim Sql As String = File.ReadAllText(Repo & "/WebCustomControl/db/User.sql") & File.ReadAllText(Repo & "/example/rows.sql") &
		"INSERT INTO LOGININFO VALUES ('tester', 'secret'); INSERT INTO MENUINFO VALUES ('/menu.aspx', 'Top', 'top.aspx'), ('/menu.aspx', 'Mail', 'mail.aspx');"
	  Using Command As New Mono.Data.Sqlite.SqliteCommand(Sql, Db)
		Command.ExecuteNonQuery()
	  End Using
	End Using
	Environment.SetEnvironmentVariable("OLEDB_DATA_ROOT", Folder)
	Return Folder
  End Function
End Module
