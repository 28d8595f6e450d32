Imports System
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.ComponentModel

''' <summary>
''' GridView whose pager is replaced, when UseCustomPager is on, by a div holding first and previous
''' image buttons, a window of numbered page links with "..." markers for skipped runs, and next and
''' last image buttons.
''' </summary>
Public Class MyGridView
    Inherits GridView
    Public Sub New()
    End Sub
    <DefaultValue(True), _
System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property UseCustomPager() As Boolean
        Get
            ' The default is written into ViewState on the first read, so it then travels with the
            ' page state like an explicitly set value.
            If ViewState("UseCustomPager") Is Nothing Then
                ViewState("UseCustomPager") = True
            End If

            Return CType(ViewState("UseCustomPager"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("UseCustomPager") = value
        End Set
    End Property
    <DefaultValue("|"), _
   System.Configuration.DefaultSettingValueAttribute("|")> _
    Public Property NumberSeparatorLiteral() As String
        Get
            If ViewState("NumberSeparatorLiteral") Is Nothing Then
                ViewState("NumberSeparatorLiteral") = "|"
            End If

            Return CType(ViewState("NumberSeparatorLiteral"), String)
        End Get
        Set(ByVal value As String)
            ViewState("NumberSeparatorLiteral") = value
        End Set
    End Property
    ''' <summary>
    ''' When True, first, previous, next and last buttons that cannot be used are rendered as
    ''' disabled buttons instead of being left out.
    ''' </summary>
    <DefaultValue(False), _
    System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AlwaysShowFirstLast() As Boolean
        Get
            If ViewState("AlwaysShowFirstLast") Is Nothing Then
                ViewState("AlwaysShowFirstLast") = False
            End If

            Return CType(ViewState("AlwaysShowFirstLast"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("AlwaysShowFirstLast") = value
        End Set
    End Property
    Protected Overrides Sub InitializePager(ByVal row As GridViewRow, ByVal columnSpan As Integer, ByVal pagedDataSource As PagedDataSource)
        If UseCustomPager Then
            CreateCustomPager(row, columnSpan, pagedDataSource)
        Else
            ' fall back on the base implementation.
            MyBase.InitializePager(row, columnSpan, pagedDataSource)
        End If
    End Sub
    ''' <summary>
    ''' Puts one cell spanning all columns, with CSS class cleardot, into the pager row. The page
    ''' bar is built only when there is more than one page, so a single page leaves that cell empty.
    ''' </summary>
    Sub CreateCustomPager(ByVal row As GridViewRow, ByVal columnSpan As Integer, ByVal pagedDataSource As PagedDataSource)
        Dim pageCount As Integer = pagedDataSource.PageCount
        ' CurrentPageIndex is zero-based; currentPage is one-based.
        Dim currentPage As Integer = pagedDataSource.CurrentPageIndex + 1
        Dim midPoint As Integer = PagerSettings.PageButtonCount

        Dim cell As New TableCell()
        cell.CssClass = "cleardot"
        row.Cells.Add(cell)
        If columnSpan > 1 Then
            cell.ColumnSpan = columnSpan
        End If

        Dim DoPaging As Boolean = (pageCount > 1)
        If DoPaging Then
            Dim pageBar As HtmlGenericControl = New HtmlGenericControl("div")
            pageBar.Attributes.Add("class", "pagebar")
            cell.Controls.Add(pageBar)
            ' Vary on the inclusion of first & last buttons and the number of numeric buttons.
            Dim lowerPageBoundary As Integer = CType(currentPage - midPoint / 2, Integer)
            ' The number window is the pages strictly between lower and upper. midPoint / 2 is
            ' floating division and CType rounds half to even. With PageButtonCount 10: page 7
            ' gives lower 2 and upper 12, so pages 3 to 11 show. Page 1 gives lower -4, clamped to
            ' 1 here, so upper is 11 and pages 1 to 10 show.
            Dim upperPageBoundary As Integer = CInt(IIf(lowerPageBoundary > 0, lowerPageBoundary, 1) + midPoint)
            ' This is the first clickable.
            Dim pagerControl As Control
            ' GridView's Page command handles the argument "First", "Prev", "Next" or "Last"
            ' itself, so the index passed here does not decide which page opens.
            pagerControl = BuildImageButton(0, Me.PagerSettings.FirstPageImageUrl, "Page", "First", currentPage > 1)
            pageBar.Controls.Add(pagerControl)
            pageBar.Controls.Add(New LiteralControl(" " + vbCrLf))
            ' this is the Prev page clickable element.
            pagerControl = BuildImageButton(currentPage - 2, Me.PagerSettings.PreviousPageImageUrl, "Page", "Prev", currentPage > 1)
            pageBar.Controls.Add(pagerControl)
            pageBar.Controls.Add(New LiteralControl(" " + vbCrLf))
            ' this is the numeric part of the pager. First build the paging.
            Dim printedSeparator As Boolean = True
            ' used to determine separator logic.
            For pageNum As Integer = 1 To pageCount
                ' printedSeparator starts True and is reset after each visible number, so every
                ' run of hidden pages yields one "...". Example: 20 pages with window 3 to 11
                ' gives "..." before 3 and once after 11.
                If (pageNum > lowerPageBoundary And pageNum < upperPageBoundary) Then
                    Dim linkText As String = pageNum.ToString(CultureInfo.InvariantCulture)
                    ' The current page is a plain span, and other pages are link buttons whose
                    ' argument is the one-based page number. IIf evaluates both branches, so both
                    ' controls are built and only one is added.
                    pagerControl = IIf(pageNum = currentPage, BuildSpan(linkText, ""), BuildLinkButton(pageNum - 1, linkText, "Page", linkText))
                    pageBar.Controls.Add(pagerControl)
                    ' The separator follows every shown number except the last page.
                    If pageNum < pageCount Then
                        pageBar.Controls.Add(New LiteralControl(NumberSeparatorLiteral))
                    End If
                    pageBar.Controls.Add(New LiteralControl(vbCrLf))
                    printedSeparator = True
                Else
                    If printedSeparator Then
                        pagerControl = BuildSpan("...", Nothing)
                        pageBar.Controls.Add(pagerControl)
                        printedSeparator = False
                    End If
                End If
            Next
            pagerControl = BuildImageButton(currentPage, Me.PagerSettings.NextPageImageUrl, "Page", "Next", currentPage < pageCount)
            pageBar.Controls.Add(pagerControl)
            pageBar.Controls.Add(New LiteralControl(" " + vbCrLf))
            pagerControl = BuildImageButton(pageCount, Me.PagerSettings.LastPageImageUrl, "Page", "Last", currentPage < pageCount)
            pageBar.Controls.Add(pagerControl)
            pageBar.Controls.Add(New LiteralControl(" " + vbCrLf))
        Else
            ' don't build a pager.
        End If
    End Sub
    ''' <summary>
    ''' When the button is neither usable nor forced by AlwaysShowFirstLast, an empty literal takes
    ''' its slot. When it is only forced, the ImageButton is rendered disabled.
    ''' </summary>
    Private Function BuildImageButton(ByVal pageIndex As Integer, ByVal ImageUrl As String, ByVal commandName As String, ByVal commandArgument As String, ByVal enable As Boolean) As Control
        If enable Or Me.AlwaysShowFirstLast Then
            Dim spanControl As HtmlGenericControl = New HtmlGenericControl("span")
            Dim ButtonControl As ImageButton = New ImageButton()
            ButtonControl.ImageUrl = ImageUrl
            ButtonControl.CommandName = commandName
            ButtonControl.CommandArgument = commandArgument
            ButtonControl.Enabled = enable
            spanControl.Controls.Add(ButtonControl)
            Return spanControl
        End If
        Return New LiteralControl("")
    End Function
    Private Function BuildLinkButton(ByVal pageIndex As Integer, ByVal text As String, ByVal commandName As String, ByVal commandArgument As String) As Control
        Dim spanControl As HtmlGenericControl = New HtmlGenericControl("span")
        ' The link's callback argument comes from GridView's own non-public builder, for the
        ' zero-based pageIndex.
        Dim linkButton As PagerLinkButton = New PagerLinkButton(Me)
        linkButton.Text = text
        linkButton.EnableCallback(ParentBuildCallbackArgument(pageIndex))
        linkButton.CommandName = commandName
        linkButton.CommandArgument = commandArgument
        spanControl.Controls.Add(linkButton)
        Return spanControl
    End Function
    ''' <summary>
    ''' A null or empty cssClass adds no class attribute. Text goes into InnerHtml without encoding;
    ''' the callers pass only digits or "...".
    ''' </summary>
    Private Function BuildSpan(ByVal text As String, ByVal cssClass As String) As Control
        Dim spanControl As HtmlGenericControl = New HtmlGenericControl("span")
        If Not String.IsNullOrEmpty(cssClass) Then
            spanControl.Attributes.Add("class", cssClass)
        End If

        spanControl.InnerHtml = text
        Return spanControl
    End Function

    ''' <summary>
    ''' Looks up GridView's non-public instance method BuildCallbackArgument(Integer) by reflection.
    ''' If it is not found, ?. skips the call and Nothing is returned.
    ''' </summary>
    Private Function ParentBuildCallbackArgument(ByVal pageIndex As Integer) As String
        Dim method As System.Reflection.MethodInfo = GetType(GridView).GetMethod("BuildCallbackArgument", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(Integer)}, Nothing)
        Return DirectCast(method?.Invoke(Me, New Object() {pageIndex}), String)
    End Function
End Class
