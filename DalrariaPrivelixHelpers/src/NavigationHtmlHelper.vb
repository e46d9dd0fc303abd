' Renders ASP.NET MVC markup from the ASP.NET site map: a nested ul/li menu with Bootstrap-style
' dropdown classes, and a breadcrumb trail from the root down to the current page. The public
' Navigation overloads fill in defaults and lead into BuildUl. BuildUl calls BuildLi for each
' child node, and BuildLi calls BuildUl again for a node's submenu, so the two recurse down the
' tree. Breadcrumbs picks an end node, and BuildBreadcrumb walks up through the parents,
' prepending one item per node. Both paths read a thread-static parent URL, which the public
' entries set before building, so pages missing from the site map can still highlight their
' parent.
Imports System.Web
Imports System.Web.Mvc
Imports System.Web.Routing

Public Module NavigationHtmlHelper

#Region " Constants "

    Private Const navbarClassName As String = "navbar"
    Private Const navbarFixedTopClassName As String = "navbar-fixed-top"
    Private Const navbarFixedBottomClassName As String = "navbar-fixed-bottom"
    Private Const navbarInnerClassName As String = "navbar-inner"
    Private Const navbarInverseClassName As String = "navbar-inverse"
    Private Const containerClassName As String = "container"
    Private Const brandClassName As String = "brand"
    Private Const navCollapseClassName As String = "nav-collapse"
    Private Const navClassName As String = "nav"
    Private Const pullLeftClassName As String = "pull-left"
    Private Const pullRightClassName As String = "pull-right"
    Private Const dropdownClassName As String = "dropdown"
    Private Const dropdownToggleClassName As String = "dropdown-toggle"
    Private Const dropdownDataToggleName As String = "dropdown"
    Private Const caretClassName As String = "caret"
    Private Const dividerClassName As String = "divider"
    Private Const dividerVerticalClassName As String = "divider-vertical"
    Private Const dropdownMenuClassName As String = "dropdown-menu"
    Private Const expandedClassName As String = "expanded"
    Private Const activeClassName As String = "active"
    Private Const breadcrumbClassName As String = "breadcrumb"
    ''' <summary>
    ''' Text placed inside each breadcrumb separator span; Breadcrumbs swaps in an empty divider
    ''' when it falls back to the root node, which suppresses every separator.
    ''' </summary>
    Private Const breadcrumbDivider As String = "►"

#End Region

#Region " Navigation "

    ''' <summary>
    ''' Taken from ViewBag.ParentUrl by each public entry that builds markup, and read while the
    ''' lists are built. It lets a page that is not in the site map mark its parent node as the
    ''' current one. Overloads that only pass through leave setting it to the overload they call.
    ''' Each thread has its own, so requests rendered at the same time don't overwrite each other's.
    ''' </summary>
    <ThreadStatic>
    Private _parentUrl As String

    ''' <summary>
    ''' With no arguments the menu starts at the site map root, hides the root itself, shows only
    ''' top-level items (childLevels 0) and gets class nav; the call passes through the overloads
    ''' down to the startNode overload.
    ''' </summary>
    Public Function Navigation(ByVal helper As HtmlHelper) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, 0, False)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal childLevels As Integer) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, childLevels, False)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal showStartNode As Boolean) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, 0, showStartNode)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal childLevels As Integer,
                               ByVal showStartNode As Boolean) As MvcHtmlString

        ' Only overloads without htmlAttributes add the nav class; callers that pass their own
        ' attributes must include any class themselves.
        Return NavigationHtmlHelper.Navigation(helper, childLevels, showStartNode, New With {.class = navClassName})

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal htmlAttributes As Object) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, 0, False, htmlAttributes)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal childLevels As Integer,
                               ByVal htmlAttributes As Object) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, childLevels, False, htmlAttributes)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal showStartNode As Boolean,
                               ByVal htmlAttributes As Object) As MvcHtmlString

        Return NavigationHtmlHelper.Navigation(helper, 0, showStartNode, htmlAttributes)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal childLevels As Integer,
                               ByVal showStartNode As Boolean,
                               ByVal htmlAttributes As Object) As MvcHtmlString

        ' Overloads without excluded URLs all reach the startNode overload with the site map root.
        Return NavigationHtmlHelper.Navigation(helper, System.Web.SiteMap.RootNode, childLevels, showStartNode, htmlAttributes)

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal showStartNode As Boolean,
                               ByVal htmlAttributes As Object,
                               ByVal ParamArray excludedUrls As String()) As MvcHtmlString

        ' Excluded URLs are compared with node.Url as stored in the site map, before it is made
        ' absolute; this overload always uses childLevels 0, so no dropdowns are built.
        _parentUrl = helper.ViewBag.ParentUrl

        Return _
            New MvcHtmlString(BuildUl(System.Web.SiteMap.RootNode,
                                      0, showStartNode, htmlAttributes,
                                      String.Empty, excludedUrls))

    End Function

    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal childLevels As Integer,
                               ByVal showStartNode As Boolean,
                               ByVal htmlAttributes As Object,
                               ByVal ParamArray excludedUrls As String()) As MvcHtmlString

        _parentUrl = helper.ViewBag.ParentUrl

        Return _
            New MvcHtmlString(BuildUl(System.Web.SiteMap.RootNode,
                                      childLevels, showStartNode, htmlAttributes,
                                      String.Empty, excludedUrls))

    End Function

    ''' <summary>
    ''' Only this overload takes an explicit start node; it passes no exclusions, so BuildLi
    ''' receives an empty array.
    ''' </summary>
    Public Function Navigation(ByVal helper As HtmlHelper,
                               ByVal startNode As System.Web.SiteMapNode,
                               ByVal childLevels As Integer,
                               ByVal showStartNode As Boolean,
                               ByVal htmlAttributes As Object) As MvcHtmlString

        _parentUrl = helper.ViewBag.ParentUrl

        Return _
            New MvcHtmlString(BuildUl(startNode,
                                      childLevels, showStartNode,
                                      htmlAttributes, String.Empty))

    End Function

    ''' <summary>
    ''' Builds one ul holding the children of node; it serves both the top menu and, with className
    ''' dropdown-menu, each submenu. childLevels goes unchanged to each child's BuildLi, which
    ''' decides whether that child gets its own submenu.
    ''' </summary>
    Private Function BuildUl(ByVal node As System.Web.SiteMapNode,
                             ByVal childLevels As Integer,
                             ByVal showStartNode As Boolean,
                             ByVal htmlAttributes As Object,
                             ByVal className As String,
                             ByVal ParamArray excludedUrls As String()) As String

        If node Is Nothing Then node = System.Web.SiteMap.RootNode

        Dim ul As New TagBuilder("ul")
        ul.MergeAttributes(New RouteValueDictionary(htmlAttributes))

        If Not String.IsNullOrEmpty(className) Then ul.AddCssClass(className)

        ' The start node is rendered with childLevels 0 and no exclusions, so it is a plain link
        ' (or an empty li) even when it has children, and excludedUrls never drops it.
        If showStartNode Then ul.InnerHtml = BuildLi(node, 0)

        Dim innerHtml As String = String.Empty

        For i As Integer = 0 To node.ChildNodes.Count - 1

            innerHtml = BuildLi(node.ChildNodes(i), childLevels, excludedUrls)

            ul.InnerHtml &= innerHtml

            ' This is a substring search on the child's rendered markup, which includes its nested
            ' submenus, so an active item at any depth expands its own ul and every ancestor ul.
            ' Example: a current grandchild puts active on its li; the submenu ul sees it among
            ' its items and the top ul sees it inside the child's markup, so both get expanded.
            If innerHtml.Contains(activeClassName) Then ul.AddCssClass(expandedClassName)

        Next

        Return ul.ToString(TagRenderMode.Normal)

    End Function

    ''' <summary>
    ''' childLevels counts how many more submenu levels may open below this node: each dropdown
    ''' recurses with childLevels - 1 and stops at 0. Example: 1 turns top items with children into
    ''' dropdowns whose children are plain links; a negative value never reaches 0, so the whole
    ''' subtree is expanded.
    ''' </summary>
    Private Function BuildLi(ByVal node As System.Web.SiteMapNode,
                             ByVal childLevels As Integer,
                             ByVal ParamArray excludedUrls As String()) As String

        ' An excluded URL drops the node and all of its descendants, leaving no li at all.
        If excludedUrls.Contains(node.Url) Then Return String.Empty

        Dim li As New TagBuilder("li")

        With li

            ' Matching the parent URL lets a page outside the site map highlight its parent; Or
            ' evaluates both sides, and String.Equals compares ordinally and case-sensitively.
            If node.Equals(System.Web.SiteMap.CurrentNode) Or String.Equals(node.Url, _parentUrl) Then .AddCssClass(activeClassName)

            ' Nodes without children, or nodes at the depth limit, take the plain-link branch.
            If node.HasChildNodes And (childLevels <> 0) Then

                .AddCssClass(dropdownClassName)

                ' The toggle anchor points at # and carries data-toggle dropdown, which also makes
                ' BuildA append a caret; the node's own Url is not linked.
                li.InnerHtml &= BuildA(node.Title, "#",
                                       dropdownToggleClassName, dropdownDataToggleName, String.Empty).ToString(TagRenderMode.Normal)

                ' The submenu gets no extra attributes but keeps the same exclusions.
                .InnerHtml &= BuildUl(node, childLevels - 1,
                                      False, Nothing, dropdownMenuClassName, excludedUrls)

            Else
                ' A node with no Url and no submenu produces an empty li, which can still carry
                ' active when it is the current node.
                If Not String.IsNullOrEmpty(node.Url) Then

                    ' ToAbsolute turns an application-relative path such as ~/news into one rooted
                    ' at the application's virtual directory.
                    li.InnerHtml &= _
                        BuildA(node.Title, VirtualPathUtility.ToAbsolute(node.Url), String.Empty, String.Empty, String.Empty).ToString(TagRenderMode.Normal)

                End If
            End If

        End With

        Return li.ToString(TagRenderMode.Normal)

    End Function

#End Region

#Region " Breadcrumbs "

    Public Function Breadcrumbs(ByVal helper As HtmlHelper) As MvcHtmlString

        Return NavigationHtmlHelper.Breadcrumbs(helper, New With {.class = breadcrumbClassName})

    End Function

    ''' <summary>
    ''' Finds the node that ends the trail, then builds the whole trail into one ul. Fallback order:
    ''' the current site map node; if the page is not in the site map, the node whose URL is
    ''' ViewBag.ParentUrl; if neither exists, the root alone with no divider.
    ''' </summary>
    Public Function Breadcrumbs(ByVal helper As HtmlHelper,
                                ByVal htmlAttributes As Object) As MvcHtmlString

        _parentUrl = helper.ViewBag.ParentUrl

        Dim divider As String = breadcrumbDivider

        Dim currentNode As System.Web.SiteMapNode = System.Web.SiteMap.CurrentNode

        ' On the root page nothing is rendered at all, not even an empty ul.
        If currentNode IsNot Nothing AndAlso currentNode Is System.Web.SiteMap.RootNode Then

            Return _
                New MvcHtmlString(String.Empty)

        End If

        ' And evaluates both sides; FindSiteMapNode returns Nothing when no node has that URL,
        ' which leads to the root fallback below.
        If (currentNode Is Nothing) And Not String.IsNullOrEmpty(_parentUrl) Then

            currentNode = System.Web.SiteMap.Provider.FindSiteMapNode(_parentUrl)

        End If

        If currentNode Is Nothing Then

            currentNode = System.Web.SiteMap.RootNode

            divider = String.Empty

        End If

        Dim ul As TagBuilder = New TagBuilder("ul")

        With ul

            .MergeAttributes(New RouteValueDictionary(htmlAttributes))

            ' BuildBreadcrumb writes into ul.InnerHtml as it recurses and returns that same text,
            ' so this assignment stores the finished trail.
            .InnerHtml = BuildBreadcrumb(ul, currentNode, divider)

        End With

        Return _
            New MvcHtmlString(ul.ToString(TagRenderMode.Normal))

    End Function

    ''' <summary>
    ''' Walks up from node to the root, prepending each item, so the trail reads from root to node.
    ''' Example: starting at Article under Home &gt; News, the markup becomes Article, then News
    ''' Article, then Home News Article. Nodes without a Url are skipped, but their parents are
    ''' still visited.
    ''' </summary>
    Private Function BuildBreadcrumb(ByVal ul As TagBuilder,
                                     ByVal node As System.Web.SiteMapNode,
                                     ByVal divider As String) As String

        If Not String.IsNullOrEmpty(node.Url) Then _
            ul.InnerHtml = BuildListItem(node, divider) & ul.InnerHtml

        If node.ParentNode IsNot Nothing Then _
            BuildBreadcrumb(ul, node.ParentNode, divider)

        Return ul.InnerHtml

    End Function

    ''' <summary>
    ''' The current page appears as plain text marked active; any other crumb is a link, followed by
    ''' a divider when it has children. Callers pass only nodes with a non-empty Url, which the Url
    ''' comparison below relies on.
    ''' </summary>
    Private Function BuildListItem(ByVal node As System.Web.SiteMapNode,
                                   ByVal divider As String) As String

        Dim li As New TagBuilder("li")

        With li

            If node.Equals(System.Web.SiteMap.CurrentNode) Then

                .AddCssClass(activeClassName)

                .InnerHtml = node.Title

            Else

                .InnerHtml = BuildBreadcrumbAnchor(node)

                If node.HasChildNodes Then

                    ' When the page is outside the site map, the crumb whose URL equals
                    ' ViewBag.ParentUrl is the last one, so it gets no trailing divider; Or
                    ' evaluates both sides.
                    If (System.Web.SiteMap.CurrentNode IsNot Nothing) Or (Not node.Url.Equals(_parentUrl)) Then

                        .InnerHtml &= BuildBreadcrumbDivider(divider)

                    End If
                End If
            End If
        End With

        Return li.ToString(TagRenderMode.Normal)

    End Function

    ''' <summary>
    ''' Non-current nodes link to their resolved Url and use the node description as a tooltip when
    ''' there is one.
    ''' </summary>
    Private Function BuildBreadcrumbAnchor(ByVal node As System.Web.SiteMapNode) As String

        Dim a As New TagBuilder("a")

        With a

            .InnerHtml = node.Title

            If Not node.Equals(System.Web.SiteMap.CurrentNode) Then

                .Attributes.Add("href", VirtualPathUtility.ToAbsolute(node.Url))

                If Not String.IsNullOrEmpty(node.Description) Then

                    .Attributes.Add("title", node.Description)

                End If

            End If

        End With

        Return a.ToString(TagRenderMode.Normal)

    End Function

    Private Function BuildBreadcrumbDivider(ByVal divider As String) As String

        ' An empty divider, set by the root fallback in Breadcrumbs, yields no span.
        If String.IsNullOrEmpty(divider) Then Return String.Empty

        Dim span As New TagBuilder("span")

        With span
            .AddCssClass(dividerClassName)
            .InnerHtml = divider
        End With

        Return span.ToString(TagRenderMode.Normal)

    End Function

#End Region

#Region " Common "

    ''' <summary>
    ''' Returns the anchor unrendered, so callers render it themselves; an empty href, class or
    ''' data-toggle leaves that attribute off. An icon goes before the title with a space, and a
    ''' data-toggle of dropdown adds a space and a caret after it. Example: title News with
    ''' data-toggle dropdown gives News, a space, then a b element with class caret.
    ''' </summary>
    Private Function BuildA(ByVal title As String,
                            ByVal href As String,
                            ByVal className As String,
                            ByVal dataToggle As String,
                            ByVal iconClassName As String) As TagBuilder

        Dim a As New TagBuilder("a")

        If Not String.IsNullOrEmpty(dataToggle) Then
            a.Attributes.Add("data-toggle", dataToggle)
        End If

        If Not String.IsNullOrEmpty(className) Then
            a.AddCssClass(className)
        End If

        If Not String.IsNullOrEmpty(href) Then
            a.Attributes.Add("href", href)
        End If

        If Not String.IsNullOrEmpty(iconClassName) Then
            a.InnerHtml = BuildIcon(iconClassName).ToString(TagRenderMode.Normal) & " "
        End If

        With a
            .InnerHtml &= title
            If Not String.IsNullOrEmpty(dataToggle) AndAlso dataToggle.Equals(dropdownDataToggleName) Then
                .InnerHtml &= " " & BuildCaret().ToString(TagRenderMode.Normal)
            End If
        End With

        Return a

    End Function

    ''' <summary>
    ''' Empty b element with class caret, which BuildA places after the title of each dropdown
    ''' toggle.
    ''' </summary>
    Private Function BuildCaret() As TagBuilder

        Dim caret As New TagBuilder("b")

        caret.AddCssClass(caretClassName)

        Return caret

    End Function

    Private Function BuildIcon(ByVal className As String) As TagBuilder

        Dim icon As New TagBuilder("i")

        icon.AddCssClass(className)

        Return icon

    End Function

#End Region

End Module
