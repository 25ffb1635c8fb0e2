' Obout.Grid: a small working replacement of the outside Obout grid control (Grid, Column, GridTemplate,
' GridRecordEventArgs), with only what the pages and their markup use. It renders its DataSource as a
' plain HTML table with a checkbox per row, keeps the rows in ViewState, gives the checked rows as
' SelectedRecords on any postback of the form, and raises its commands as full-form postbacks:
'   __doPostBack('<grid UniqueID>', 'Insert' | 'Update' | 'Delete' | 'Rebind' [ & ':' & row index ])
' GridRecordEventArgs.Record holds the row's fields (when a row index is given) and every posted form field
' named '<grid UniqueID>$Record$<key>'. After a command the grid raises Rebind and shows Record("Error").
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.Obout.Grid

    Public Delegate Sub GridRecordEventHandler(ByVal sender As Object, ByVal e As GridRecordEventArgs)

    Public Class GridRecordEventArgs
        Inherits EventArgs

        Private ReadOnly _record As Hashtable

        Public Sub New(ByVal record As Hashtable)
            _record = record
        End Sub

        Public ReadOnly Property Record() As Hashtable
            Get
                Return _record
            End Get
        End Property
    End Class

    ''' <summary>One column: the row field it shows (and keys the records by), or a template.</summary>
    Public Class Column
        Public Property ID As String
        Public Property DataField As String = ""
        Public Property HeaderText As String = ""
        Public Property Visible As Boolean = True
        ''' <summary>Shows a Delete command in the column's cells.</summary>
        Public Property AllowDelete As Boolean
        Public Property TemplateId As String = ""
        Public Property HeaderTemplateId As String = ""
    End Class

    Public Class ColumnCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return CType(List(index), Column)
            End Get
        End Property

        Public Sub Add(ByVal value As Column)
            List.Add(value)
        End Sub
    End Class

    ''' <summary>Cell or header content; {Field} is replaced by the row's HTML-encoded value, {Field:url} by
    ''' its URL-encoded value, {_index} by the row index.</summary>
    <ParseChildren(True)>
    Public Class GridTemplate
        Inherits Control

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(Control))>
        Public Property Template As ITemplate
    End Class

    Public Class GridTemplateCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As GridTemplate
            Get
                Return CType(List(index), GridTemplate)
            End Get
        End Property

        Public Sub Add(ByVal value As GridTemplate)
            List.Add(value)
        End Sub
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class Grid
        Inherits Control
        Implements IPostBackEventHandler

        Private ReadOnly _columns As New ColumnCollection
        Private ReadOnly _templates As New GridTemplateCollection
        Private _selection As ArrayList
        Private _message As String = ""

        Public Event InsertCommand As GridRecordEventHandler
        Public Event UpdateCommand As GridRecordEventHandler
        Public Event DeleteCommand As GridRecordEventHandler
        Public Event Rebind As EventHandler

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns() As ColumnCollection
            Get
                Return _columns
            End Get
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Templates() As GridTemplateCollection
            Get
                Return _templates
            End Get
        End Property

        Public Property DataSource As Object

        ''' <summary>Name of a client function called as fn(command, record) before the grid's own Delete
        ''' command posts; returning false cancels it.</summary>
        Public Property OnClientCommand As String = ""

        Private ReadOnly Property Rows() As ArrayList
            Get
                If ViewState("Rows") Is Nothing Then
                    ViewState("Rows") = New ArrayList
                End If
                Return CType(ViewState("Rows"), ArrayList)
            End Get
        End Property

        Public Overrides Sub DataBind()
            Dim view As DataView = Nothing
            If TypeOf DataSource Is DataView Then
                view = CType(DataSource, DataView)
            ElseIf TypeOf DataSource Is DataTable Then
                view = CType(DataSource, DataTable).DefaultView
            End If
            Dim newRows As New ArrayList
            If view IsNot Nothing Then
                For Each drv As DataRowView In view
                    Dim values(_columns.Count - 1) As String
                    For i As Integer = 0 To _columns.Count - 1
                        values(i) = FieldText(drv, _columns(i).DataField)
                    Next
                    newRows.Add(values)
                Next
            End If
            ViewState("Rows") = newRows
            ' New rows: the posted selection no longer refers to them.
            _selection = New ArrayList
        End Sub

        Private Shared Function FieldText(ByVal drv As DataRowView, ByVal field As String) As String
            ' DataColumnCollection finds a column name regardless of case (PostgreSQL answers in lower case).
            If field = "" OrElse Not drv.DataView.Table.Columns.Contains(field) Then
                Return ""
            End If
            Dim value As Object = drv.Row(field)
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return ""
            ElseIf TypeOf value Is Date Then
                Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
            End If
            Return Convert.ToString(value)
        End Function

        Private Function RecordOf(ByVal index As Integer) As Hashtable
            Dim values As String() = CType(Rows(index), String())
            Dim record As New Hashtable
            For i As Integer = 0 To _columns.Count - 1
                If _columns(i).DataField <> "" AndAlso i < values.Length Then
                    record(_columns(i).DataField) = values(i)
                End If
            Next
            Return record
        End Function

        ''' <summary>The row indexes checked in the posted form.</summary>
        Private Function SelectedIndexes() As ArrayList
            If _selection Is Nothing Then
                _selection = New ArrayList
                If Page IsNot Nothing AndAlso Page.IsPostBack Then
                    Dim posted As String = Page.Request.Form(UniqueID & "$sel")
                    If posted IsNot Nothing Then
                        For Each part As String In posted.Split(","c)
                            Dim index As Integer
                            If Integer.TryParse(part, index) AndAlso index >= 0 AndAlso index < Rows.Count AndAlso Not _selection.Contains(index) Then
                                _selection.Add(index)
                            End If
                        Next
                    End If
                End If
            End If
            Return _selection
        End Function

        ''' <summary>Nothing when no row is checked, else one Hashtable per checked row, keyed by the
        ''' columns' DataField names.</summary>
        Public ReadOnly Property SelectedRecords() As ArrayList
            Get
                Dim indexes As ArrayList = SelectedIndexes()
                If indexes.Count = 0 Then
                    Return Nothing
                End If
                Dim records As New ArrayList
                For Each index As Integer In indexes
                    records.Add(RecordOf(index))
                Next
                Return records
            End Get
        End Property

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim parts As String() = If(eventArgument, "").Split(":"c)
            Dim record As New Hashtable
            Dim index As Integer
            If parts.Length > 1 AndAlso Integer.TryParse(parts(1), index) AndAlso index >= 0 AndAlso index < Rows.Count Then
                record = RecordOf(index)
            End If
            Dim prefix As String = UniqueID & "$Record$"
            For Each key As String In Page.Request.Form.AllKeys
                If key IsNot Nothing AndAlso key.StartsWith(prefix) Then
                    record(key.Substring(prefix.Length)) = Page.Request.Form(key)
                End If
            Next
            Dim e As New GridRecordEventArgs(record)
            Select Case parts(0)
                Case "Insert"
                    RaiseEvent InsertCommand(Me, e)
                Case "Update"
                    RaiseEvent UpdateCommand(Me, e)
                Case "Delete"
                    RaiseEvent DeleteCommand(Me, e)
                Case "Rebind"
                    RaiseEvent Rebind(Me, EventArgs.Empty)
                    Return
                Case Else
                    Return
            End Select
            _message = Convert.ToString(e.Record("Error"))
            RaiseEvent Rebind(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Makes the page render __doPostBack, which the grid's commands use.
            Page.ClientScript.GetPostBackEventReference(Me, "")
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grid), "Grid",
                "function Grid_Record(el){while(el&&!(el.getAttribute&&el.getAttribute('data-record')))el=el.parentNode;return el?JSON.parse(el.getAttribute('data-record')):null;}" & vbLf &
                "function Grid_Command(id,command,el,fn){var r=el?Grid_Record(el):null;if(fn&&window[fn]&&window[fn](command,r)===false)return false;__doPostBack(id,command+(r?':'+r._index:''));return false;}", True)
            If _message <> "" Then
                Page.ClientScript.RegisterStartupScript(GetType(Grid), UniqueID, "alert(" & HttpUtility.JavaScriptStringEncode(_message, True) & ");", True)
            End If
        End Sub

        Private Function FindTemplate(ByVal id As String) As GridTemplate
            For Each t As GridTemplate In _templates
                If id <> "" AndAlso String.Equals(t.ID, id, StringComparison.OrdinalIgnoreCase) Then
                    Return t
                End If
            Next
            Return Nothing
        End Function

        Private Function RenderTemplate(ByVal t As GridTemplate, ByVal record As Hashtable) As String
            If t.Template Is Nothing Then
                Return ""
            End If
            Dim holder As New Control
            t.Template.InstantiateIn(holder)
            Dim sw As New StringWriter
            holder.RenderControl(New HtmlTextWriter(sw))
            Return Regex.Replace(sw.ToString(), "\{(\w+)(:url)?\}",
                Function(m As Match)
                    If Not record.ContainsKey(m.Groups(1).Value) Then
                        Return m.Value
                    End If
                    Dim value As String = Convert.ToString(record(m.Groups(1).Value))
                    If m.Groups(2).Success Then
                        value = HttpUtility.UrlEncode(value)
                    End If
                    Return HttpUtility.HtmlEncode(value)
                End Function)
        End Function

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim indexes As ArrayList = SelectedIndexes()
            writer.Write("<div id=""" & ClientID & """ class=""grid"">")
            If _message <> "" Then
                writer.Write("<div class=""grid-message"">" & HttpUtility.HtmlEncode(_message) & "</div>")
            End If
            writer.Write("<table border=""1"" cellspacing=""0"" cellpadding=""3""><tr><th></th>")
            For Each c As Column In _columns
                If c.Visible Then
                    Dim t As GridTemplate = FindTemplate(c.HeaderTemplateId)
                    writer.Write("<th>" & If(t IsNot Nothing, RenderTemplate(t, New Hashtable), HttpUtility.HtmlEncode(c.HeaderText)) & "</th>")
                End If
            Next
            writer.Write("</tr>")
            For index As Integer = 0 To Rows.Count - 1
                Dim record As Hashtable = RecordOf(index)
                record("_index") = index.ToString()
                Dim json As New StringBuilder("{")
                For Each key As String In record.Keys
                    If json.Length > 1 Then json.Append(",")
                    json.Append(HttpUtility.JavaScriptStringEncode(key, True) & ":" & HttpUtility.JavaScriptStringEncode(Convert.ToString(record(key)), True))
                Next
                json.Append("}")
                writer.Write("<tr data-record=""" & HttpUtility.HtmlAttributeEncode(json.ToString()) & """>")
                writer.Write("<td><input type=""checkbox"" name=""" & UniqueID & "$sel"" value=""" & index & """" & If(indexes.Contains(index), " checked=""checked""", "") & " /></td>")
                Dim values As String() = CType(Rows(index), String())
                For i As Integer = 0 To _columns.Count - 1
                    Dim c As Column = _columns(i)
                    If Not c.Visible Then Continue For
                    Dim t As GridTemplate = FindTemplate(c.TemplateId)
                    If t IsNot Nothing Then
                        writer.Write("<td>" & RenderTemplate(t, record) & "</td>")
                    ElseIf c.AllowDelete Then
                        writer.Write("<td><a href=""#"" onclick=""" & HttpUtility.HtmlAttributeEncode("return confirm('Delete this record?') ? Grid_Command(" &
                            "'" & HttpUtility.JavaScriptStringEncode(UniqueID) & "'" & ",'Delete',this," &
                            "'" & HttpUtility.JavaScriptStringEncode(OnClientCommand) & "'" & ") : false;") & """>Delete</a></td>")
                    Else
                        writer.Write("<td>" & HttpUtility.HtmlEncode(values(i)) & "</td>")
                    End If
                Next
                writer.Write("</tr>")
            Next
            If Rows.Count = 0 Then
                writer.Write("<tr><td colspan=""" & (_columns.Count + 1) & """>No records.</td></tr>")
            End If
            writer.Write("</table></div>")
        End Sub
    End Class

End Namespace
