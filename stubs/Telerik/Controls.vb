' Stand-in for Telerik UI for ASP.NET AJAX, which no registry serves: the other controls that the page uses,
' on the Web Forms controls, with whole-page postbacks instead of partial ones.

Namespace Telerik.Web.UI

    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public ReadOnly Property Items As New List(Of RadComboBoxItem)
        Public Property AutoPostBack As Boolean
        Private SelectedIndex As Integer

        Public ReadOnly Property SelectedValue As String
            Get
                Return If(SelectedIndex < Items.Count, Items(SelectedIndex).Value, "")
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i = 0 To Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Items(i).Value)
                If i = SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(Items(i).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index = Items.FindIndex(Function(item) item.Value = postCollection(postDataKey))
            If index < 0 OrElse index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), SelectedIndex, Items.Select(Function(item) item.Text).ToArray(), Items.Select(Function(item) item.Value).ToArray()}
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState(0))
            SelectedIndex = savedState(1)
            For i = 0 To savedState(2).Length - 1
                Items.Add(New RadComboBoxItem With {.Text = savedState(2)(i), .Value = savedState(3)(i)})
            Next
        End Sub
    End Class

    Public Class RadComboBoxItem
        Public Property Text As String
        Public Property Value As String
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadButton
        Inherits Button
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class RadPageView
        Inherits Panel
    End Class

    ' Shows the page view at SelectedIndex.
    Public Class RadMultiPage
        Inherits Panel

        Public Property SelectedIndex As Integer

        Protected Overrides Sub RenderChildren(writer As HtmlTextWriter)
            Dim index = 0
            For Each child As Control In Controls
                If Not TypeOf child Is RadPageView Then
                    child.RenderControl(writer)
                Else
                    If index = SelectedIndex Then child.RenderControl(writer)
                    index += 1
                End If
            Next
        End Sub
    End Class

    Public Class RadTabStrip
        Inherits WebControl

        Public ReadOnly Property Tabs As New List(Of RadTab)
        Public Property SelectedIndex As Integer

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i = 0 To Tabs.Count - 1
                writer.AddStyleAttribute("padding", "4px 12px")
                If i = SelectedIndex Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Class, "selected")
                    writer.AddStyleAttribute("font-weight", "bold")
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                writer.WriteEncodedText(Tabs(i).Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class

    Public Class RadTab
        Inherits Control

        Public Property Text As String
    End Class

    Public Class RadAjaxLoadingPanel
        Inherits Panel

        ''' <summary>
        ''' Always rendered hidden in this stub, whereas Telerik shows the loading panel while an
        ''' AJAX request is under way.
        ''' </summary>
        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddStyleAttribute("display", "none")
        End Sub
    End Class

    Public Class RadCodeBlock
        Inherits Control
    End Class

    ' Gives the page's script $find with the few client calls that it makes.
    Public Class RadScriptManager
        Inherits Control

        ''' <summary>
        ''' Only stored in this stub, which makes no asynchronous postbacks, unlike Telerik, where
        ''' it sets the timeout for partial-page requests.
        ''' </summary>
        Public Property AsyncPostBackTimeout As Integer

        Protected Overrides Sub OnPreRender(e As EventArgs)
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadScriptManager), "find",
                "function $find(id) { var e = document.getElementById(id); if (!e || e.tagName == 'IMG') return null;" &
                " if (e.tagName != 'SELECT') return { set_enableAJAX: function (enable) { } };" &
                " return { get_items: function () { return { get_count: function () { return e.options.length; } }; }," &
                " get_selectedItem: function () { var o = e.options[e.selectedIndex]; return o ? { get_value: function () { return o.getAttribute('data-value'); } } : null; } }; }", True)
            MyBase.OnPreRender(e)
        End Sub
    End Class

    ''' <summary>
    ''' The AjaxSettings are kept but never acted on in this stub, whereas Telerik's manager
    ''' ajaxifies the listed controls so that they update through partial postbacks.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits WebControl

        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)
        Public Property AsyncPostBackTimeout As Integer
    End Class

    <ParseChildren(True)>
    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property UpdatePanelRenderMode As String
    End Class

    ''' <summary>
    ''' An empty WebControl in this stub, with no columns, data source or binding, unlike Telerik's
    ''' RadGrid, which binds and renders data rows.
    ''' </summary>
    Public Class RadGrid
        Inherits WebControl
    End Class

End Namespace

Namespace Telerik.Web

    Public Class SkinRegistrar
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class

End Namespace
