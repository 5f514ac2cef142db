' Renders a vertical menu as an HTML table of links, rebuilt from an XML file each time the
' control renders. Render first raises BeforeReadXMLSource, so handlers can still set XmlSource or
' the colors, then calls CreateTable, then writes the table. CreateTable replaces the table's rows
' with one centred link cell per row of the XML data. If XmlSource is empty, the table is left
' unchanged. The table is disposed on unload.
Imports System.Drawing
Imports System.Text
Imports System.Web.UI.WebControls

Public Class DynamicMenuBar
    Inherits System.Web.UI.Control

    Private _Tbl As New System.Web.UI.WebControls.Table
    Private _FixedBackColor As Color = Color.Transparent
    Private _FixedForeColor As Color = Color.Black
    Private _XmlSource As String

    Sub New()

        _Tbl.CellPadding = 0
        _Tbl.GridLines = GridLines.None

        ' Placeholder row showing the class name; it is what renders while XmlSource is empty.
        _Tbl.Rows.Add(New System.Web.UI.WebControls.TableRow)
        _Tbl.Rows(0).Cells.Add(New System.Web.UI.WebControls.TableCell)
        _Tbl.Rows(0).Cells(0).Text = Me.GetType.Name

    End Sub

    Protected Overrides Sub OnUnload(ByVal e As System.EventArgs)

        MyBase.OnUnload(e)

        ' After disposal the field is set to Nothing, so a repeated unload skips it.
        If Not (_Tbl Is Nothing) Then
            _Tbl.Dispose()
            _Tbl = Nothing
        End If

    End Sub

    Public Property FixedBackColor() As Color
        Get
            Return Me._FixedBackColor
        End Get
        Set(ByVal Value As Color)
            _FixedBackColor = Value
        End Set
    End Property

    Public Property FixedForeColor() As Color
        Get
            Return Me._FixedForeColor
        End Get
        Set(ByVal Value As Color)
            _FixedForeColor = Value
        End Set
    End Property

    Public Property XmlSource() As String
        Get
            Return _XmlSource
        End Get
        Set(ByVal Value As String)
            _XmlSource = Value
        End Set
    End Property

    'Definizione dell'evento
    Public Event BeforeReadXMLSource(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub CreateTable()

        ' In VB, Nothing also equals "", so an unset source skips reading and keeps the current
        ' rows.
        If XmlSource = "" Then
            Exit Sub
        End If

        Dim oDs As New Data.DataSet
        Dim oDt As New Data.DataTable

        Try

            ' The path is mapped to a file on the server, and only the first data table is used; a
            ' read failure propagates after Finally disposes the data objects.
            oDs.ReadXml(Page.Server.MapPath(XmlSource))
            oDt = oDs.Tables(0)

            _Tbl.Rows.Clear()
            ' The blank row added here stays ahead of the link rows.
            _Tbl.Rows.Add(New System.Web.UI.WebControls.TableRow)

            Dim oDr As Data.DataRow

            For Each oDr In oDt.Rows

                Dim oTr As New TableRow
                Dim sHtml As New StringBuilder

                oTr.Cells.Add(New TableCell)
                Dim idxClCollection As Integer = oTr.Cells.Count - 1

                ' Every data row must have Link and Text columns.
                sHtml.Append("<a href=""" + oDr("Link") + """ ")

                sHtml.Append(">")
                sHtml.Append(oDr("Text"))
                sHtml.Append("</a>")

                oTr.Cells(idxClCollection).Text = sHtml.ToString
                oTr.Cells(idxClCollection).HorizontalAlign = HorizontalAlign.Center
                oTr.Cells(idxClCollection).BackColor = Me.FixedBackColor
                oTr.Cells(idxClCollection).ForeColor = Me.FixedForeColor

                _Tbl.Rows.Add(oTr)

            Next

        Finally

            oDt.Dispose()
            oDs.Dispose()

            oDt = Nothing
            oDs = Nothing

        End Try

    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        'Gestione e lancio evento BeforeReadXMLSource.
        RaiseEvent BeforeReadXMLSource(Me, New System.EventArgs)

        CreateTable()

        _Tbl.RenderControl(writer)

    End Sub

End Class
