Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.WebControls

''' <summary>
''' Renders a server control that shows an in-page content editor as nested tables: a header, one or
''' two toolbar rows, an editing area and save/cancel image buttons, plus the client script those
''' elements call. Htmleditorbool chooses between two modes. Rich mode is a contentEditable div
''' driven by cmdExec, document.execCommand and popup pages; plain mode is a textarea filled by
''' prompt-driven bracket-tag helpers. Content travels from HTMLValue into the hidden field
''' HTMLContent, and a startup script copies it into the editor. On save, client save() copies the
''' editor back into HTMLContent, the form posts back, and saveButton_Click stores the value in
''' HTMLValue and raises EditorHTMLSaved with an EditorEventArgs. URLs, colors and switches are
''' baked into markup and script while CreateChildControls runs, so they must be set before then;
''' the script block is registered once per page and addresses elements by the fixed ids HTMLEditor
''' and HTMLContent.
''' </summary>
<ToolboxData("<{0}:flashhtmledit runat=server></{0}:flashhtmledit>")> _
Public Class flashhtmledit
    Inherits System.Web.UI.WebControls.WebControl
    Implements INamingContainer

    ''' <summary>
    ''' The explicit values 0, 1 and 2 pin each member to a fixed integer, so a stored number always
    ''' maps back to the same member.
    ''' </summary>
    Public Enum ToolbarType As Integer
        normal = 0
        xp = 1
        dotnet = 2
    End Enum
    ''' <summary>
    ''' Signature for EditorHTMLSaved handlers: the sender is this control and the args carry the
    ''' HTML string that was posted back.
    ''' </summary>
    Public Delegate Sub EditorHTMLSavedHandler(ByVal sender As Object, ByVal e As EditorEventArgs)
    ''' <summary>
    ''' Raised only through OnEditorHTMLSaved, which saveButton_Click calls after it has already
    ''' stored the posted content in HTMLValue. Handlers therefore see the same string in
    ''' e.EditorHTMLValue and in the control's HTMLValue.
    ''' </summary>
    Public Event EditorHTMLSaved As EditorHTMLSavedHandler

    '控件屬性設置
    Private _colorPickerURL As String = "htmledit/ColorPicker.html"    '選擇顏色的頁面的URL
    ''' <summary>
    ''' The server never requests these relative URLs itself. AddClientScript splices them verbatim
    ''' into single-quoted window.open and showModalDialog calls, so each one resolves against the
    ''' hosting page's address and must be set before CreateChildControls builds the script.
    ''' </summary>
    Private _specialCharsURL As String = "htmledit/specialChars.html"    '特殊符號頁面的URL
    Private _imageManager As String = "htmledit/ImageManage.html"
    Private _tableEditor As String = "htmledit/Table.html"
    Private _mediapickerurl As String = "htmledit/MediaPicker.html"
    ''' <summary>
    ''' Used only when both Uploadfilebool and Htmleditorbool are 1, because the upload button
    ''' exists only in the rich-mode toolbar.
    ''' </summary>
    Private _uploadfileurl As String = "htmledit/uploadfile.aspx"
    ''' <summary>
    ''' Opened by the InsertQuote branch of cmdExec as a 500 by 220 window, centered on the
    ''' available screen area.
    ''' </summary>
    Private _quoteurl As String = "htmledit/quote.aspx"

    ''' <summary>
    ''' The generated GetColorFromUser opens this page with showModalDialog and passes the current
    ''' color string as the dialog argument. Whatever the dialog returns becomes the value argument
    ''' of execCommand for foreColor or BackColor.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DescriptionAttribute("颜色选择程序：你可以在此设置自己的颜色设置程序，默认为html/ColorPicker.html"), _
     System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_ColorPickerURL() As String
        Get
            Return Me._colorPickerURL
        End Get
        Set(ByVal Value As String)
            Me._colorPickerURL = Value
        End Set
    End Property
    ''' <summary>
    ''' The page behind this URL is shown modally by the SpecialChars branch of cmdExec. Its return
    ''' value is pasted straight into the saved selection with pasteHTML, so the page must return an
    ''' HTML string.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DescriptionAttribute("颜色选择程序：你可以在此设置自己的颜色设置程序，默认为html/specialChars.html"), _
    System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_SpecialCharsURL() As String
        Get
            Return Me._specialCharsURL
        End Get
        Set(ByVal Value As String)
            Me._specialCharsURL = Value
        End Set
    End Property
    ''' <summary>
    ''' The InsertImage branch opens this page with window.open at 300 by 138 pixels. Because the
    ''' window is not modal, cmdExec neither waits for it nor reads a result back from it.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
     System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
     System.ComponentModel.DescriptionAttribute("图片管理选择程序，你可以在此设置自己的图片管理选择程序，默认为html/ImageManage.html"), _
      System.ComponentModel.CategoryAttribute("程序选择")> _
     Public Property P_ImagesManager() As String
        Get
            Return Me._imageManager
        End Get
        Set(ByVal Value As String)
            Me._imageManager = Value
        End Set
    End Property

    ''' <summary>
    ''' Opened non-modally at 450 by 160 pixels by the EditTable branch. The script's InsertTable
    ''' function inserts a table using the selection that saveSel captured just before this window
    ''' opened.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
        System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.DescriptionAttribute("表格编辑程序，你可以在此设置自己的上传文件程序，默认为html/Table.html"), _
        System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_TableEditor() As String
        Get
            Return Me._tableEditor
        End Get
        Set(ByVal Value As String)
            Me._tableEditor = Value
        End Set
    End Property

    ''' <summary>
    ''' Shown modally at 330 by 126 pixels by the MediaImage branch. The dialog's return value is
    ''' pasted as HTML into the saved selection, just like the special-characters dialog.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DescriptionAttribute("多媒体插入程序，你可以在此设置自己的多媒体插入程序，默认为html/MediaPicker.html"), _
     System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_Mediapickeurl() As String
        Get
            Return Me._mediapickerurl
        End Get
        Set(ByVal Value As String)
            Me._mediapickerurl = Value
        End Set
    End Property
    ''' <summary>
    ''' This window is opened at 500 by 220 pixels. Setting the URL has no visible effect unless the
    ''' upload button is rendered, which needs Uploadfilebool = 1 and rich mode.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DescriptionAttribute("上传文件程序，你可以在此设置自己的多媒体插入程序，默认为html/uploadfile.aspx"), _
        System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_Uploadfileurl() As String
        Get
            Return Me._uploadfileurl
        End Get
        Set(ByVal Value As String)
            Me._uploadfileurl = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only by the InsertQuote branch of the rich-mode script. The plain-mode quote button
    ''' instead calls the local quote() helper and never opens this page.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DescriptionAttribute("代码引用程序，你可以在此设置自己的代码引用程序，默认为html/quote.aspx"), _
        System.ComponentModel.CategoryAttribute("程序选择")> _
    Public Property P_Quoteurl() As String
        Get
            Return Me._quoteurl
        End Get
        Set(ByVal Value As String)
            Me._quoteurl = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared above the image fields because VB runs field initializers in declaration order.
    ''' Each image path below is concatenated from this field's value at the moment the control is
    ''' constructed.
    ''' </summary>
    Private _buttonimagespath As String = "htmledit/images/"
#Region "按钮图片的路径"
    ''' <summary>
    ''' The setter replaces only _buttonimagespath. The image fields below already hold paths built
    ''' from the value this field had at construction, and nothing in the class rebuilds them.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.DescriptionAttribute("按钮图片的路径设置，默认为htmledit/images/xp/"), _
    System.ComponentModel.BindableAttribute(True), _
    System.ComponentModel.CategoryAttribute("图片路径设置")> _
    Public Property SetButtonImagesPath() As String
        Get
            Return Me._buttonimagespath
        End Get
        Set(ByVal Value As String)
            Me._buttonimagespath = Value
        End Set
    End Property
    ''' <summary>
    ''' Every toolbar image path is fixed once at construction. For example, with the default prefix
    ''' _removeformatImage becomes htmledit/images/removeformat.gif.
    ''' </summary>
    Private _removeformatImage As String = Me._buttonimagespath & "removeformat.gif"
    Private _printImage As String = Me._buttonimagespath & "print.gif"
    Private _insertDateImage As String = Me._buttonimagespath & "inserttime.gif"
    Private _saveButtonImage As String = Me._buttonimagespath & "Save.gif"
    Private _cancelButtonImage As String = Me._buttonimagespath & "cancel.gif"
    Private _textColorButtonImage As String = Me._buttonimagespath & "forecolor.gif"
    Private _BackColorButtonImage As String = Me._buttonimagespath & "fgcolor.gif"
    Private _cutButtonImage As String = Me._buttonimagespath & "Cut.gif"
    Private _boldImage As String = Me._buttonimagespath & "Bold.gif"
    Private _italicImage As String = Me._buttonimagespath & "Italic.gif"
    Private _underlineImage As String = Me._buttonimagespath & "under.gif"
    Private _leftImage As String = Me._buttonimagespath & "left.gif"
    Private _centerImage As String = Me._buttonimagespath & "center.gif"
    Private _rightImage As String = Me._buttonimagespath & "right.gif"
    Private _numListImage As String = Me._buttonimagespath & "numlist.gif"
    Private _bulletListImage As String = Me._buttonimagespath & "bullist.gif"
    Private _indentImage As String = Me._buttonimagespath & "inindent.gif"
    Private _deindentImage As String = Me._buttonimagespath & "deindent.gif"
    Private _copyImage As String = Me._buttonimagespath & "Copy.gif"
    Private _pasteImage As String = Me._buttonimagespath & "Paste.gif"
    Private _undoImage As String = Me._buttonimagespath & "undo.gif"
    Private _redoImage As String = Me._buttonimagespath & "redo.gif"
    Private _subscriptImage As String = Me._buttonimagespath & "subscript.gif"
    Private _superscriptImage As String = Me._buttonimagespath & "superscript.gif"
    Private _linkImage As String = Me._buttonimagespath & "link.gif"
    Private _emailImage As String = Me._buttonimagespath & "email.gif"
    Private _hrImage As String = Me._buttonimagespath & "hr.gif"
    Private _imageImage As String = Me._buttonimagespath & "image.gif"
    Private _tableImage As String = Me._buttonimagespath & "table.gif"
    Private _quoteImage As String = Me._buttonimagespath & "quote.gif"
    Private _programcodeimage As String = Me._buttonimagespath & "programcode.gif"
    Private _helpImage As String = Me._buttonimagespath & "help.gif"
    Private _specialCharsImage As String = Me._buttonimagespath & "specialchars.gif"
    ''' <summary>
    ''' Shared by the rich-mode MediaImage button and the plain-mode flash() button, so both
    ''' toolbars show the same icon.
    ''' </summary>
    Private _mediaImage As String = Me._buttonimagespath & "swf.gif"
    Private _mediaplayerimage As String = Me._buttonimagespath & "mpg.gif"
    Private _realplayerimage As String = Me._buttonimagespath & "rm.gif"
    Private _quicktimeimage As String = Me._buttonimagespath & "qt.gif"
    Private _shockwaveimage As String = Me._buttonimagespath & "shockwave.gif"
    ''' <summary>
    ''' Rendered by separatorCell as a bare img tag between toolbar groups, in both modes.
    ''' </summary>
    Private _separatorImage As String = Me._buttonimagespath & "separator.gif"
    Private _uploadImage As String = Me._buttonimagespath & "file.gif"
    Private _flywordImage As String = Me._buttonimagespath & "fly.gif"
    Private _movewordImage As String = Me._buttonimagespath & "move.gif"

#End Region

#Region "外观属性"
    ''' <summary>
    ''' Never applied on the server. ColorTranslator.ToHtml writes it into the client mouseOver
    ''' function, which each button cell calls from its onmouseover attribute.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
       System.ComponentModel.BrowsableAttribute(True), _
       System.ComponentModel.DescriptionAttribute("鼠标移动到图片上的背景色")> _
   Public Property MouseOverColor() As System.Drawing.Color
        Get
            Return Me._mouseOverColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._mouseOverColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Written into the client mouseDown function. The cell keeps this color until mouseUp restores
    ''' ImageBackground.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
 System.ComponentModel.BrowsableAttribute(True), _
 System.ComponentModel.DescriptionAttribute("鼠标按下时图片的颜色")> _
Public Property MouseDownColor() As System.Drawing.Color
        Get
            Return Me._mouseDownColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._mouseDownColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Applied as the BackColor of both the outer mainTable and the header table, so the area
    ''' around the toolbars shares one color.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
       System.ComponentModel.BrowsableAttribute(True), _
       System.ComponentModel.DescriptionAttribute("HTML编辑器的背景颜色")> _
     Public Property EditorBackGround() As System.Drawing.Color
        Get
            Return Me._editorBackGround
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._editorBackGround = Value
        End Set
    End Property
    ''' <summary>
    ''' Used twice: once as each button cell's server-side BackColor, and once in mouseOut and
    ''' mouseUp as the color to restore. Together these keep a cell's resting color equal to its
    ''' rendered color after hover or a click.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
System.ComponentModel.BrowsableAttribute(True), _
System.ComponentModel.DescriptionAttribute("图片的背景颜色")> _
Public Property ImageBackground() As System.Drawing.Color
        Get
            Return Me._imageBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._imageBackground = Value
        End Set
    End Property
    ''' <summary>
    ''' Border color of each 1-pixel solid button-cell border set in AddCellAttributes.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
       System.ComponentModel.BrowsableAttribute(True), _
       System.ComponentModel.DescriptionAttribute("图片的边框颜色")> _
     Public Property ImageBorderColor() As System.Drawing.Color
        Get
            Return Me._imageBorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._imageBorderColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the BackColor of the content cell and is also written, via Color.ToString(), into the
    ''' inline style of the editing div or textarea.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("外观属性"), _
System.ComponentModel.BrowsableAttribute(True), _
System.ComponentModel.DescriptionAttribute("编辑框的背景颜色")> _
Public Property ContentEditorBackground() As System.Drawing.Color
        Get
            Return Me._ContentEditorBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._ContentEditorBackground = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults for the appearance properties above. They are declared after the properties, but
    ''' field initializers still run at construction, before any property can be read.
    ''' </summary>
    Private _mouseOverColor As System.Drawing.Color = System.Drawing.Color.SteelBlue
    Private _mouseDownColor As System.Drawing.Color = System.Drawing.Color.DeepSkyBlue
    Private _editorBackGround As System.Drawing.Color = System.Drawing.Color.LightSkyBlue
    Private _imageBackground As System.Drawing.Color = System.Drawing.Color.LightSkyBlue
    Private _imageBorderColor As System.Drawing.Color = System.Drawing.Color.LightSkyBlue
    Private _ContentEditorBackground As System.Drawing.Color = System.Drawing.Color.White
#End Region
    ''' <summary>
    ''' Holds both the initial content and, after a save postback, the posted content. The value is
    ''' a plain field and is not kept in ViewState, so it lasts only for the current request unless
    ''' the page sets it again.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("初始设置"), _
              System.ComponentModel.BrowsableAttribute(True), _
              System.ComponentModel.DescriptionAttribute("编辑框内容的初始值")> _
    Public Property HTMLValue() As String
        Get
            Return Me._HTMLValue
        End Get
        Set(ByVal Value As String)
            Me._HTMLValue = Value
        End Set
    End Property
    Private _HTMLValue As String

    ''' <summary>
    ''' Controls which header text CreateChildControls writes; only SetShowCopyRight can turn it
    ''' off.
    ''' </summary>
    Private _showcopyright As Boolean = True
    ''' <summary>
    ''' Write-only and one-way: assigning a value equal to the fixed literal sets the flag to False.
    ''' Any other value leaves the flag as it is, so it can never be switched back on through this
    ''' property.
    ''' </summary>
    Public WriteOnly Property SetShowCopyRight() As String
        Set(ByVal Value As String)
            If Value = "license@campus.example" Then
                Me._showcopyright = False
            End If
        End Set
    End Property
#Region "开关设置"

    Private _htmleditorbool As Integer = 1
    ''' <summary>
    ''' 1 selects rich mode (contentEditable div, cmdExec toolbar, AddClientScript).
    ''' CreateChildControls compares this value with 1 in three places, so every other value, not
    ''' only 0, selects textarea mode with AddClientScriptnohtml.
    ''' </summary>
    <System.ComponentModel.DescriptionAttribute("HTML编辑器开关设置，默认为1。1为启用，0为禁止。"), _
    System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.CategoryAttribute("开关设置")> _
    Public Property Htmleditorbool() As Integer
        Get
            Return Me._htmleditorbool
        End Get
        Set(ByVal Value As Integer)
            Me._htmleditorbool = Value
        End Set
    End Property

    Private _uploadfilebool As Integer = 1
    ''' <summary>
    ''' Only the value 1 adds the upload button, and only inside the rich-mode branch. In textarea
    ''' mode this switch is ignored.
    ''' </summary>
    <System.ComponentModel.DescriptionAttribute("上传文件开关设置，默认为1。1为启用，0为禁止。"), _
System.ComponentModel.EditorAttribute(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
System.ComponentModel.CategoryAttribute("开关设置")> _
    Public Property Uploadfilebool() As Integer
        Get
            Return Me._uploadfilebool
        End Get
        Set(ByVal Value As Integer)
            Me._uploadfilebool = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The tables are created once per instance and filled by CreateChildControls; mainTable is the
    ''' only control added directly to Controls.
    ''' </summary>
    Private mainTable As Table = New Table()
    Private editorTable As Table = New Table()
    Private editorTable2 As Table = New Table()
    ''' <summary>
    ''' saveButton is kept as a field so the Click handler is wired to the very instance that is
    ''' rendered, and so AddClientScript can embed its ClientID.
    ''' </summary>
    Private saveButton As ImageButton = New ImageButton()
    Private cancelButton As ImageButton = New ImageButton()

    ''' <summary>
    ''' Overridable hook between the click handler and the event. A derived class that overrides it
    ''' must call the base method, or EditorHTMLSaved will no longer be raised.
    ''' </summary>
    Protected Overridable Sub OnEditorHTMLSaved(ByVal e As EditorEventArgs)

        RaiseEvent EditorHTMLSaved(Me, e)
    End Sub
    ''' <summary>
    ''' Runs on the postback caused by the save image button, after client save() has copied the
    ''' editor content into the HTMLContent hidden field. Request.Params checks the query string,
    ''' form, cookies and server variables in that order, so a query-string value named HTMLContent
    ''' takes precedence. If no such value exists, both HTMLValue and the event argument are
    ''' Nothing.
    ''' </summary>
    Private Sub saveButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        HTMLValue = Page.Request.Params("HTMLContent")

        ' A new args object is built per click, so a handler may keep it without it being
        ' overwritten by a later save.
        Dim Args As EditorEventArgs = New EditorEventArgs()

        Args.EditorHTMLValue = Page.Request.Params("HTMLContent")

        ' Raised last, so handlers can read the updated HTMLValue from the control as well as from
        ' the args.
        OnEditorHTMLSaved(Args)

    End Sub

    ''' <summary>
    ''' Registers a hidden input named HTMLContent whose value is HTMLValue. The startup script
    ''' copies that input into the editor on load, and client save() and clearbutton() write back
    ''' into it. CreateChildControls already calls this method, so pages normally need not.
    ''' </summary>
    Public Sub PopulateHTMLContent()
        Page.RegisterHiddenField("HTMLContent", HTMLValue)
    End Sub

    ''' <summary>
    ''' Builds the mode selector that sits at the end of the rich-mode second toolbar row. The cell
    ''' is right-aligned at 100% width so the selector is pushed to the row's far edge.
    ''' </summary>
    Private Function AddHtmlView() As TableCell
        Dim modeCell As TableCell
        modeCell = New TableCell()
        modeCell.HorizontalAlign = HorizontalAlign.Right
        modeCell.Width = Web.UI.WebControls.Unit.Percentage(100)
        Dim viewSelect = New DropDownList()

        ' The onChange handler passes the selected option's value to setMode. setMode enters
        ' source view only when that value is exactly the string True.
        viewSelect.Attributes.Add("onChange", "setMode(this[this.selectedIndex].value);")
        ' The option values come from Boolean.ToString(), giving False and True. These must stay
        ' in step with the 'True' comparison in setMode, or switching modes stops working.
        viewSelect.Items.Add(New ListItem("编辑模式", False.ToString()))
        viewSelect.Items.Add(New ListItem("HTML编码", True.ToString()))
        modeCell.Controls.Add(viewSelect)

        Return modeCell
    End Function

#Region "创建按钮"

    ''' <summary>
    ''' Wraps a button in a bordered cell whose four mouse handlers call mouseOver, mouseOut,
    ''' mouseDown and mouseUp. Both script variants define those functions, so the cells work in
    ''' either mode.
    ''' </summary>
    Private Function AddCellAttributes(ByVal theButton As ImageButton) As TableCell
        Dim ButtonCell = New TableCell()
        With ButtonCell
            .Attributes.Add("onmouseup", "mouseUp(this)")
            .Attributes.Add("onmousedown", "mouseDown(this)")
            .Attributes.Add("onmouseover", "mouseOver(this)")
            .Attributes.Add("onmouseout", "mouseOut(this)")
            ' The server-side BackColor matches the color mouseOut and mouseUp restore, so a cell
            ' looks the same before and after hover.
            .BackColor = Me._imageBackground
            .BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1)
            .BorderStyle = Web.UI.WebControls.BorderStyle.Solid
            .BorderColor = Me._imageBorderColor
            .Controls.Add(theButton)
        End With
        Return ButtonCell
    End Function

    ''' <summary>
    ''' Builds a client-only button. For example, command cmdExec('Bold') yields the onClick text
    ''' "cmdExec('Bold') ;return false;" followed by a CrLf.
    ''' </summary>
    Private Function CreateCommandButton(ByVal command As String, ByVal altText As String, ByVal imageURL As String) As ImageButton
        Dim button As ImageButton = New ImageButton()
        ' The trailing return false cancels the image button's default submit, so toolbar clicks
        ' run only client script and never post back.
        button.Attributes.Add("onClick", command & " ;return false;" + vbCrLf)
        button.ImageUrl = imageURL
        button.ToolTip = altText
        Return button
    End Function
#End Region

#Region "字体与分隔符"

    '设置字体
    Private Function FontCell() As TableCell
        '字体设置

        Dim font As DropDownList = New DropDownList()
        ' These items are added by text only, so each value equals its text. The chosen font name
        ' reaches cmdExec as opt; the first item is a label and is sent as a font name too if it
        ' is selected again.
        With font
            .Attributes.Add("OnChange", "cmdExec('fontname',this[this.selectedIndex].value);")
            .Items.Add("字体")
            .Items.Add("宋体")
            .Items.Add("黑体")
            .Items.Add("楷体")
            .Items.Add("仿宋")
            .Items.Add("Arial")
            .Items.Add("Arial Black")
            .Items.Add("Arial Narrow")
            .Items.Add("Comic Sans MS")
            .Items.Add("Courier New")
            .Items.Add("MS Sans Serif")
            .Items.Add("System")
            .Items.Add("Script")
            .Items.Add("Tahoma")
            .Items.Add("Verdana")
            .Items.Add("Wide Latin")
            .Items.Add("Wingdings")
        End With
        '段落设置
        Dim format As DropDownList = New DropDownList()

        ' Each option's value is a tag string such as <H1>, passed as the formatblock argument.
        ' The first entry has an empty value and serves as the list's caption.
        format.Attributes.Add("OnChange", "cmdExec('formatblock',this[this.selectedIndex].value);")
        format.Items.Add(New ListItem("段落格式", ""))
        format.Items.Add(New ListItem("普通样式", "<P>"))
        format.Items.Add(New ListItem("标题一", "<H1>"))
        format.Items.Add(New ListItem("标题二", "<H2>"))
        format.Items.Add(New ListItem("标题三", "<H3>"))
        format.Items.Add(New ListItem("标题四", "<H4>"))
        format.Items.Add(New ListItem("标题五", "<H5>"))
        format.Items.Add(New ListItem("标题六", "<H6>"))
        format.Items.Add(New ListItem("定义", "<d>"))
        format.Items.Add(New ListItem("术语定义", "<dt>"))
        format.Items.Add(New ListItem("目录列表", "<dir>"))
        format.Items.Add(New ListItem("菜单列表", "<menu>"))
        format.Items.Add(New ListItem("编排格式", "<PRE>"))

        '字体大小
        Dim fontSize As DropDownList = New DropDownList()

        ' The placeholder is followed by the sizes 1 through 7. Picking the item 3, for example,
        ' runs cmdExec('fontsize','3'), which falls through to execCommand in the default branch.
        fontSize.Attributes.Add("OnChange", "cmdExec('fontsize',this[this.selectedIndex].value);")
        fontSize.Items.Add("字号")
        Dim i As Integer
        For i = 1 To 7
            fontSize.Items.Add(i.ToString())
        Next i

        '添加到控件中
        Dim resultCell As TableCell = New TableCell()
        ' The lists are added in the order format, font, size, which differs from the order they
        ' are built in above. This order is the left-to-right order on the toolbar.
        resultCell.Controls.Add(format)
        resultCell.Controls.Add(font)
        resultCell.Controls.Add(fontSize)

        Return resultCell
    End Function

    ''' <summary>
    ''' Emits the separator image as a raw tag with an unquoted src attribute, so _separatorImage
    ''' must contain no spaces or quote characters.
    ''' </summary>
    Private Function separatorCell() As TableCell
        Dim sc As TableCell = New TableCell()
        sc.Controls.Add(New LiteralControl("<img src=" & _separatorImage & ">"))
        Return sc
    End Function
#End Region

#Region "创建编辑器"

    ''' <summary>
    ''' Builds the full control tree in a fixed order: outer table, header, mode-dependent toolbar,
    ''' editing area, save/cancel row, then adds mainTable to Controls, registers the hidden field
    ''' and registers script. Script comes last because AddClientScript reads saveButton.ClientID,
    ''' which depends on the button already being inside this naming container.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        ' Removes children added by an earlier call, such as one through RenderAtDesignTime, so
        ' mainTable is not added to Controls twice.
        Me.Controls.Clear()
        '整个控件的表格设置

        With mainTable
            ' Zero spacing and padding let the header, toolbar and content rows meet without gaps.
            .CellSpacing = 0
            .CellPadding = 0
            .BorderWidth = System.Web.UI.WebControls.Unit.Pixel(0)
            .BackColor = Me._editorBackGround
        End With

        Dim mainRow As TableRow = New TableRow()

        ' This single cell hosts the header table and, below it, one or two toolbar tables,
        ' depending on the mode.
        Dim editorHeaderCell As TableCell = New TableCell()
        editorTable.CellPadding = 1
        editorTable.CellSpacing = 2
        editorTable.BorderWidth = System.Web.UI.WebControls.Unit.Pixel(0)

        'Editor header table

        Dim editorRow As TableRow = New TableRow()
        ' The header table spans the full width at a fixed 21-pixel height and carries only the
        ' caption cell.
        Dim editorHeaderTable As Table = New Table()
        With editorHeaderTable
            .BackColor = Me._editorBackGround
            .CellSpacing = 2
            .CellPadding = 2
            .BorderWidth = System.Web.UI.WebControls.Unit.Pixel(0)
            .Width = System.Web.UI.WebControls.Unit.Percentage(100)
            .Height = System.Web.UI.WebControls.Unit.Pixel(21)
        End With
        '说明文字
        Dim spaceCell As New TableCell
        Dim editorHeader As TableCell = New TableCell()
        ' _showcopyright selects between two literal captions; the shorter one is used after
        ' SetShowCopyRight has cleared the flag.
        If Me._showcopyright = True Then editorHeader.Controls.Add(New LiteralControl("<FONT color=#0099ff><FONT face=Wingdings><FONT size=3>T</FONT></FONT></FONT>（-请在此加入文章内容-）           DOTNET HTML编辑器 1.0 CopyRight: <A href=" & Chr(34) & " mailto:author@mail.example" & Chr(34) & "><FONT color=#0099ff>WEBMASTER</FONT></A>")) Else editorHeader.Controls.Add(New LiteralControl("<FONT color=#0099ff><FONT face=Wingdings><FONT size=3>T</FONT></FONT></FONT>（--请在此加入文章内容--）"))

        editorRow.Cells.Add(editorHeader)
        editorHeaderTable.Rows.Add(editorRow)
        editorHeaderCell.Controls.Add(editorHeaderTable)

        mainRow.Cells.Add(editorHeaderCell)
        mainTable.Rows.Add(mainRow)

        ' Rich mode: two toolbar rows whose buttons call cmdExec, plus the font and format
        ' drop-downs and the source-view selector.
        If Me._htmleditorbool = 1 Then
            'Top toolbar controls
            Dim editorToolbar As TableRow = New TableRow()

            ' The drop-down cell comes first, so the lists appear at the start of the first row.
            editorToolbar.Cells.Add(FontCell())
            editorToolbar.Cells.Add(separatorCell())
            ' These commands have no special case in cmdExec, so they reach its default branch and
            ' run execCommand with opt left undefined.
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Bold')", "粗体字", _boldImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Italic')", "斜体字", _italicImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Underline')", "下划线", _underlineImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Subscript')", "下标文本", _subscriptImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Superscript')", "上标文本", _superscriptImage)))
            editorToolbar.Cells.Add(separatorCell())
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('JustifyLeft')", "左对齐", _leftImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('JustifyCenter')", "具中对齐", _centerImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('JustifyRight')", "右对齐", _rightImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Indent')", "增加文本缩进", _indentImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Outdent')", "减少文本缩进", _deindentImage)))
            editorToolbar.Cells.Add(separatorCell())
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('removeFormat')", "文本格式取消", _removeformatImage)))
            ' print also takes the default branch, running execCommand('print') on the editor's
            ' document.
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('print')", "打印", _printImage)))
            editorTable.Rows.Add(editorToolbar)
            editorHeaderCell.Controls.Add(editorTable)

            'Bottom toolbar controls
            editorTable2.CellPadding = 1
            editorTable2.CellSpacing = 2
            editorTable2.BorderWidth = System.Web.UI.WebControls.Unit.Pixel(0)
            ' Second row: clipboard and undo buttons, colors, lists, then commands that open
            ' popups or dialogs.
            Dim editorToolbar2 As TableRow = New TableRow()
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Cut')", "删除", _cutButtonImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Copy')", "复制", _copyImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Paste')", "粘帖", _pasteImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Undo')", "撤消", _undoImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('Redo')", "重做", _redoImage)))
            editorToolbar2.Cells.Add(separatorCell())
            ' foreColor and BackColor have their own cmdExec branches, which ask the color dialog
            ' for a value before calling execCommand.
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('foreColor')", "字体前景色", _textColorButtonImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('BackColor')", "字体背景色", _BackColorButtonImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertOrderedList')", "插入项目编号", _numListImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertUnorderedList')", "插入项目符号", _bulletListImage)))
            editorToolbar2.Cells.Add(separatorCell())
            ' InsertDate, SpecialChars, EditTable, InsertQuote, InsertImage, MediaImage and
            ' uploadImage all have dedicated cmdExec branches. CreateLink and InsertHorizontalRule
            ' fall through to execCommand.
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertDate')", "插入时间", _insertDateImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('SpecialChars')", "特殊字符", _specialCharsImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('EditTable')", "表格编辑器", _tableImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('CreateLink')", "超级链接", _linkImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertHorizontalRule')", "加入水平线", _hrImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertQuote')", "插入引用", _quoteImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('InsertImage')", "插入、修改图片", _imageImage)))
            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('MediaImage')", "插入多媒体文件", _mediaImage)))
            ' The upload button is added only when Uploadfilebool is exactly 1.
            If Me._uploadfilebool = 1 Then editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('uploadImage')", "上传文件", _uploadImage)))
            ' One spaceCell instance holding a non-breaking space is added several times here and
            ' again in the save row.
            spaceCell.Controls.Add(New LiteralControl("&nbsp;"))
            editorToolbar2.Cells.Add(spaceCell)
            editorToolbar2.Cells.Add(spaceCell)
            editorToolbar2.Cells.Add(spaceCell)
            editorToolbar2.Cells.Add(separatorCell())

            editorToolbar2.Cells.Add(AddCellAttributes(CreateCommandButton("cmdExec('helpabout')", "帮助", _helpImage)))
            editorToolbar2.Cells.Add(separatorCell())
            ' The mode selector is added last, so it sits at the right end of the second row.
            editorToolbar2.Cells.Add(AddHtmlView())
            editorTable2.Rows.Add(editorToolbar2)
            editorHeaderCell.Controls.Add(editorTable2)

            mainRow.Cells.Add(editorHeaderCell)
            mainTable.Rows.Add(mainRow)
        Else
            ' Textarea mode: one toolbar row whose buttons call the global bracket-tag functions
            ' defined by AddClientScriptnohtml rather than cmdExec.
            Dim editorToolbar As TableRow = New TableRow()
            editorToolbar.Cells.Add(separatorCell())
            ' The plain-mode Bold(), center() and the other helpers share the same button and cell
            ' helpers as rich mode; only the command string differs.
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("Bold()", "粗体字", _boldImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("center()", "对齐", _centerImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("list()", "目录", _numListImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("hyperlink()", "超级连接", _linkImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("email()", "Email连接", _emailImage)))
            editorToolbar.Cells.Add(separatorCell())
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("showcode()", "源码", _programcodeimage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("quote()", "引用", _quoteImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("setfly()", "飞行字", _flywordImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("move()", "移动字", _movewordImage)))
            editorToolbar.Cells.Add(separatorCell())
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("image()", "图片", _imageImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("flash()", "Flash文件", _mediaImage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("mp()", "Mediaplayer文件", _mediaplayerimage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("rm()", "Realplayer文件", _realplayerimage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("qt()", "Quicktime文件", _quicktimeimage)))
            editorToolbar.Cells.Add(AddCellAttributes(CreateCommandButton("sk()", "shockwave文件", _shockwaveimage)))
            editorToolbar.Cells.Add(separatorCell())
            editorTable.Rows.Add(editorToolbar)
            editorHeaderCell.Controls.Add(editorTable)
            mainRow.Cells.Add(editorHeaderCell)
            mainTable.Rows.Add(mainRow)
        End If
        'Editor content

        Dim editorContentRow1 As TableRow = New TableRow()
        ' The editing row is added after the header row, so it renders below the toolbars.
        Dim editorContentRow As TableRow = New TableRow()
        Dim editorContentCell As TableCell = New TableCell()

        ' Setting 100% height on both the table and the content cell lets the editing area take
        ' the remaining height of the container.
        mainTable.Height = Web.UI.WebControls.Unit.Percentage(100)
        editorContentCell.Height = Web.UI.WebControls.Unit.Percentage(100)
        mainTable.Width = Web.UI.WebControls.Unit.Percentage(100)
        editorContentCell.BackColor = Me._ContentEditorBackground
        ' break-all lets long unbroken strings wrap inside the cell instead of widening the table.
        editorContentCell.Style.Add("WORD-BREAK", "break-all")

        '****   编辑区域    ****
        If Me._htmleditorbool = 1 Then
            ' The div's id must be HTMLEditor, because every rich-mode script function refers to
            ' the global HTMLEditor. Its mouseover and mouseout handlers re-enable the context
            ' menu only while the pointer is over the editing area.
            editorContentCell.Controls.Add(New LiteralControl("<div style=" & Chr(34) & "BORDER-RIGHT:#333333 1px Groove;BORDER-TOP: #666666 1px Groove; BORDER-LEFT: #666666 1px Groove;BORDER-BOTTOM: #333333 1px Groove; HEIGHT: 100%;WIDTH:100%; overflow: auto;BACKGROUND-COLOR: " & Me._ContentEditorBackground.ToString() & Chr(34) & "; id=" & Chr(34) & "HTMLEditor" & Chr(34) & " onmouseover=" & Chr(34) & "enableContext();" & Chr(34) & " contentEditable=" & Chr(34) & "true" & Chr(34) & " onmouseout=" & Chr(34) & "disableContext();" & Chr(34) & "></div>"))
        Else
            ' The textarea uses both name and id HTMLEditor. Its own value is posted too, but
            ' saveButton_Click reads only the HTMLContent field filled by save().
            editorContentCell.Controls.Add(New LiteralControl("<textarea name=" & Chr(34) & "HTMLEditor" & Chr(34) & " id=" & Chr(34) & "HTMLEditor" & Chr(34) & "style=" & Chr(34) & "height:100%;width:100%;BORDER-RIGHT:#333333 1px Groove;BORDER-TOP: #666666 1px Groove; BORDER-LEFT: #666666 1px Groove;BORDER-BOTTOM: #333333 1px Groove; HEIGHT: 100%; overflow: auto;BACKGROUND-COLOR: " & Me._ContentEditorBackground.ToString() & ";" & Chr(34) & "></textarea>"))
        End If
        editorContentRow.Cells.Add(editorContentCell)
        mainTable.Rows.Add(editorContentRow)

        'Bottom of editor
        Dim bottomTable As Table = New Table()
        Dim saveTableRow As TableRow = New TableRow()
        Dim cancelTableRow As TableRow = New TableRow()
        Dim imageButtonCell As TableCell = New TableCell()
        imageButtonCell.HorizontalAlign = HorizontalAlign.Center

        ' A fixed ID gives the button a stable UniqueID, so the postback can be routed back to it
        ' and its Click event raised.
        saveButton.ID = "saveButton"
        saveButton.ImageUrl = _saveButtonImage
        ' save() is not followed by return false, so after it copies the content the button still
        ' submits the form.
        saveButton.Attributes.Add("onClick", "save()")
        ' The handler is attached on every call; it runs only when this button caused the
        ' postback.
        AddHandler saveButton.Click, AddressOf Me.saveButton_Click
        With cancelButton
            ' return false keeps the cancel button from submitting, so clearing is purely
            ' client-side.
            .Attributes.Add("onClick", "clearbutton();return false;")
            .ImageUrl = _cancelButtonImage
        End With

        saveTableRow.HorizontalAlign = HorizontalAlign.Center
        ' The save and cancel cells are separated by the shared spacer cell inside a nested table
        ' centered in its own row.
        saveTableRow.Cells.Add(AddCellAttributes(saveButton))
        saveTableRow.Cells.Add(spaceCell)
        saveTableRow.Cells.Add(spaceCell)
        saveTableRow.Cells.Add(spaceCell)
        saveTableRow.Cells.Add(AddCellAttributes(cancelButton))

        bottomTable.Rows.Add(saveTableRow)
        imageButtonCell.Controls.Add(bottomTable)
        cancelTableRow.Cells.Add(imageButtonCell)
        mainTable.Rows.Add(cancelTableRow)

        ' mainTable must join the control tree before AddClientScript runs, because the saveButton
        ' ClientID embedded in the script depends on the naming container.
        Me.Controls.Add(mainTable)

        ' The hidden field is registered before the scripts, and the startup script that reads it
        ' runs after the form's fields exist.
        PopulateHTMLContent()
        '    **** 加入客户端脚本   ****
        If Me._htmleditorbool = 1 Then
            AddClientScript()
        Else
            AddClientScriptnohtml()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Emits the textarea-mode script. It holds hover handlers, save/clear, a three-state
    ''' help/basic/prompt switch, and one helper per toolbar button that appends bracket tags to the
    ''' textarea.
    ''' </summary>
    Private Sub AddClientScriptnohtml()

        ' The block is registered under the key clientScript, shared with AddClientScript. Only
        ' the first control on a page to register, in either mode, supplies the functions.
        If Not Page.IsClientScriptBlockRegistered("clientScript") Then

            Dim functionSB As StringBuilder = New System.Text.StringBuilder()
            With functionSB
                .Append("<!-- 设计：designer@campus.example   QQ：1234567 -->" + vbCrLf)
                .Append("<script language=" & Chr(34) & "javascript" & Chr(34) & ">" + vbCrLf)
                .Append("function mouseOver(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                ' ColorTranslator.ToHtml converts each server Color into a CSS color string,
                ' embedded inside double quotes in the script.
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._mouseOverColor) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseOut(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._imageBackground) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseDown(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._mouseDownColor) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseUp(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._imageBackground) + Chr(34) + ";" + vbCrLf)
                .Append("eButton = null; " + vbCrLf)
                .Append("}" + vbCrLf)
                ' 添加保存函数  添加清除函数 
                .Append("function save()" + vbCrLf)
                .Append("{" + vbCrLf)
                ' Copies the raw textarea text into HTMLContent just before the save button
                ' submits. That hidden field is what saveButton_Click reads.
                .Append("	document.all.HTMLContent.value = document.all.HTMLEditor.value;" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function clearbutton()" + vbCrLf)
                .Append("{" + vbCrLf)
                ' Empties both the textarea and the hidden field, so a save right after cancel
                ' posts an empty string, then returns focus to the editor.
                .Append("	document.all.HTMLEditor.value ='';" + vbCrLf)
                .Append("	document.all.HTMLContent.value ='';document.all.HTMLEditor.focus();" + vbCrLf)
                .Append("}" + vbCrLf)
                ' These three flags select how every helper behaves. The script starts in prompt
                ' mode, with stprompt true and the other two false.
                .Append("helpstat = false;" + vbCrLf)
                .Append("stprompt = true;" + vbCrLf)
                .Append("basic = false;" + vbCrLf)
                ' thelp switches modes: 1 makes helpers only show usage alerts, 0 makes them
                ' insert empty tag pairs, and 2 restores the prompt dialogs. Any other argument
                ' changes nothing.
                .Append("function thelp(swtch){" + vbCrLf)
                .Append("	if (swtch == 1){" + vbCrLf)
                .Append("		basic = false;" + vbCrLf)
                .Append("		stprompt = false;" + vbCrLf)
                .Append("		helpstat = true;" + vbCrLf)
                .Append("	} else if (swtch == 0) {" + vbCrLf)
                .Append("		helpstat = false;" + vbCrLf)
                .Append("		stprompt = false;" + vbCrLf)
                .Append("		basic = true;" + vbCrLf)
                .Append("	} else if (swtch == 2) {" + vbCrLf)
                .Append("		helpstat = false;" + vbCrLf)
                .Append("		basic = false;" + vbCrLf)
                .Append("		stprompt = true;" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' AddText always appends to the end of the textarea's value, not at the caret.
                ' Each helper builds its output from several AddText calls in sequence.
                .Append("function AddText(TSCcode) {" + vbCrLf)
                .Append("            document.all.HTMLEditor.value += TSCcode;" + vbCrLf)
                .Append("}" + vbCrLf)

                ' In prompt mode, the display text is asked for first and the address second.
                ' Cancelling either prompt returns null and inserts nothing.
                .Append("function email() {" + vbCrLf)
                .Append("if (helpstat) {" + vbCrLf)
                .Append("alert(" & Chr(34) & "Email标签" & Chr(92) & "n将一个Email地址转换成Email链接。" & Chr(92) & "n用法一 : [url]someone" & Chr(92) & "@anywhere.com[/url] " & Chr(92) & "n用法二 : [url=" & Chr(92) & "'someone" & Chr(92) & "@anywhere.com" & Chr(92) & "']Email链接信息[/url]" & Chr(34) & ");" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("else if (basic) {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url][/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("else {" + vbCrLf)
                .Append("txt2=prompt(" & Chr(34) & "输入在Email链接中想要显示的信息，如：他的邮件地址" & Chr(92) & "n您若希望直接显示Email地址，就空着不要填写，然后点确定按钮！" & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                .Append("if (txt2!=null) {" + vbCrLf)
                .Append("txt=prompt(" & Chr(34) & "请输入Email地址." & Chr(34) & "," & Chr(34) & "mailto:" & Chr(34) & ");" + vbCrLf)
                .Append("if (txt!=null) {" + vbCrLf)
                ' An empty display text reuses the address as the link text. For example, txt2
                ' empty and txt abc gives [url=abc]abc[/url].
                .Append("if (txt2=='') {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url=" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("} else {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url=" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "]" & Chr(34) & "+txt2;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Prompt mode asks for a size, defaulting to 500,350, then a file address. An
                ' empty size falls back to 500,350, so txt2 400,300 and txt f.swf give
                ' [swf=400,300]f.swf[/swf].
                .Append("function flash() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("               alert('FLASH" & Chr(92) & "n播放FLASH文件." & Chr(92) & "n用法: [swf=宽度, 高度]文件地址[/swf]');" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[swf=500,350][/swf]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else { " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "FLASH的宽度，高度" & Chr(34) & "," & Chr(34) & "500,350" & Chr(34) & "); " + vbCrLf)
                .Append("		if (txt2!=null) {" + vbCrLf)
                .Append("			txt=prompt(" & Chr(34) & "FLASH文件的地址" & Chr(34) & "," & Chr(34) & "请输入地址" & Chr(34) & ");" + vbCrLf)
                .Append("			if (txt!=null) {" + vbCrLf)
                .Append("				if (txt2=='') {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[swf=500,350]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/swf]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				} else {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[swf=" & Chr(34) & "+txt2+" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/swf]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}" + vbCrLf)
                .Append("			} " + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same flow as flash() but with the rm tag; an empty size again becomes 500,350.
                .Append("function rm() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("              alert(" & Chr(34) & "realplay" & Chr(92) & "n播放realplay文件." & Chr(92) & "n用法: [rm=宽度, 高度]文件地址[/rm]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[rm=500,350][/rm]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else { " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "视频的宽度，高度" & Chr(34) & "," & Chr(34) & "500,350" & Chr(34) & "); " + vbCrLf)
                .Append("		if (txt2!=null) {" + vbCrLf)
                .Append("			txt=prompt(" & Chr(34) & "视频文件的地址" & Chr(34) & "," & Chr(34) & "请输入地址" & Chr(34) & ");" + vbCrLf)
                .Append("			if (txt!=null) {" + vbCrLf)
                .Append("				if (txt2=='') {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[rm=500,350]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/rm]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				} else {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[rm=" & Chr(34) & " + txt2 + " & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/rm]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}         " + vbCrLf)
                .Append("			} " + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same flow with the mp tag.
                .Append("function mp() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("               alert(" & Chr(34) & "Media Player" & Chr(92) & "n播放Media Player文件." & Chr(92) & "n用法: [mp=宽度, 高度]文件地址[/mp]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[mp=500,350][/mp]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else { " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "视频的宽度，高度" & Chr(34) & "," & Chr(34) & "500,350" & Chr(34) & "); " + vbCrLf)
                .Append("		if (txt2!=null) {" + vbCrLf)
                .Append("			txt=prompt(" & Chr(34) & "视频文件的地址" & Chr(34) & "," & Chr(34) & "请输入地址" & Chr(34) & ");" + vbCrLf)
                .Append("			if (txt!=null) {" + vbCrLf)
                .Append("				if (txt2=='') {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[mp=500,350]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/mp]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				} else {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[mp=" & Chr(34) & "+txt2+" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/mp]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}         " + vbCrLf)
                .Append("			} " + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same flow with the qt tag.
                .Append("function qt() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("               alert(" & Chr(34) & "QuickTime" & Chr(92) & "n播放QuickTime文件." & Chr(92) & "n用法: [qt=宽度, 高度]文件地址[/qt]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[qt=500,350][/qt]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else { " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "视频的宽度，高度" & Chr(34) & "," & Chr(34) & "500,350" & Chr(34) & "); " + vbCrLf)
                .Append("		if (txt2!=null) {" + vbCrLf)
                .Append("			txt=prompt(" & Chr(34) & "视频文件的地址" & Chr(34) & ", " & Chr(34) & "请输入地址" & Chr(34) & ");" + vbCrLf)
                .Append("			if (txt!=null) {" + vbCrLf)
                .Append("				if (txt2=='') {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[qt=500,350]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/qt]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				} else {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[qt=" & Chr(34) & " + txt2 + " & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/qt]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}         " + vbCrLf)
                .Append("			} " + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same flow, but the inserted tag is dir even though the function and prompts
                ' refer to Shockwave.
                .Append("function sk() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("               alert(" & Chr(34) & "Shockwave" & Chr(92) & "n插入Shockwave文件." & Chr(92) & "n用法: [dir=宽度, 高度]文件地址[/dir]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[dir=500,350][/dir]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else { " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "Shockwave文件的宽度，高度" & Chr(34) & "," & Chr(34) & "500,350" & Chr(34) & "); " + vbCrLf)
                .Append("		if (txt2!=null) {" + vbCrLf)
                .Append("			txt=prompt(" & Chr(34) & "Shockwave文件的地址" & Chr(34) & "," & Chr(34) & "请输入地址" & Chr(34) & ");" + vbCrLf)
                .Append("			if (txt!=null) {" + vbCrLf)
                .Append("				if (txt2=='') {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[dir=500,350]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/dir]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				} else {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[dir=" & Chr(34) & "+txt2+" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[/dir]" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}         " + vbCrLf)
                .Append("			} " + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Wraps the prompted text in b tags; a cancelled prompt inserts nothing, while an
                ' empty answer inserts an empty [b][/b] pair.
                .Append("function Bold() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("		alert(" & Chr(34) & "加粗标记" & Chr(92) & "n使文本加粗." & Chr(92) & "n用法: [b]这是加粗的文字[/b]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[b][/b]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {  " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "文字将被变粗." & Chr(34) & "," & Chr(34) & "文字" & Chr(34) & ");     " + vbCrLf)
                .Append("		if (txt!=null) {           " + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[b]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/b]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}       " + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same single-prompt pattern as Bold(), with quote tags.
                .Append("function quote() {" + vbCrLf)
                .Append("	if (helpstat){" + vbCrLf)
                .Append("		alert(" & Chr(34) & "引用标记" & Chr(92) & "n引用一些文字." & Chr(92) & "n用法: [quote]引用内容[/quote]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[quote][/quote]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {   " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "被引用的文字" & Chr(34) & "," & Chr(34) & "文字" & Chr(34) & ");     " + vbCrLf)
                .Append("		if(txt!=null) {          " + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[quote]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/quote]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}	        " + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Asks for an alignment and then the text, producing, for example,
                ' \r[align=left]abc[/align] for left and abc.
                .Append("function center() {" + vbCrLf)
                .Append(" 	if (helpstat) {" + vbCrLf)
                .Append("		alert(" & Chr(34) & "对齐标记" & Chr(92) & "n使用这个标记, 可以使文本左对齐、居中、右对齐." & Chr(92) & "n用法: [align=center|left|right]要对齐的文本[/align]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[align=center|left|right][/align]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {  " + vbCrLf)
                .Append("		txt2=prompt(" & Chr(34) & "对齐样式" & Chr(92) & "n输入 'center' 表示居中, 'left' 表示左对齐, 'right' 表示右对齐." & Chr(34) & "," & Chr(34) & "center" & Chr(34) & "); " + vbCrLf)
                ' The loop repeats the prompt until the answer is empty, center, left, right or
                ' null; the retry prompt defaults to an empty answer.
                .Append("		while ((txt2!='') && (txt2!='center') && (txt2!='left') && (txt2!='right') && (txt2!=null)) {" + vbCrLf)
                .Append("			txt2=prompt(" & Chr(34) & "错误!" & Chr(92) & "n类型只能输入 'center' 、 'left' 或者 'right'." & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "要对齐的文本" & Chr(34) & "," & Chr(34) & "文本" & Chr(34) & ");     " + vbCrLf)
                .Append("		if (txt!=null) {          " + vbCrLf)
                ' The leading \r starts the tag on a new line in the textarea.
                .Append("			AddTxt=" & Chr(34) & Chr(92) & "r[align=" & Chr(34) & "+txt2+" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/align]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}	       " + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                .Append("function hyperlink() {" + vbCrLf)
                .Append("if (helpstat) {" + vbCrLf)
                .Append("alert(" & Chr(34) & "超级链接标签" & Chr(92) & "n将网址转换为超级链接。." & Chr(92) & "n" & Chr(92) & "n用法一: [url]http://www.campus.example[/url]" & Chr(92) & "n" & Chr(92) & "n用法二: [url=http://www.campus.example]超级链接信息[/url]" & Chr(34) & ");" + vbCrLf)
                .Append("} else if (basic) {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url][/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("} else {" + vbCrLf)
                .Append("txt2=prompt(" & Chr(34) & "需显示的超级链接信息." & Chr(92) & "n您若希望直接显示网址，就空着不要填写，然后按确定按钮." & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                .Append("if (txt2!=null) {" + vbCrLf)
                .Append("txt=prompt(" & Chr(34) & "请输入超级链接的网址." & Chr(34) & "," & Chr(34) & "http:" & Chr(47) & Chr(47) & Chr(34) & ");" + vbCrLf)
                .Append("if (txt!=null) {" + vbCrLf)
                .Append("if (txt2=='') {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url=" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("} else {" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[url=" & Chr(34) & "+txt;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "]" & Chr(34) & "+txt2;" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("AddTxt=" & Chr(34) & "[/url]" & Chr(34) & ";" + vbCrLf)
                .Append("AddText(AddTxt);" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)

                .Append("function image() {" + vbCrLf)
                .Append("	if (helpstat){" + vbCrLf)
                .Append("		alert(" & Chr(34) & "图片标记" & Chr(92) & "n插入图片" & Chr(92) & "n用法： [img]http:" & Chr(47) & Chr(47) & "www.aspsky.net/logo.gif[/img]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[img][/img]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {  " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "图片的 URL" & Chr(34) & "," & Chr(34) & "http:" & Chr(47) & Chr(47) & Chr(34) & ");    " + vbCrLf)
                .Append("		if(txt!=null) {            " + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & Chr(92) & "r[img]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/img]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}	" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Uses full-width dollar-sign markers around HTML instead of bracket tags, each
                ' placed on its own line with \r.
                .Append("function showcode() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("		alert(" & Chr(34) & "代码标记" & Chr(92) & "n使用代码标记，可以使你的程序代码里面的 html 等标志不会被破坏." & Chr(92) & "n使用方法:" & Chr(92) & "n[HTML]这里是代码文字[/HTML]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & Chr(92) & "r＄HTML＄" & Chr(92) & "r＄/HTML＄" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {   " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "输入代码" & Chr(34) & "," & Chr(34) & Chr(34) & ");     " + vbCrLf)
                .Append("		if (txt!=null) {" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & Chr(92) & "r＄HTML＄" & Chr(92) & "r" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & Chr(92) & "r＄/HTML＄" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}	       " + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Builds a list over several prompts: first the type, then items until an empty
                ' answer or cancel, then the closing tag.
                .Append("function list() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("		alert(" & Chr(34) & "编号标签" & Chr(92) & "n创建一个以园点、数字或者字母为编号的列表." & Chr(92) & "n" & Chr(92) & "n用法: " & Chr(92) & "n[list]" & Chr(92) & "n[*]项目一[/*]" & Chr(92) & "n[*]项目二[/*]" & Chr(92) & "n[*]项目三[/*]" & Chr(92) & "n[/list]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & Chr(92) & "r[list]" & Chr(92) & "r[*]1[/*]" & Chr(92) & "r[*]2[/*]" & Chr(92) & "r[*]3[/*]" & Chr(92) & "r[/list]" & Chr(92) & "r" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {" + vbCrLf)
                .Append("		type=prompt(" & Chr(34) & "编号类型" & Chr(92) & "n输入" & Chr(92) & "'A" & Chr(92) & "' 显示为字母编号, " & Chr(92) & "'1" & Chr(92) & "' 显示为数字编号，空白显示为园点编号." & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                ' Accepted types are empty, A, a or 1; cancel (null) also ends the loop and skips
                ' the whole list.
                .Append("		while ((type!='') && (type!='A') && (type!='a') && (type!='1') && (type!=null)) {" + vbCrLf)
                .Append("			type=prompt(" & Chr(34) & "错误！" & Chr(92) & "n编号类型只能是空白，或者输入 'A' 和 '1'." & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("		if (type!=null) {" + vbCrLf)
                .Append("			if (type=='') {" + vbCrLf)
                .Append("				AddTxt=" & Chr(34) & Chr(92) & "r[list]" & Chr(92) & "r" & Chr(92) & "n" & Chr(34) & ";" + vbCrLf)
                .Append("			} else {" + vbCrLf)
                .Append("				AddTxt=" & Chr(34) & Chr(92) & "r[list=" & Chr(34) & "+type+" & Chr(34) & "]" & Chr(92) & "r" & Chr(34) & ";" + vbCrLf)
                .Append("			}" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                ' Seeding txt with 1 makes the item loop run at least once.
                .Append("			txt=" & Chr(39) & "1" & Chr(39) & ";" + vbCrLf)
                .Append("			while ((txt!='') && (txt!=null)) {" + vbCrLf)
                .Append("				txt=prompt(" & Chr(34) & "空白表示结束列表" & Chr(34) & "," & Chr(34) & Chr(34) & ");" + vbCrLf)
                .Append("				if (txt!='' && (txt!=null)) {" + vbCrLf)
                .Append("					AddTxt=" & Chr(34) & "[*]" & Chr(34) & "+txt+" & Chr(34) & "[/*]" & Chr(92) & "r" & Chr(34) & ";" + vbCrLf)
                .Append("					AddText(AddTxt);" + vbCrLf)
                .Append("				}" + vbCrLf)
                .Append("			}" + vbCrLf)
                ' The closing tag mirrors the opening one; type A closes with [/list=A] and an
                ' empty type closes with [/list].
                .Append("			if (type=='') {" + vbCrLf)
                .Append("				AddTxt=" & Chr(34) & "[/list]" & Chr(92) & "r" & Chr(92) & "n" & Chr(34) & ";" + vbCrLf)
                .Append("			} else {" + vbCrLf)
                .Append("				AddTxt=" & Chr(34) & "[/list=" & Chr(34) & "+type+" & Chr(34) & "]" & Chr(92) & "r" & Chr(92) & "n" & Chr(34) & ";" + vbCrLf)
                .Append("			}" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}" + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Single-prompt helper producing fly tags.
                .Append("function setfly() {" + vbCrLf)
                .Append(" 	if (helpstat){" + vbCrLf)
                .Append("		alert(" & Chr(34) & "飞翔标记" & Chr(92) & "n使文字飞行." & Chr(92) & "n用法: [fly]文字为这样文字[/fly]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[fly][/fly]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {                  " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "飞翔文字" & Chr(34) & "," & Chr(34) & "文字" & Chr(34) & ");" + vbCrLf)
                .Append("		if (txt!=null) {             " + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[fly]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/fly]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}        " + vbCrLf)
                .Append("	}  " + vbCrLf)
                .Append("}" + vbCrLf)

                ' Single-prompt helper producing move tags.
                .Append("function move() {" + vbCrLf)
                .Append("	if (helpstat) {" + vbCrLf)
                .Append("		alert(" & Chr(34) & "移动标记" & Chr(92) & "n使文字产生移动效果." & Chr(92) & "n用法: [move]要产生移动效果的文字[/move]" & Chr(34) & ");" + vbCrLf)
                .Append("	} else if (basic) {" + vbCrLf)
                .Append("		AddTxt=" & Chr(34) & "[move][/move]" & Chr(34) & ";" + vbCrLf)
                .Append("		AddText(AddTxt);" + vbCrLf)
                .Append("	} else {  " + vbCrLf)
                .Append("		txt=prompt(" & Chr(34) & "要产生移动效果的文字" & Chr(34) & "," & Chr(34) & "文字" & Chr(34) & ");     " + vbCrLf)
                .Append("		if (txt!=null) {           " + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[move]" & Chr(34) & "+txt;" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("			AddTxt=" & Chr(34) & "[/move]" & Chr(34) & ";" + vbCrLf)
                .Append("			AddText(AddTxt);" + vbCrLf)
                .Append("		}       " + vbCrLf)
                .Append("	}" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("</script>" + vbCrLf)
                ' The block is registered only here, inside the first-registration check, so later
                ' instances on the page add nothing.
                Page.RegisterClientScriptBlock("clientScript", functionSB.ToString())
            End With

            ' 在载入编辑器的时候给 innerhtml 赋值 以使你的默认值在编辑器中可见
            Dim initSB As StringBuilder = New System.Text.StringBuilder()
            ' The startup script runs after the form fields render and copies the hidden field's
            ' value into the textarea, so HTMLValue appears as the initial text.
            With initSB
                .Append("<script language=" & Chr(34) & "javascript" & Chr(34) & ">" + vbCrLf)
                .Append("document.all.HTMLEditor.value = document.all.HTMLContent.value;" + vbCrLf)
                .Append("</script>")
                initSB.Append("<!-- 设计：designer@campus.example   QQ：1234567 -->" + vbCrLf)
                Page.RegisterStartupScript("StartScript", initSB.ToString())
            End With
        End If
    End Sub

    '客户端script
    Private Sub AddClientScript()
        ' Emits the rich-mode script. cmdExec dispatches toolbar commands to execCommand or to
        ' popups, helpers insert HTML at a saved selection, and setMode toggles source view.
        If Not Page.IsClientScriptBlockRegistered("clientScript") Then
            Dim functionSB As StringBuilder = New StringBuilder()
            With functionSB
                .Append("<!-- 设计：designer@campus.example   QQ：1234567 -->" + vbCrLf)
                .Append("<script language=" & Chr(34) & "jscript" & Chr(34) & " type=" & Chr(34) & "text/javascript" & Chr(34) & " >" + vbCrLf)
                ' imageURL and AltText are globals that InsertNewImage and InsertNewImagea read;
                ' they must be assigned before either function is called.
                .Append("var imageURL;" + vbCrLf)
                .Append("var AltText;" + vbCrLf)
                .Append("var vValue ='';" + vbCrLf)
                ' htmlbool is true while source view is shown; cmdExec and save() refuse to run
                ' while it is set.
                .Append("var htmlbool=false;" + vbCrLf)
                .Append("var sInitColor = null;" + vbCrLf)
                ' Blocks the browser context menu for the whole document. enableContext lifts this
                ' only while the pointer is over the editing div.
                .Append("document.oncontextmenu=new Function(" & Chr(34) & "return false" & Chr(34) & ");" + vbCrLf) '关闭右键菜单        
                ' selSave and selType hold the selection captured by saveSel. Dialogs and popups
                ' take focus and lose the live selection, so insertions use these saved values.
                .Append("var selSave;" + vbCrLf)
                .Append("var selType;" + vbCrLf)
                ' Relies on the document.selection API; selType is Control when an element such as
                ' an image is selected rather than text.
                .Append("function saveSel(){" + vbCrLf)
                .Append("selSave = document.selection.createRange();" + vbCrLf)
                .Append("selType = document.selection.type;" + vbCrLf)
                .Append("}" + vbCrLf)
                ' Entering source view sets htmlbool and disables the rendered save button, found
                ' through the ClientID captured when this script was built.
                .Append("function disableSave(){" + vbCrLf)
                .Append("htmlbool=true;" + vbCrLf)
                .Append("document.all." & Me.saveButton.ClientID & ".disabled = true;" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function enableSave(){" + vbCrLf)
                .Append("htmlbool=false;" + vbCrLf)
                .Append("document.all." & Me.saveButton.ClientID & ".disabled = false;" + vbCrLf)
                .Append("}" + vbCrLf)
                ' Called from the editor div's onmouseover so that right-click menus, such as
                ' copy, work inside the editing area.
                .Append("function enableContext()" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("document.oncontextmenu=new Function(" & Chr(34) & "return true" & Chr(34) & ");" + vbCrLf)     '可以右键复制内容
                .Append("}" + vbCrLf)
                .Append("function disableContext()" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("document.oncontextmenu=new Function(" & Chr(34) & "return false" & Chr(34) & ");" + vbCrLf) '禁止右键复制内容
                .Append("}" + vbCrLf)
                .Append("function mouseOver(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._mouseOverColor) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseOut(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._imageBackground) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseDown(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._mouseDownColor) + Chr(34) + ";" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("function mouseUp(eButton)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("eButton.style.backgroundColor = " & Chr(34) & "" + System.Drawing.ColorTranslator.ToHtml(Me._imageBackground) + Chr(34) + ";" + vbCrLf)
                .Append("eButton = null; " + vbCrLf)
                .Append("}" + vbCrLf)
                ' Single entry point for rich-mode toolbar actions. cmd picks a branch, and opt is
                ' forwarded to execCommand only in the default branch.
                .Append("function cmdExec(cmd,opt) " + vbCrLf)
                .Append("{" + vbCrLf)
                ' Every command is refused while the source view is showing, because executing a
                ' command there would act on the markup shown as plain text.
                .Append("if (htmlbool){alert(" & Chr(34) & "请切换到编辑模式下" & Chr(34) & ");return ;}" + vbCrLf)
                ' Focusing the editor first makes execCommand and the selection act on the editing
                ' div rather than on the toolbar control just clicked.
                .Append("HTMLEditor.focus()" + vbCrLf)
                .Append("switch (cmd)" + vbCrLf)
                .Append("{" + vbCrLf)
                'add imagemanager
                .Append("   case " & Chr(34) & "InsertImage" & Chr(34) & ":" + vbCrLf)
                .Append("      saveSel();" + vbCrLf)
                .Append("      HTMLEditor.focus()" + vbCrLf)
                .Append("      var chasm = screen.availWidth;" + vbCrLf)
                .Append("      var mount = screen.availHeight;" + vbCrLf)
                .Append("      var w = 300;" + vbCrLf)
                .Append("      var h = 138;" + vbCrLf)
                .Append("      window.open ('" & Me._imageManager & "','','menubar=no, status=no, width=' + w + ',height=' + h + ',left=' + ((chasm - w - 10) * .5) + ',top=' + ((mount - h - 30) * .5));" + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' Reads the current color, asks the user through the modal color dialog and
                ' applies the result. The var declarations repeated across branches are legal
                ' because JavaScript hoists them to one function-wide variable.
                .Append("   case " & Chr(34) & "foreColor" & Chr(34) & " :" + vbCrLf)
                .Append("	   saveSel();" + vbCrLf)
                .Append("      var oldcolor = GetEditBoxColor('foreColor');" + vbCrLf)
                .Append("      cmd = 'foreColor';" + vbCrLf)
                .Append("      vValue = GetColorFromUser(oldcolor);" + vbCrLf)
                .Append("  	   HTMLEditor.focus()" + vbCrLf)
                .Append("      HTMLEditor.document.execCommand(cmd,false,vValue); " + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' -------------------------     设置背景色
                .Append("   case " & Chr(34) & "BackColor" & Chr(34) & " :" + vbCrLf)
                ' The same sequence as foreColor, using the BackColor command for both the query
                ' and the execCommand.
                .Append("	   saveSel();" + vbCrLf)
                .Append("      var oldcolor = GetEditBoxColor('BackColor');" + vbCrLf)
                .Append("      cmd = 'BackColor';" + vbCrLf)
                .Append("      vValue = GetColorFromUser(oldcolor);" + vbCrLf)
                .Append("  	   HTMLEditor.focus()" + vbCrLf)
                .Append("      HTMLEditor.document.execCommand(cmd,false,vValue); " + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' -------------------------   特殊文字符号的设置
                .Append("   case " & Chr(34) & "SpecialChars" & Chr(34) & " :" + vbCrLf)
                ' The dialog is placed just below the click that raised the current event, then
                ' shifted left or up when it would run past the screen.
                .Append("	   saveSel();" + vbCrLf)
                .Append("      HTMLEditor.focus()" + vbCrLf)
                .Append("	   var posX    = event.screenX;" + vbCrLf)
                .Append("	   var posY    = event.screenY + 20;" + vbCrLf)
                .Append("	   var screenW = screen.width; " + vbCrLf)
                .Append("	   var screenH = screen.height - 20;" + vbCrLf)
                ' For example, with screen.width 1024 and screenX 900, 900 + 260 = 1160 > 1024, so
                ' posX becomes 900 - 300 = 600. With screen.height 768 and screenY 700, posY 720
                ' plus 200 exceeds 748, so posY becomes 440.
                .Append("	   if (posX + 260 > screenW) { posX = posX - 260 - 40; }" + vbCrLf)
                .Append("	   if (posY + 200 > screenH) { posY = posY - 200 - 80; }" + vbCrLf)
                .Append("	   var wPosition   = " & Chr(39) & "dialogLeft:" & Chr(39) & " +posX+ " & Chr(39) & "; dialogTop:" & Chr(39) & " +posY;" + vbCrLf)
                .Append("	   var arr = showModalDialog('" & Me._specialCharsURL & "', '','dialogWidth:250px; dialogHeight: 260px; '")
                .Append("	   + " & Chr(39) & "resizable: no; help: no; status: no; scroll: no; " & Chr(39) & "+ wPosition);" + vbCrLf)
                .Append("  	   HTMLEditor.focus()" + vbCrLf)
                .Append("	   selSave.pasteHTML(arr)" + vbCrLf)
                .Append("      break;" + vbCrLf)

                .Append("   case " & Chr(34) & "MediaImage" & Chr(34) & " :" + vbCrLf)
                ' Same placement logic as SpecialChars. The media dialog's return value is pasted
                ' as HTML into the saved selection.
                .Append("	   saveSel();" + vbCrLf)
                .Append("      HTMLEditor.focus()" + vbCrLf)
                .Append("	   var posX    = event.screenX;" + vbCrLf)
                .Append("	   var posY    = event.screenY + 20;" + vbCrLf)
                .Append("	   var screenW = screen.width; " + vbCrLf)
                .Append("	   var screenH = screen.height - 20;" + vbCrLf)
                .Append("	   if (posX + 260 > screenW) { posX = posX - 260 - 40; }" + vbCrLf)
                .Append("	   if (posY + 200 > screenH) { posY = posY - 200 - 80; }" + vbCrLf)
                .Append("	   var wPosition   = " & Chr(39) & "dialogLeft:" & Chr(39) & " +posX+ " & Chr(39) & "; dialogTop:" & Chr(39) & " +posY;" + vbCrLf)
                .Append("	   var arr = showModalDialog('" & Me._mediapickerurl & "', '','dialogWidth:330px; dialogHeight: 126px; '")
                .Append("	   + " & Chr(39) & "resizable: no; help: no; status: no; scroll: no; " & Chr(39) & "+ wPosition);" + vbCrLf)
                .Append("  	   HTMLEditor.focus()" + vbCrLf)
                .Append("	   selSave.pasteHTML(arr)" + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' ----------------  上传文件
                .Append("   case " & Chr(34) & "uploadImage" & Chr(34) & " :" + vbCrLf)
                ' Saves the selection, then opens the upload page as a centered 500 by 220 window
                ' without waiting for it.
                .Append("	   saveSel();" + vbCrLf)
                .Append("      HTMLEditor.focus()" + vbCrLf)
                .Append("      var chasm = screen.availWidth;" + vbCrLf)
                .Append("      var mount = screen.availHeight;" + vbCrLf)
                .Append("      var w = 500;" + vbCrLf)
                .Append("      var h = 220;" + vbCrLf)
                .Append("      window.open ('" & Me._uploadfileurl & "','','menubar=no, status=no, width=' + w + ',height=' + h + ',left=' + ((chasm - w - 10) * .5) + ',top=' + ((mount - h - 30) * .5));" + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' ----------------  代码引用
                .Append("   case " & Chr(34) & "InsertQuote" & Chr(34) & " :" + vbCrLf)
                ' Identical window handling to uploadImage, opening the quote page instead.
                .Append("	   saveSel();" + vbCrLf)
                .Append("      HTMLEditor.focus()" + vbCrLf)
                .Append("      var chasm = screen.availWidth;" + vbCrLf)
                .Append("      var mount = screen.availHeight;" + vbCrLf)
                .Append("      var w = 500;" + vbCrLf)
                .Append("      var h = 220;" + vbCrLf)
                .Append("      window.open ('" & Me._quoteurl & "','','menubar=no, status=no, width=' + w + ',height=' + h + ',left=' + ((chasm - w - 10) * .5) + ',top=' + ((mount - h - 30) * .5));" + vbCrLf)
                .Append("      break;" + vbCrLf)

                ' -------------------------   表格编辑器
                .Append("   case " & Chr(34) & "EditTable" & Chr(34) & ":" + vbCrLf)
                ' Saves the selection so that InsertTable can later place the table there, then
                ' opens the table editor as a centered 450 by 160 window.
                .Append("		saveSel();" + vbCrLf)
                .Append("  		HTMLEditor.focus()" + vbCrLf)
                .Append("		var chasm = screen.availWidth;" + vbCrLf)
                .Append("		var mount = screen.availHeight;" + vbCrLf)
                .Append("		var w = 450;" + vbCrLf)
                .Append("		var h = 160;" + vbCrLf)
                .Append("		window.open ('" & Me._tableEditor & "','','menubar=no, status=no, width=' + w + ',height=' + h + ',left=' + ((chasm - w - 10) * .5) + ',top=' + ((mount - h - 30) * .5));" + vbCrLf)
                .Append("       break;" + vbCrLf)

                ' -----------------------    添加时间
                .Append("   case " & Chr(34) & "InsertDate" & Chr(34) & ":" + vbCrLf)
                ' Pastes the browser's locale-formatted date string at the saved selection point.
                .Append("		saveSel();" + vbCrLf)
                .Append("   	HTMLEditor.focus();" + vbCrLf)
                .Append("   	var d = new Date();" + vbCrLf)
                .Append("   	selSave.pasteHTML(d.toLocaleDateString());" + vbCrLf)
                .Append("       break;" + vbCrLf)

                ' ----------------------   默认命令
                .Append("  	default:" + vbCrLf)
                ' All other commands, including Bold, Cut and CreateLink, go straight to
                ' execCommand with the drop-down value or undefined as the argument.
                .Append("  		HTMLEditor.focus()" + vbCrLf)
                .Append("   	HTMLEditor.document.execCommand(cmd,false,opt); " + vbCrLf)
                .Append("  		break;" + vbCrLf)
                .Append("}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Inserts table HTML at the selection saved by the EditTable branch, so saveSel
                ' must have run first.
                .Append("	function InsertTable (sHTML) " + vbCrLf)
                .Append("	{  " + vbCrLf)
                .Append("		window.close;" + vbCrLf)
                .Append("  		HTMLEditor.focus()" + vbCrLf)
                ' A control selection is replaced outright through outerHTML. A text selection or
                ' caret gets the HTML pasted in.
                .Append("		if (selType==" & Chr(34) & "Control" & Chr(34) & ") selSave.item(0).outerHTML = sHTML " + vbCrLf)
                .Append("			else selSave.pasteHTML(sHTML);" + vbCrLf)
                .Append("  	}" + vbCrLf)

                ' Positions the color dialog like the other dialogs, passes oldcolor as its
                ' argument, and returns whatever the dialog returns.
                .Append("function GetColorFromUser(oldcolor)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("	var posX    = event.screenX;" + vbCrLf)
                .Append("	var posY    = event.screenY + 20;" + vbCrLf)
                .Append("	var screenW = screen.width; " + vbCrLf)
                .Append("	var screenH = screen.height - 20;" + vbCrLf)
                ' For example, with screen.width 1024 and screenX 900, 900 + 232 = 1132 > 1024, so
                ' posX becomes 900 - 272 = 628.
                .Append("	if (posX + 232 > screenW) { posX = posX - 232 - 40; }" + vbCrLf)
                .Append("	if (posY + 164 > screenH) { posY = posY - 164 - 80; }" + vbCrLf)
                .Append("	var wPosition   = " & Chr(39) & "dialogLeft:" & Chr(39) & " +posX+ " & Chr(39) & "; dialogTop:" & Chr(39) & " +posY;" + vbCrLf)
                .Append("	var newcolor = showModalDialog('" & Me._colorPickerURL & "', oldcolor," + vbCrLf)
                .Append("	        " & Chr(39) & "dialogWidth:238px; dialogHeight: 187px; " & Chr(39) & vbCrLf)
                .Append("	+ " & Chr(39) & "resizable: no; help: no; status: no; scroll: no; " & Chr(39) & vbCrLf)
                .Append("	+ wPosition);" + vbCrLf)
                .Append("	return newcolor" + vbCrLf)
                .Append("}" + vbCrLf)

                ' queryCommandValue returns a number for the color commands here, which
                ' DecimalToRGB turns into hex text for the dialog.
                .Append("function GetEditBoxColor(colorCommand)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("	return DecimalToRGB(HTMLEditor.document.queryCommandValue(colorCommand));" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Emits two uppercase hex digits per byte, lowest byte first, appended to the
                ' initial one-character literal. For example, 0x123456 gives bytes 56, 34, 12 and
                ' the digits 563412.
                .Append("function DecimalToRGB(value) {" + vbCrLf)
                .Append("	var hex_string = " & Chr(39) & Chr(34) & Chr(39) & ";" + vbCrLf)
                ' Exactly three bytes are read; bits above the lowest 24 are ignored.
                .Append("	for (var hexpair = 0; hexpair < 3; hexpair++) {" + vbCrLf)
                .Append("   	var byte = value & 0xFF;" + vbCrLf)
                .Append("	    value >>= 8;" + vbCrLf)
                .Append("	    var nybble2 = byte & 0x0F;" + vbCrLf)
                .Append("	    var nybble1 = (byte >> 4) & 0x0F;" + vbCrLf)
                .Append("	    hex_string += nybble1.toString(16);" + vbCrLf)
                .Append("	    hex_string += nybble2.toString(16); " + vbCrLf)
                .Append("   }" + vbCrLf)
                .Append("	return hex_string.toUpperCase();" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Updates an image only when the current selection is a control range whose first
                ' item is an IMG; otherwise nothing changes.
                .Append("function UpdateImage(inpImgURL,inpImgAlt,inpImgAlign,inpImgBorder,inpImgWidth,inpImgHeight,inpHSpace,inpVSpace)" + vbCrLf)
                .Append("		{" + vbCrLf)
                .Append("		var oSel	= document.selection.createRange();" + vbCrLf)
                .Append("		var sType = document.selection.type	;" + vbCrLf)
                ' oSel.item exists only on control ranges, so the first test keeps text selections
                ' from reaching item(0).
                .Append("		if ((oSel.item) && (oSel.item(0).tagName==" & Chr(34) & "IMG" & Chr(34) & ")) " + vbCrLf)
                .Append("			{" + vbCrLf)
                ' Clearing the inline width and height first lets the width and height attributes
                ' below take effect.
                .Append("			oSel.item(0).style.width=" & Chr(34) & Chr(34) & ";" + vbCrLf)
                .Append("			oSel.item(0).style.height=" & Chr(34) & Chr(34) & ";" + vbCrLf)
                .Append("			oSel.item(0).src = inpImgURL;" + vbCrLf)
                ' Each empty-string argument removes the attribute instead of setting it, so an
                ' empty width gives the image its natural width.
                .Append("			if(inpImgAlt!=" & Chr(34) & Chr(34) & "){" + vbCrLf)
                .Append("				oSel.item(0).alt = inpImgAlt}" + vbCrLf)
                .Append("			else{" + vbCrLf)
                .Append("				oSel.item(0).removeAttribute(" & Chr(34) & "alt" & Chr(34) & ",0)};" + vbCrLf)
                .Append("			oSel.item(0).align = inpImgAlign;" + vbCrLf)
                .Append("			oSel.item(0).border = inpImgBorder;" + vbCrLf)
                .Append("			if(inpImgWidth!=" & Chr(34) & Chr(34) & "){" + vbCrLf)
                .Append("				oSel.item(0).width = inpImgWidth}" + vbCrLf)
                .Append("			else{" + vbCrLf)
                .Append("				oSel.item(0).removeAttribute(" & Chr(34) & "width" & Chr(34) & ",0)};" + vbCrLf)
                .Append("			if(inpImgHeight!=" & Chr(34) & Chr(34) & "){" + vbCrLf)
                .Append("				oSel.item(0).height = inpImgHeight}" + vbCrLf)
                .Append("			else{" + vbCrLf)
                .Append("				oSel.item(0).removeAttribute(" & Chr(34) & "height" & Chr(34) & ",0)};	" + vbCrLf)
                .Append("			if(inpHSpace!=" & Chr(34) & Chr(34) & "){" + vbCrLf)
                .Append("				oSel.item(0).hspace = inpHSpace}" + vbCrLf)
                .Append("			else{" + vbCrLf)
                .Append("				oSel.item(0).removeAttribute(" & Chr(34) & "hspace" & Chr(34) & ",0)};	" + vbCrLf)
                .Append("			if(inpVSpace!=" & Chr(34) & Chr(34) & "){" + vbCrLf)
                .Append("				oSel.item(0).vspace = inpVSpace}" + vbCrLf)
                .Append("			else{" + vbCrLf)
                .Append("				oSel.item(0).removeAttribute(" & Chr(34) & "vspace" & Chr(34) & ",0)}	" + vbCrLf)
                .Append("			};	" + vbCrLf)
                .Append("		}" + vbCrLf)

                ' Adds a two-row table holding the image and its caption. A control selection
                ' appends the table to the end of the editor; otherwise it is pasted at the saved
                ' selection.
                .Append("function InsertNewImage(){" + vbCrLf)
                .Append("	if (selType== " & Chr(34) & "Control" & Chr(34) & " ) HTMLEditor.innerHTML = HTMLEditor.innerHTML + " & Chr(34) & "<table border=0 bgColor=#eaeaea cellpadding=0 cellspacing=0><tr><td><IMG " & Chr(34) & " + imageURL + " & Chr(34) & "></td></tr><tr><td align=center bgColor=#eaeaea>" & Chr(34) & " + AltText + " & Chr(34) & "</td></tr></table>" & Chr(34) & ";" + vbCrLf)
                .Append("		else selSave.pasteHTML(" & Chr(34) & "<table border=0 bgColor=#eaeaea cellpadding=0 cellspacing=0><tr><td><IMG " & Chr(34) & " + imageURL + " & Chr(34) & " align=center border=0></td></tr><tr><td align=center bgColor=#eaeaea>" & Chr(34) & " + AltText + " & Chr(34) & "</td></tr></table>" & Chr(34) & ")" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Same placement rule as InsertNewImage, but inserts imageURL as raw HTML with no
                ' wrapping table.
                .Append("function InsertNewImagea(){" + vbCrLf)
                .Append("	if (selType== " & Chr(34) & "Control" & Chr(34) & " ) HTMLEditor.innerHTML = HTMLEditor.innerHTML + imageURL;" + vbCrLf)
                .Append("		else selSave.pasteHTML(imageURL)" + vbCrLf)
                .Append("}" + vbCrLf)

                ' bHTMLMode is the selected option's value from AddHtmlView, the string True or
                ' False.
                .Append("function setMode(bHTMLMode)" + vbCrLf)
                .Append("{" + vbCrLf)
                .Append("	var sHTMLContent;" + vbCrLf)
                ' Source view: the current markup is assigned as innerText, so tags show as
                ' editable text, and save is disabled. Returning assigns the edited text back as
                ' innerHTML, so the browser parses it again.
                .Append("  	if (bHTMLMode==" & Chr(39) & "True" & Chr(39) & "){sHTMLContent=HTMLEditor.innerHTML;HTMLEditor.innerText=sHTMLContent;disableSave();} " + vbCrLf)
                .Append("	else {sHTMLContent=HTMLEditor.innerText;HTMLEditor.innerHTML=sHTMLContent;enableSave();};" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Copies the div's innerHTML into HTMLContent before the save button submits; in
                ' source view it alerts instead of copying.
                .Append("function save()" + vbCrLf)                      '保存内容
                .Append("{" + vbCrLf)
                .Append("  	if (htmlbool){alert(" & Chr(34) & "请切换到编辑模式下" & Chr(34) & ");return false;}" + vbCrLf)
                .Append("	document.all.HTMLContent.value = HTMLEditor.innerHTML;" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Shows the switch-mode alert only while source view is active.
                .Append("function unableToSave(){" + vbCrLf)              '不能保存时的提示
                .Append("	if (htmlbool){alert(" & Chr(34) & "请切换到编辑模式下" & Chr(34) & ");}" + vbCrLf)
                .Append("}" + vbCrLf)

                ' Clears both the editing div and the hidden field, then refocuses the editor. The
                ' cancel button's return false keeps this from posting back.
                .Append("function clearbutton()" + vbCrLf)                           '重写清空函数
                .Append("{" + vbCrLf)
                .Append("	document.all.HTMLEditor.innerHTML ='';" + vbCrLf)
                .Append("	document.all.HTMLContent.value ='';HTMLEditor.focus();" + vbCrLf)
                .Append("}" + vbCrLf)

                .Append("</script>" + vbCrLf)
                Page.RegisterClientScriptBlock("clientScript", functionSB.ToString())
            End With

            ' 在载入编辑器的时候给 innerhtml 赋值 以使你的默认值在编辑器中可见
            Dim initSB As StringBuilder = New StringBuilder()
            ' Runs after the form renders and puts the hidden field's HTML into the editing div,
            ' so the initial HTMLValue displays as formatted content.
            With initSB
                .Append("<script language=" & Chr(34) & "jscript" & Chr(34) & ">" + vbCrLf)
                .Append("document.all.HTMLEditor.innerHTML = document.all.HTMLContent.value;" + vbCrLf)
                .Append("</script>")
                initSB.Append("<!-- 设计：designer@campus.example   QQ：1234567 -->" + vbCrLf)
                Page.RegisterStartupScript("StartScript", initSB.ToString())
            End With
        End If
    End Sub


    ''' <summary>
    ''' Declared with Overloads rather than Overrides, so the framework's call to the base
    ''' OnPreRender never reaches this empty body.
    ''' </summary>
    Protected Overloads Sub OnPreRender(ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Rebuilds the child controls on demand by calling CreateChildControls, including its
    ''' hidden-field and script registration on Page.
    ''' </summary>
    Public Sub RenderAtDesignTime()
        CreateChildControls()
    End Sub

    ''' <summary>
    ''' Carries the posted HTML to EditorHTMLSaved handlers; saveButton_Click fills EditorHTMLValue
    ''' from the same request value it stores in HTMLValue.
    ''' </summary>
    Public Class EditorEventArgs
        Inherits EventArgs
        Public EditorHTMLValue As String
    End Class
End Class
