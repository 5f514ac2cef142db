' Stand-in for the Jet OLE DB provider, which Mono lacks: it hands the SQL on to SQLite through
' Mono.Data.Sqlite. The environment variable OLEDB_DATA_ROOT stands for the drive of the
' connection string's Data Source, so C:\DB\User.mdb opens $OLEDB_DATA_ROOT/DB/User.mdb.
Namespace Global.System.Data.OleDb
  Public Class OleDbConnection
	Implements IDisposable
	Friend Sqlite As Mono.Data.Sqlite.SqliteConnection
	Sub New(ByVal ConnectionString As String)
	  Dim Builder As New Common.DbConnectionStringBuilder()
	  Builder.ConnectionString = ConnectionString
	  Dim Source As String = CStr(Builder("Data Source"))
	  Source = Source.Substring(Source.IndexOf(":"c) + 1).Replace("\"c, "/"c)
	  Sqlite = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("OLEDB_DATA_ROOT") & Source)
	End Sub
	ReadOnly Property State() As ConnectionState
	  Get
		Return Sqlite.State
	  End Get
	End Property
	Sub Open()
	  Sqlite.Open()
	End Sub
	Sub Close()
	  Sqlite.Close()
	End Sub
	Sub Dispose() Implements IDisposable.Dispose
	  Sqlite.Dispose()
	End Sub
  End Class

  Public Class OleDbDataAdapter
	Implements IDisposable
	Private Adapter As Mono.Data.Sqlite.SqliteDataAdapter
	Sub New(ByVal SelectCommandText As String, ByVal Connection As OleDbConnection)
	  Adapter = New Mono.Data.Sqlite.SqliteDataAdapter(SelectCommandText, Connection.Sqlite)
	End Sub
	ReadOnly Property SelectCommand() As Mono.Data.Sqlite.SqliteCommand
	  Get
		Return Adapter.SelectCommand
	  End Get
	End Property
	Function Fill(ByVal Table As DataTable) As Integer
	  Return Adapter.Fill(Table)
	End Function
	Sub Dispose() Implements IDisposable.Dispose
	  Adapter.Dispose()
	End Sub
  End Class
End Namespace
