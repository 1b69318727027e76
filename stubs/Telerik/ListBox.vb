' Stand-in for Telerik UI for ASP.NET AJAX, which no registry serves: the list box that the page uses,
' rendered as a multiple-select list whose items survive postbacks.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace Telerik.Web.UI

    Public Class RadListBox
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
            Items = New RadListBoxItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As RadListBoxItemCollection
        Public Property AutoPostBack As Boolean
        ''' <summary>
        ''' A plain string in this stub, where "Descending" reverses the order and any other text
        ''' sorts ascending. Telerik's Sort property takes a RadListBoxSort enum instead.
        ''' </summary>
        Public Property Sort As String = ""

        Public ReadOnly Property SelectedItem As RadListBoxItem
            Get
                Return Items.FirstOrDefault(Function(item) item.Selected)
            End Get
        End Property

        Public Sub SortItems()
            Dim sorted = Items.OrderBy(Function(item) item.Text, StringComparer.CurrentCultureIgnoreCase).ToList()
            If Sort = "Descending" Then sorted.Reverse()
            For Each item In sorted
                Items.Add(item)
            Next
        End Sub

        Public Sub ClearSelection()
            For Each item In Items
                item.Selected = False
            Next
        End Sub

        ' The browser posts the indexes of the selected options, and nothing when none is selected.
        Protected Overrides Sub OnLoad(e As EventArgs)
            If Page.IsPostBack Then
                Dim posted = If(Page.Request.Form.GetValues(UniqueID), New String() {})
                For i = 0 To Items.Count - 1
                    Items(i).Selected = Items(i).Enabled AndAlso posted.Contains(i.ToString())
                Next
            End If
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Multiple, "multiple")
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i = 0 To Items.Count - 1
                Dim item = Items(i)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString())
                writer.AddAttribute("data-value", item.Value)
                If item.ToolTip <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, item.ToolTip)
                If item.Selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                If Not item.Enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                If item.ImageUrl <> "" Then writer.AddStyleAttribute("background", "url(" & ResolveClientUrl(item.ImageUrl) & ") no-repeat 2px center;padding-left:18px")
                item.ItemStyle.AddAttributesToRender(writer)
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
            Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), Items.Select(Function(item) item.SaveState()).ToArray()}
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState(0))
            For Each state As Object() In savedState(1)
                Items.Add(RadListBoxItem.LoadState(state))
            Next
        End Sub
    End Class

    ' Adding an item that stands in another list box moves it out of that one.
    Public Class RadListBoxItemCollection
        Inherits Collection(Of RadListBoxItem)

        Private ReadOnly Owner As RadListBox

        Friend Sub New(owner As RadListBox)
            Me.Owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, entry As RadListBoxItem)
            If entry.ListBox IsNot Nothing Then entry.ListBox.Items.Remove(entry)
            entry.ListBox = Owner
            MyBase.InsertItem(Math.Min(index, Count), entry)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).ListBox = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each entry In Items
                entry.ListBox = Nothing
            Next
            MyBase.ClearItems()
        End Sub
    End Class

    Public Class RadListBoxItem

        Friend ListBox As RadListBox
        Friend ReadOnly ItemStyle As New Style()

        Public Sub New(text As String, value As String)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Sub New(text As String)
            Me.New(text, text)
        End Sub

        Public Property Text As String
        Public Property Value As String
        Public Property Selected As Boolean
        Public Property Enabled As Boolean = True
        Public Property ToolTip As String = ""
        Public Property ImageUrl As String = ""
        Public ReadOnly Property Attributes As New AttributeCollection(New StateBag(True))

        Public Property ForeColor As Color
            Get
                Return ItemStyle.ForeColor
            End Get
            Set(value As Color)
                ItemStyle.ForeColor = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return ItemStyle.BackColor
            End Get
            Set(value As Color)
                ItemStyle.BackColor = value
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return ItemStyle.BorderColor
            End Get
            Set(value As Color)
                ItemStyle.BorderColor = value
            End Set
        End Property

        Public ReadOnly Property Font As FontInfo
            Get
                Return ItemStyle.Font
            End Get
        End Property

        Public Sub Remove()
            ListBox.Items.Remove(Me)
        End Sub

        Friend Function SaveState() As Object()
            Dim keys = Attributes.Keys.Cast(Of String)().ToArray()
            Return New Object() {Text, Value, Enabled, ToolTip, ImageUrl, keys, keys.Select(Function(key) Attributes(key)).ToArray(),
                ColorTranslator.ToHtml(ForeColor), ColorTranslator.ToHtml(BackColor), ColorTranslator.ToHtml(BorderColor), Font.Italic}
        End Function

        Friend Shared Function LoadState(state As Object()) As RadListBoxItem
            Dim item As New RadListBoxItem(state(0), state(1)) With {.Enabled = state(2), .ToolTip = state(3), .ImageUrl = state(4)}
            For i = 0 To state(5).Length - 1
                item.Attributes.Add(state(5)(i), state(6)(i))
            Next
            item.ForeColor = ColorTranslator.FromHtml(state(7))
            item.BackColor = ColorTranslator.FromHtml(state(8))
            item.BorderColor = ColorTranslator.FromHtml(state(9))
            item.Font.Italic = state(10)
            Return item
        End Function
    End Class

End Namespace
