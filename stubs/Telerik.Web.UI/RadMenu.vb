' Stand-in for Telerik UI for ASP.NET AJAX (no registry serves it): RadMenu renders its items as links
' that post back, keeps their values in view state, and raises ItemClick with the clicked item.
Namespace Telerik.Web.UI

    Public Enum AnimationType
        None
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Type As AnimationType
        Public Property Duration As Integer
    End Class

    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property PostBack As Boolean = True
        Public Property ImageUrl As String = ""
        Public Property HoveredImageUrl As String
        Public Property ExpandedImageUrl As String
        Public Property FocusedCssClass As String
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings
        Public ReadOnly Property Items As New List(Of RadMenuItem)
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Property Skin As String
        Public Property ClickToOpen As Boolean
        ''' <summary>
        ''' OnClientItemClicking, ClickToOpen and the animations are only stored: no client script
        ''' runs before the postback, whereas Telerik's RadMenu calls the named client handler
        ''' first.
        ''' </summary>
        Public Property OnClientItemClicking As String
        Public ReadOnly Property ExpandAnimation As New AnimationSettings
        Public ReadOnly Property CollapseAnimation As New AnimationSettings
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Public Event ItemClick As EventHandler(Of RadMenuEventArgs)

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderItems(writer, Items, "")
        End Sub

        ' Each item's event argument is its path of indexes, "0:1" for the second child of the first item.
        Private Sub RenderItems(writer As HtmlTextWriter, menuItems As List(Of RadMenuItem), parentPath As String)
            For index As Integer = 0 To menuItems.Count - 1
                Dim item As RadMenuItem = menuItems(index)
                Dim path As String = parentPath & index
                If item.PostBack Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, path))
                    writer.RenderBeginTag(HtmlTextWriterTag.A)
                Else
                    writer.RenderBeginTag(HtmlTextWriterTag.Span)
                End If
                If item.ImageUrl <> "" Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(item.ImageUrl))
                    writer.RenderBeginTag(HtmlTextWriterTag.Img)
                    writer.RenderEndTag()
                End If
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
                writer.Write(" ")
                ' Child items are always written inline after their parent, where Telerik's
                ' RadMenu keeps them in a group that opens on hover or click.
                RenderItems(writer, item.Items, path & ":")
            Next
        End Sub

        ' The items' values are kept in view state, in the order of AllItems.
        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), AllItems(Items).ConvertAll(Function(item) item.Value).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Pair = DirectCast(savedState, Pair)
            MyBase.LoadViewState(state.First)
            Dim values As String() = DirectCast(state.Second, String())
            Dim menuItems As List(Of RadMenuItem) = AllItems(Items)
            For index As Integer = 0 To values.Length - 1
                menuItems(index).Value = values(index)
            Next
        End Sub

        Private Shared Function AllItems(menuItems As List(Of RadMenuItem)) As List(Of RadMenuItem)
            Dim all As New List(Of RadMenuItem)
            For Each item As RadMenuItem In menuItems
                all.Add(item)
                all.AddRange(AllItems(item.Items))
            Next
            Return all
        End Function

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim menuItems As List(Of RadMenuItem) = Items
            Dim item As RadMenuItem = Nothing
            For Each index As String In eventArgument.Split(":"c)
                item = menuItems(CInt(index))
                menuItems = item.Items
            Next
            RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
        End Sub

    End Class

End Namespace
