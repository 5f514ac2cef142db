''' <summary>
''' Checks LoginCheck and DynamicMenuBuilder against the SQLite file that TestDatabase builds. That
''' file holds the pair tester/secret and two MENUINFO rows for /menu.aspx.
''' </summary>
Public Class DatabaseTests
  Private ReadOnly Folder As String = TestDatabase.Root

  <Fact>
  Sub LoginCheckFindsOnlyAStoredPair()
	Assert.True(New WebCustomControl.LoginCheck("tester", "secret").isLogin())
	Assert.False(New WebCustomControl.LoginCheck("tester", "wrong").isLogin())
	Assert.False(New WebCustomControl.LoginCheck("", "").isLogin())
  End Sub

  <Fact>
  Sub SetMenuRewritesItemsOnlyForAnIdWithRows()
	Dim Menu As String = Folder & "/menu.xml"
	Dim Original As String = "<Items><Item Text=""Old"" Link=""old.aspx"" /></Items>"
	File.WriteAllText(Menu, Original)
	Dim Builder As New WebCustomControl.DynamicMenuBuilder(Menu)
	' /none.aspx has no MENUINFO rows, so the file must stay exactly as written.
	Builder.SetMenu("/none.aspx")
	Assert.Equal(Original, File.ReadAllText(Menu))
	Builder.SetMenu("/menu.aspx")
	' The expected items follow the order of the two inserted rows, Top then Mail, with Text and
	' Link taken from each row.
	Assert.Equal({"Top top.aspx", "Mail mail.aspx"}, XDocument.Load(Menu).Root.Elements("Item").Select(Function(Item) Item.@Text & " " & Item.@Link))
  End Sub

  <Fact>
  Sub MenuBuilderRefusesAnEmptySource()
	Assert.Equal("URLを指定してください", Assert.Throws(Of Exception)(Function() New WebCustomControl.DynamicMenuBuilder("")).Message)
  End Sub
End Class
