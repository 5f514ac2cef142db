' Hosts a copy of the example in ASP.NET and asks it for Default.aspx, as a browser would.
Public Class PageHost
  Inherits MarshalByRefObject
  ''' <summary>
  ''' Runs inside the hosted application's domain. ProcessRequest handles one request and writes the
  ''' response into Html, which goes back to the caller as a string.
  ''' </summary>
  Function Request(ByVal Form As String) As String
	Dim Html As New StringWriter()
	HttpRuntime.ProcessRequest(New FormRequest(Form, Html))
	Return Html.ToString()
  End Function
End Class

' A GET of Default.aspx, or with a form a POST of it.
Public Class FormRequest
  Inherits System.Web.Hosting.SimpleWorkerRequest
  Private Body As Byte()
  Sub New(ByVal Form As String, ByVal Output As TextWriter)
	' The request is always for Default.aspx with an empty query, and the response goes to Output.
	MyBase.New("Default.aspx", "", Output)
	' Nothing means a GET. Any string, even an empty one, means a POST whose body is its UTF-8
	' bytes.
	If Form IsNot Nothing Then Body = Text.Encoding.UTF8.GetBytes(Form)
  End Sub
  Public Overrides Function GetHttpVerbName() As String
	Return If(Body Is Nothing, "GET", "POST")
  End Function
  Public Overrides Function GetPreloadedEntityBody() As Byte()
	Return Body
  End Function
  Public Overrides Function GetKnownRequestHeader(ByVal Index As Integer) As String
	' Only when there is a body does the request report a urlencoded content type and its length,
	' so ASP.NET parses the body as form fields. Every other header comes from the base class.
	If Body IsNot Nothing AndAlso Index = HeaderContentType Then Return "application/x-www-form-urlencoded"
	If Body IsNot Nothing AndAlso Index = HeaderContentLength Then Return Body.Length.ToString()
	Return MyBase.GetKnownRequestHeader(Index)
  End Function
End Class

Public Class ExamplePageTests
  ''' <summary>
  ''' Being Shared, the site is copied and the host started once, for all tests of this class.
  ''' </summary>
  Private Shared ReadOnly Host As PageHost = StartHost()

  Private Shared Function StartHost() As PageHost
	Dim Site As String = TestDatabase.Root & "/site"
	Dim Example As String = TestDatabase.Repo & "/example"
	Directory.CreateDirectory(Site & "/bin")
	' Top-level files of example and example/bin keep their relative paths under Site. Other
	' subfolders are not copied.
	For Each Source As String In Directory.GetFiles(Example).Concat(Directory.GetFiles(Example & "/bin"))
	  File.Copy(Source, Site & Source.Substring(Example.Length))
	Next
	' The test assembly goes into bin so the host domain can load PageHost and FormRequest.
	File.Copy(GetType(PageHost).Assembly.Location, Site & "/bin/Tests.dll")
	' The call returns a proxy to a PageHost created in a new domain rooted at Site under "/".
	Return CType(System.Web.Hosting.ApplicationHost.CreateApplicationHost(GetType(PageHost), "/", Site), PageHost)
  End Function

  Private Function LogIn(ByVal Password As String) As String
	Dim Page As String = Host.Request(Nothing)
	Dim Form As String = ""
	' The postback needs the hidden __VIEWSTATE and __EVENTVALIDATION values from the first GET,
	' URL-encoded.
	For Each Field As Match In Regex.Matches(Page, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
	  Form &= Field.Groups(1).Value & "=" & HttpUtility.UrlEncode(Field.Groups(2).Value) & "&"
	Next
	Dim Inputs As MatchCollection = Regex.Matches(Page, "name=""(Login1\$\w+)""")
	' The first three Login1$ inputs are taken as user name, password and button, in that order,
	' and filled with guest, Password and Login.
	Return Host.Request(Form & Inputs(0).Groups(1).Value & "=guest&" & Inputs(1).Groups(1).Value & "=" & Password & "&" & Inputs(2).Groups(1).Value & "=Login")
  End Function

  <Fact>
  Sub XmlMenuShowsItsFileItemsInItsColour()
	Dim Cell As String = "<td align=""center"" style=""background-color:Yellow;color:Black;"">"
	Assert.Matches(Cell & "<a href=""Default.aspx"" >Home</a></td>\s*</tr><tr>\s*" & Cell & "<a href=""Default.aspx\?page=help"" >Help</a>", Host.Request(Nothing))
  End Sub

  <Fact>
  Sub DatabaseMenuShowsThePageRowsEncodedWithTarget()
	Dim Html As String = Host.Request(Nothing)
	Assert.Contains("<a href=""Default.aspx?page=news""  Target=""_blank"" >News</a>", Html)
	' The ampersands in the link and in the text come out as &amp;, and each database link carries
	' Target="_blank".
	Assert.Contains("<a href=""Default.aspx?page=qa&amp;lang=ja""  Target=""_blank"" >Q&amp;A</a>", Html)
  End Sub

  <Fact>
  Sub DatabaseMenuStaysWholeWhenPagesAreAskedForAtOnce()
	' Forty GETs, four at a time, must each still contain the News item.
	Dim Pages As String() = Enumerable.Range(0, 40).AsParallel().WithDegreeOfParallelism(4).Select(Function(I) Host.Request(Nothing)).ToArray()
	Assert.All(Pages, Sub(Html) Assert.Contains(">News</a>", Html))
  End Sub

  <Fact>
  Sub TableViewShowsThePageTable()
	Assert.Matches(">1</td><td align=""left"">Apple</td><td align=""right"">3</td>", Host.Request(Nothing))
  End Sub

  <Fact>
  Sub LoginTellsThePageWhetherThePairIsStored()
	Assert.Contains("<span id=""Result"">Login is valid</span>", LogIn("guest"))
	Assert.Contains("<span id=""Result"">Login is not valid</span>", LogIn("wrong"))
  End Sub
End Class
