/*
 * Queries article rows and renders them as an ASP.NET web table of titles, images and content
 * excerpts. CreateChildControls clears the child list and uses the selected TopType to pick one of
 * three builders. Content and Pic each have a vertical and a horizontal layout, and every other
 * type goes to the news builder, which has single-column, two-column and single-row layouts. Each
 * builder turns the type-name setting into a filter and gets rows from
 * ArticleClassBase.Article_TopSelect into a fresh DataTable. It turns each row into links, labels
 * and images, disposes the DataTable and returns the Table. All settings live in private fields
 * that the public properties read and write, so they must be set before child controls are
 * created.
 */
namespace melranor.article.Components
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.ComponentModel;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;

	using melranor.article.twotipclass; 


	///<summary>
	/// 高级文章控件：文章标题、文章内容、文章图片等数据库显示项,此控件可显示单类文章标题或图片或具体内容  
	///</summary>
	[ 
	ToolboxData("<{0}:ArticleTop runat=server></{0}:ArticleTop>")
	]
	public sealed class ArticleTop : Control, INamingContainer
	{
		//控件变量定义
		private TopType _showtoptype = TopType.News;
		/// <summary>
		/// Layout of the news list. Only AddControlNews reads it, so it has no effect for the
		/// Content and Pic types.
		/// </summary>
		private NewsStyle _shownewstype = NewsStyle.默认排列;
		/// <summary>
		/// Vertical or horizontal choice for the Pic layout; None is drawn the same way as
		/// Vertical.
		/// </summary>
		private TopStyle _showpicstyle = TopStyle.None;
		private TopStyle _showcontentstyle = TopStyle.None;
		/// <summary>
		/// Row count passed to Article_TopSelect; the SetTopNum setter keeps it at 1 or more.
		/// </summary>
		private int _showtopnumber = 8;
		/// <summary>
		/// Extra filter condition. When it is not empty, every builder prefixes it with " and "
		/// before querying.
		/// </summary>
		private string _toptypename = "";
		/// <summary>
		/// Length limit passed with each title to GetWordTrueLength. The full, uncut title still
		/// goes into the link's tooltip.
		/// </summary>
		private int _topwordlenth = 28;
		/// <summary>
		/// Raw HTML placed in a Label before every title. Label writes its Text without encoding,
		/// so the markup renders exactly as given.
		/// </summary>
		private string _topimagemark = "<FONT color=\"red\" face=\"Webdings\">q</FONT>";
		/// <summary>
		/// Page that every title link and detail link points to.
		/// </summary>
		private string _toptitleurl = "listview.aspx";
		/// <summary>
		/// Used both as the query-string parameter name and as the name of the row column that
		/// supplies its value. For example, "newsid" with a row value of 15 gives
		/// "listview.aspx?newsid=15".
		/// </summary>
		private string _toptitleurlquerystring = "newsid";
		/// <summary>
		/// Whether the Content and Pic layouts add excerpt text and detail links; the news builder
		/// never reads it.
		/// </summary>
		private bool _topcontentshowbool = false;
		/// <summary>
		/// Length limit passed to GetWordTrueLength together with the content text after
		/// Remove_P_Tag.
		/// </summary>
		private int _topcontentlenth = 200;

		//控件显示样式变量定义
		private string _topcssclass = "tdborder_wrop";
		/// <summary>
		/// Parsed with ColorTranslator.FromHtml as the outer table background in all three
		/// builders.
		/// </summary>
		private string _topbackgroundcolor = "";
		/// <summary>
		/// Background of title cells in the Content and Pic layouts; the news layouts never use it.
		/// </summary>
		private string _tdbackgroundcolor = "#3399cc";

		/// <summary>
		/// One StringClass instance shared by all builders for truncation and paragraph-tag
		/// removal.
		/// </summary>
		private StringClass tempstringclass = new StringClass();


		//公开属性定义


		///<summary>
		/// 设置所要显示文章的类型
		///</summary>
		[Category("类型设置"), Browsable(true), DefaultValue("TopType.News"), Description("显示内容的类型，并根据所选择的类型，在控件初始化时，设置检索数据库命令")]
		public TopType SetShowTopType
		{
			get
			{
				return _showtoptype;
			}
			set
			{
				_showtoptype = value;
			}
		}

		///<summary>
		/// 设置文章列表显示的样式，默认为单列排列，不在列表中的样式为默认样式
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("NewsStyle.默认排列"), Description("显示内容的排列方式，你可以选择所显示的内容是单列排列、单行排列，还是双列排列，和SetPicStyle图片样式、SetContentStyle显示内容的SetContentStyle无关！如果选择了SetShowTopType中的属性为Content或Pic，则只会按这两种方式的特有设置进行！")]
		public NewsStyle SetShowNewsType
		{
			get
			{
				return _shownewstype;
			}
			set
			{
				_shownewstype = value;
			}
		}

		///<summary>
		/// 设置文章图片显示的样式，默认为无样式，不在列表中的样式为默认样式
		///</summary>
		[Category("类型--Pic设置"), Browsable(true), DefaultValue("TopStyle.None"), Description("图片显示的样式，纵向还是横向，如果选择此，将与SetShowNewsType排列方式无关！它的排列方式只有纵向和横向！")]
		public TopStyle SetPicStyle
		{
			get
			{
				return _showpicstyle;
			}
			set
			{
				// Any value whose integer form is outside 0 to 2 is stored as None instead. An
				// out-of-range cast such as (TopStyle)5 therefore ends up drawn like the vertical
				// layout.
				if (Convert.ToInt32(value) > 2 || Convert.ToInt32(value) < 0)
				{
					_showpicstyle = TopStyle.None;
					return;
				}
				_showpicstyle = value;
			}

		}

		///<summary>
		/// 设置文章内容显示的样式，默认为无样式，不在列表中的样式为默认样式
		///</summary>
		[Category("类型--Content设置"), Browsable(true), DefaultValue("TopStyle.None"), Description("带文章内容显示的样式，纵向还是横向，如果选择此，将与SetShowNewsType排列方式无关！它的排列方式只有纵向和横向！")]
		public TopStyle SetContentStyle
		{
			get
			{
				return _showcontentstyle;
			}
			set
			{
				// Same range guard as SetPicStyle: values whose integer form is outside 0 to 2
				// become None.
				if (Convert.ToInt32(value) > 2 || Convert.ToInt32(value) < 0)
				{
					_showcontentstyle = TopStyle.None;
					return;
				}
				_showcontentstyle = value;
			}

		}

		///<summary>
		/// 设置显示文章的数量
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("8"), Description("显示文章数量")]
		public int SetTopNum
		{
			get
			{
				return _showtopnumber;
			}
			set
			{
				// Zero or negative counts are replaced with the default 8, not with 1; for
				// example, -3 stores 8.
				if (value < 1)
				{
					_showtopnumber = 8;
					return;
				}
				_showtopnumber = value;
			}
		}

		///<summary>
		/// 设置显示的大类标示名称,默认值为空
		///<para>该属性用于自设置栏目,可以在此设置子栏目，如typeid=2</para>
		///</summary>
		[Category("检索类别"), Browsable(true), DefaultValue(""), Description("设置所需要显示的栏目，可以是大类，也可以是二级类，如typeid=2。当URL中包含了id=、typeid=或nclassid=的时候，可以不设置，控件会自动识别")]
		public string SetTopTypeName
		{
			get
			{
				return _toptypename;
			}
			set
			{
				// Stored as given. The builders add the leading " and " themselves, so the value
				// is a bare condition such as typeid=2.
				_toptypename = value;
			}
		}

		///<summary>
		/// 设置显示文章标题的字节长度,默认值为28，注：一个汉字为2字节长
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("28"), Description("设置标题的字节长，注：一个汉字为2字节长")]
		public int SetTopWordLenth
		{
			get
			{
				return _topwordlenth;
			}
			set
			{
				// Values below 6 are raised to 6, so a setting of 2 stores 6.
				if (value < 6)
				{
					_topwordlenth = 6;
					return;
				}
				_topwordlenth = value;
			}
		}

		///<summary>
		/// 设置标题前面的标示图片,默认值为红色小矩形
		///<para>标示图片必须使用HTML语言，默认值为：</para>
		///<para>SetTopIamgeMark="<FONT color="red" face="Webdings">q</FONT>"</para>
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("<FONT color=red face=Webdings>q</FONT>"), Description("文章标题前的图形设置，注意，此处需使用HTML语句，如默认值！")]
		public string SetTopImageMark
		{
			get
			{
				return _topimagemark;
			}
			set
			{
				// Stored without checks and later written straight into the page as markup through
				// a Label.
				_topimagemark = value;
			}
		}

		///<summary>
		/// 设置文章标题的链接地址，默认为listview.aspx
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("listview.aspx"), Description("文章标题的链接地址，如默认值！")]
		public string SetTopTitleUrl
		{
			get
			{
				return _toptitleurl;
			}
			set
			{
				_toptitleurl = value;
			}
		}

		///<summary>
		/// 设置文章链接的后缀名，默认为newsid
		///<para>SetTopTitleUrlQueryString，需要使用数据库中的相应字段</para>
		///</summary>
		[Category("标题设置"), Browsable(true), DefaultValue("newsid"), Description("文章链接地址的后缀参数，需要使用数据库中的相应字段，如默认值！")]
		public string SetTopTitleUrlQueryString
		{
			get
			{
				return _toptitleurlquerystring;
			}
			set
			{
				// Every builder uses this value as a column name, so it must match a column in the
				// returned rows; DataRow throws for an unknown column name.
				_toptitleurlquerystring = value;
			}
		}

		///<summary>
		/// 是否显示文章内容，只对非文章标题列表有效
		///</summary>
		[Category("类型--Content/Pic设置"), Browsable(true), DefaultValue("false"), Description("是否显示具体的文章内容，选择显示内容时必须选择SetShowTopType中的属性为Content或Pic，否则无效！")]
		public bool SetTopContentShowBool
		{
			get
			{
				return _topcontentshowbool;
			}
			set
			{
				_topcontentshowbool = value;
			}
		}

		///<summary>
		/// 设置显示文章内容的字节长度,默认值为200，注：一个汉字为2字节长
		///</summary>
		[Category("类型--Content/Pic设置"), Browsable(true), DefaultValue("200"), Description("设置显示文章内容的字节长，注：一个汉字为2字节长")]
		public int SetTopContentLenth
		{
			get
			{
				return _topcontentlenth;
			}
			set
			{
				// Same floor of 6 as the title length, so 0 stores 6.
				if (value < 6)
				{
					_topcontentlenth = 6;
					return;
				}
				_topcontentlenth = value;
			}
		}

		///<summary>
		/// 设置文章列表显示的类名，默认=tdborder_wrop
		///</summary>
		[Category("控件样式"), Browsable(true), DefaultValue("tdborder_wrop"), Description("控件样式格式，请在样式表中自己定义！")]
		public string SetTopCssClass
		{
			get
			{
				return _topcssclass;
			}
			set
			{
				_topcssclass = value;
			}
		}

		///<summary>
		/// 设置控件的背景颜色，默认为空
		///</summary>
		[Category("控件样式"), Browsable(true), DefaultValue(""), Description("控件背景颜色，使用16进制WEB页面颜色集，样式如下：#FFFFFF")]
		public string SetTopBackGroundColor
		{
			get
			{
				return _topbackgroundcolor;
			}
			set
			{
				_topbackgroundcolor = value;
			}
		}

		///<summary>
		/// 设置标记TD的背景颜色，默认＝＃3399CC
		///</summary>
		[Category("控件样式"), Browsable(true), DefaultValue(""), Description("控件中TD背景颜色，使用16进制WEB页面颜色集，样式如下：#FFFFFF")]
		public string SetTDBackGroundColor
		{
			get
			{
				return _tdbackgroundcolor;
			}
			set
			{
				_tdbackgroundcolor = value;
			}
		}



		/// <summary>
		/// Rebuilds the whole child tree from the current field values. ASP.NET calls it when the
		/// children are needed, and RenderAtDesignTime calls it directly.
		/// </summary>
		protected override void CreateChildControls()
		{
			// Clearing first stops a repeated call from stacking a second table beside the first.
			Controls.Clear();

			// Content and Pic pass their own style plus the content flag; any other TopType falls
			// through to the news builder.
			switch (_showtoptype)
			{
				case TopType.Content:
				{ 
					Controls.Add(AddControlContentVertical(_showcontentstyle,_topcontentshowbool));break;
				}
				case TopType.Pic:
				{ 
					Controls.Add(AddControlPic(_showpicstyle,_topcontentshowbool));break;
				}
				default:
				{
					Controls.Add(AddControlNews(_shownewstype));break;
				}
			}
		}



		//内容样式设置 TopStyle.vertical纵向、横向,_showbool 是否显示内容
		private Control AddControlContentVertical(TopStyle _contentstyle,bool _showbool)
		{
			//实例化
			Table _Tablelist = new Table();
			// Each build creates its own data-access object; nothing is kept between builds.
			ArticleClassBase _ArticleBase = new ArticleClassBase();

			_Tablelist.CellPadding=1;
			_Tablelist.CellSpacing=2;
			_Tablelist.BorderWidth = 1;
			_Tablelist.BackColor = ColorTranslator.FromHtml(_topbackgroundcolor);
			_Tablelist.Width = Unit.Percentage(100);
			_Tablelist.Attributes.Add("align","center");
			_Tablelist.CssClass = _topcssclass;//表格样式

			DataTable TopDataTable = new DataTable(); 
			//设置检索语句
			string _topfilter = _toptypename;
			// An empty setting means no filter; otherwise "typeid=2" becomes " and typeid=2".
			if (_toptypename != "")
				_topfilter = " and " + _toptypename;	

			// Always asks for Content rows, whatever _showtoptype holds, then reads them from
			// TopDataTable. The code below expects the title and content columns and the
			// query-string column to be present.
			_ArticleBase.Article_TopSelect(TopType.Content,_showtopnumber,TopDataTable,_topfilter);


			TableRow tabRowTemp;
			TableCell tabCellTemp;

			//竖立排列
			if (_contentstyle == TopStyle.Vertical || _contentstyle == TopStyle.None)
			{
				// Vertical layout: each article gets a title row. When _showbool is set it also
				// gets an excerpt row and a right-aligned detail-link row, so five articles make
				// fifteen rows.
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					//标题图标
					tabRowTemp = new TableRow();
					tabCellTemp=new TableCell();
					tabCellTemp.Attributes.Add("align","left");
					tabCellTemp.BackColor = ColorTranslator.FromHtml(_tdbackgroundcolor);
					tabCellTemp.Height = Unit.Pixel(22);

					HtmlAnchor _tophyper = new HtmlAnchor();
					_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
					_tophyper.Target = "_blank";
					_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
					// The detail link further down is rebuilt from the same two fields and column,
					// so both links for an article point to the same address.
					_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

					Label _imagelabel = new Label();
					_imagelabel.Text = _topimagemark;

					//加入列
					tabCellTemp.Controls.Add(_imagelabel);
					tabCellTemp.Controls.Add(_tophyper);
					tabRowTemp.Controls.Add(tabCellTemp);
					_Tablelist.Controls.Add(tabRowTemp);

					if (_showbool)
					{
						//文章内容
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("valign","top");
						Label _contentlabel = new Label();
						// Paragraph tags are removed before the length limit is applied, so the
						// limit counts the stripped text.
						_contentlabel.Text = tempstringclass.GetWordTrueLength(tempstringclass.Remove_P_Tag(TopDataTable.Rows[i]["content"].ToString()),_topcontentlenth);
						tabCellTemp.Controls.Add(_contentlabel);
						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);

						//详细新闻链接
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","right");
						tabCellTemp.Height = Unit.Pixel(22);
						Label _readdetailabel = new Label();
						// Built as a raw HTML string with an unquoted href and target, unlike the
						// title, which uses an HtmlAnchor.
						_readdetailabel.Text = "  <a href =" + _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString() + " target=_blank><Font color=DarkBlue>『详细内容』</Font></a>";
						tabCellTemp.Controls.Add(_readdetailabel);
						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);
					}
				}

			}
			//横排排列
			else
			{

				//标题
				tabRowTemp = new TableRow();

				// Horizontal layout: all titles share one row, with one cell per article.
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					tabCellTemp=new TableCell();
					tabCellTemp.Attributes.Add("align","center");
					tabCellTemp.BackColor = ColorTranslator.FromHtml(_tdbackgroundcolor);
					tabCellTemp.Height = Unit.Pixel(26);
					// Each cell gets an equal share of the width, so 4 articles give 25% each. The
					// division runs only inside the loop, so an empty result never divides by
					// zero.
					tabCellTemp.Width = Unit.Percentage(100.0 / TopDataTable.Rows.Count); 

					HtmlAnchor _tophyper = new HtmlAnchor();
					_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
					_tophyper.Target = "_blank";
					_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
					_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();
						
					Label _imagelabel = new Label();
					_imagelabel.Text = _topimagemark;

					//加入列
					tabCellTemp.Controls.Add(_imagelabel);
					tabCellTemp.Controls.Add(_tophyper);
					tabRowTemp.Controls.Add(tabCellTemp);
				}
				// The title row is added even when no rows came back, which leaves an empty row in
				// the table.
				_Tablelist.Controls.Add(tabRowTemp);

				//文章内容
				if (_showbool)
				{
					// Excerpts go into a second row whose cells line up with the title cells by
					// index.
					tabRowTemp = new TableRow();
										
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("valign","top");
						Label _contentlabel = new Label();
						_contentlabel.Text = tempstringclass.GetWordTrueLength(tempstringclass.Remove_P_Tag(TopDataTable.Rows[i]["content"].ToString()),_topcontentlenth);	
						tabCellTemp.Controls.Add(_contentlabel);
						tabRowTemp.Controls.Add(tabCellTemp);

					}
					_Tablelist.Controls.Add(tabRowTemp);
				}

				//详细内容
				if (_showbool)
				{
					// Detail links go into a third row, again one cell per article. It tests the
					// same flag as the excerpt row, so the two rows appear together or not at all.
					tabRowTemp = new TableRow();
					
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","right");
						Label _readdetailabel = new Label();
						_readdetailabel.Text = "  <a href =" + _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString() + " target=_blank><Font color=DarkBlue>『详细内容』</Font></a>";
						tabCellTemp.Controls.Add(_readdetailabel);
						tabRowTemp.Controls.Add(tabCellTemp);

					}
					_Tablelist.Controls.Add(tabRowTemp);
				}

					
				
			}

			// Only the DataTable is disposed here; the built Table is returned for
			// CreateChildControls to add.
			TopDataTable.Dispose();
			return _Tablelist;
		}
		//PIC样式设置 TopStyle.vertical纵向、横向,_showcontentbool 是否显示详细内容
		private Control AddControlPic(TopStyle _picstyle,bool _showcontentbool)
		{
			//实例化
			Table _Tablelist = new Table();
			ArticleClassBase _ArticleBase = new ArticleClassBase();

			_Tablelist.CellPadding=1;
			_Tablelist.CellSpacing=1;
			_Tablelist.BorderWidth = 0;
			_Tablelist.BackColor = ColorTranslator.FromHtml(_topbackgroundcolor);

			_Tablelist.Width = Unit.Percentage(100);
			_Tablelist.Attributes.Add("align","center");

			DataTable TopDataTable = new DataTable(); 
			//设置检索语句
			string _topfilter = _toptypename;
			if (_toptypename != "")
				_topfilter = " and " + _toptypename;	

			// Always requests Pic rows. Beyond the title, content and query-string columns, these
			// rows also need a picurl column.
			_ArticleBase.Article_TopSelect(TopType.Pic,_showtopnumber,TopDataTable,_topfilter);


			TableRow tabRowTemp;
			TableCell tabCellTemp;

			//竖立排列
			if (_picstyle == TopStyle.Vertical || _picstyle == TopStyle.None)
			{
				// Vertical layout. With the flag on, each article gets a title row, then one cell
				// with a left-floated 160x120 image followed by the excerpt and an inline detail
				// link. With the flag off, each article gets a centred image row and then a
				// centred title row.
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					if (_showcontentbool)
					{
						//文章标题
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.BackColor = ColorTranslator.FromHtml(_tdbackgroundcolor);
						tabCellTemp.Attributes.Add("align","left");
						tabCellTemp.Height = Unit.Pixel(24);
						HtmlAnchor _tophyper = new HtmlAnchor();
						_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyper.Target = "_blank";
						_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

						//标题图标
						Label _imagelabel = new Label();
						_imagelabel.Text = _topimagemark;


						//加入列
						tabCellTemp.Controls.Add(_imagelabel);
						tabCellTemp.Controls.Add(_tophyper);
						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);

						//图片
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","left");
						tabCellTemp.Attributes.Add("valign","top");
						tabCellTemp.CssClass = _topcssclass;//表格样式
						// The full type name is needed because System.Drawing is also imported and
						// defines its own Image type.
						System.Web.UI.WebControls.Image _picimage = new System.Web.UI.WebControls.Image();
						_picimage.ImageAlign = ImageAlign.Left;
						_picimage.ImageUrl = TopDataTable.Rows[i]["picurl"].ToString ();
						_picimage.BorderWidth = 1;
						_picimage.BorderColor = Color.Black;
						_picimage.Width = Unit.Pixel(160);
						_picimage.Height = Unit.Pixel(120);
						_picimage.ToolTip = TopDataTable.Rows[i]["title"].ToString();
						tabCellTemp.Controls.Add(_picimage);

						//图片内容
						Label _Labeltemp = new Label();
						_Labeltemp.Text = tempstringclass.GetWordTrueLength(tempstringclass.Remove_P_Tag(TopDataTable.Rows[i]["content"].ToString()),_topcontentlenth);
						// The detail link is appended to the same label as the excerpt, so both
						// flow beside the floated image in one cell.
						_Labeltemp.Text += "  <a href =" + _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString() + " target=_blank><Font color=DarkBlue>『详细内容』</Font></a>";
						tabCellTemp.Controls.Add(_Labeltemp);

						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);

					}
					else
					{
						//图片
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","center");
						System.Web.UI.WebControls.Image _picimage = new System.Web.UI.WebControls.Image();
						_picimage.ImageAlign = ImageAlign.AbsMiddle;
						_picimage.ImageUrl = TopDataTable.Rows[i]["picurl"].ToString ();
						_picimage.BorderWidth = 1;
						_picimage.BorderColor = Color.Black;
						_picimage.Width = Unit.Pixel(160);
						_picimage.Height = Unit.Pixel(120);
						_picimage.ToolTip = TopDataTable.Rows[i]["title"].ToString();
						tabCellTemp.Controls.Add(_picimage);

						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);

						//标题
						tabRowTemp = new TableRow();
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","center");
						tabCellTemp.Height = Unit.Pixel(22);

						HtmlAnchor _tophyper = new HtmlAnchor();
						_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyper.Target = "_blank";
						_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

						Label _imagelabel = new Label();
						_imagelabel.Text = _topimagemark;

						//加入列
						tabCellTemp.Controls.Add(_imagelabel);
						tabCellTemp.Controls.Add(_tophyper);
						tabRowTemp.Controls.Add(tabCellTemp);
						_Tablelist.Controls.Add(tabRowTemp);

					}

				}
			}
			//横排排列
			else
			{

				//文章标题
				if (_showcontentbool)
				{
					// Horizontal layout with the flag on: the first row holds one title cell per
					// article.
					tabRowTemp = new TableRow();
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","left");
						tabCellTemp.BackColor = ColorTranslator.FromHtml(_tdbackgroundcolor);
						tabCellTemp.Height = Unit.Pixel(24);

						HtmlAnchor _tophyper = new HtmlAnchor();
						_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyper.Target = "_blank";
						_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

						//标题图标
						Label _imagelabel = new Label();
						_imagelabel.Text = _topimagemark;

						//加入列
						tabCellTemp.Controls.Add(_imagelabel);
						tabCellTemp.Controls.Add(_tophyper);
						tabRowTemp.Controls.Add(tabCellTemp);
					}
					_Tablelist.Controls.Add(tabRowTemp);
				}
				else
				{
					//文章图片
					tabRowTemp = new TableRow();
					// With the flag off, the first row holds only the images, one centred cell per
					// article.
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","center");
						System.Web.UI.WebControls.Image _picimage = new System.Web.UI.WebControls.Image();
						_picimage.ImageAlign = ImageAlign.AbsMiddle;
						_picimage.ImageUrl = TopDataTable.Rows[i]["picurl"].ToString ();
						_picimage.ToolTip = TopDataTable.Rows[i]["title"].ToString();
						_picimage.BorderWidth = 1;
						_picimage.BorderColor = Color.Black;
						_picimage.Width = Unit.Pixel(160);
						_picimage.Height = Unit.Pixel(120);
						tabCellTemp.Controls.Add(_picimage);
						tabRowTemp.Controls.Add(tabCellTemp);

					}
					_Tablelist.Controls.Add(tabRowTemp);

				}

				//图片
				if (_topcontentshowbool)
				{
					// Reads the field directly; CreateChildControls passes that same field as
					// _showcontentbool, so this branch agrees with the one above. The second row
					// then holds image, excerpt and link cells, or, with the flag off, the centred
					// titles under the image row.
					tabRowTemp = new TableRow();
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","left");
						tabCellTemp.Attributes.Add("valign","top");
						tabCellTemp.CssClass = _topcssclass;//表格样式
						System.Web.UI.WebControls.Image _picimage = new System.Web.UI.WebControls.Image();
						_picimage.ImageAlign = ImageAlign.Left;
						_picimage.ImageUrl = TopDataTable.Rows[i]["picurl"].ToString ();
						_picimage.ToolTip = TopDataTable.Rows[i]["title"].ToString();
						_picimage.BorderWidth = 1;
						_picimage.BorderColor = Color.Black;
						_picimage.Width = Unit.Pixel(160);
						_picimage.Height = Unit.Pixel(120);
						tabCellTemp.Controls.Add(_picimage);

						tabRowTemp.Controls.Add(tabCellTemp);

						//图片内容
						Label _Labeltemp = new Label();
						_Labeltemp.Text = tempstringclass.GetWordTrueLength(tempstringclass.Remove_P_Tag(TopDataTable.Rows[i]["content"].ToString()),_topcontentlenth);
						_Labeltemp.Text += "  <a href =" + _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString() + " target=_blank><Font color=DarkBlue>『详细内容』</Font></a>";
						tabCellTemp.Controls.Add(_Labeltemp);

						tabRowTemp.Controls.Add(tabCellTemp);

					}
					_Tablelist.Controls.Add(tabRowTemp);

				}
				else
				{
					//标题
					tabRowTemp = new TableRow();
					for (int i=0;i<TopDataTable.Rows.Count;i++)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Attributes.Add("align","center");
						tabCellTemp.Height = Unit.Pixel(26);

						HtmlAnchor _tophyper = new HtmlAnchor();
						_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyper.Target = "_blank";
						_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();
						
						Label _imagelabel = new Label();
						_imagelabel.Text = _topimagemark;

						//加入列
						tabCellTemp.Controls.Add(_imagelabel);
						tabCellTemp.Controls.Add(_tophyper);
						tabRowTemp.Controls.Add(tabCellTemp);
						
					}
					_Tablelist.Controls.Add(tabRowTemp);

				}
				
			}
			TopDataTable.Dispose();
			return _Tablelist;
		}
		//NEWS样式设置 单列、双列、单行排列
		private Control AddControlNews(NewsStyle _newstype)
		{
			//实例化
			Table _Tablelist = new Table();
			ArticleClassBase _ArticleBase = new ArticleClassBase();

			_Tablelist.CellPadding=0;
			_Tablelist.CellSpacing=0;
			_Tablelist.BorderWidth = Unit.Pixel(0);
			_Tablelist.BackColor = ColorTranslator.FromHtml(_topbackgroundcolor);
			_Tablelist.Width = Unit.Percentage(100);
			_Tablelist.Attributes.Add("align","center");

			DataTable TopDataTable = new DataTable(); 
			//设置检索语句
			string _topfilter = _toptypename;
			if (_toptypename != "")
				_topfilter = " and " + _toptypename;	

			// Passes _showtoptype itself, which on this path is neither Content nor Pic.
			_ArticleBase.Article_TopSelect(_showtoptype,_showtopnumber,TopDataTable,_topfilter);


			TableRow tabRowTemp;
			TableCell tabCellTemp;

			//单列排列
			if (_newstype == NewsStyle.单列排列||_newstype==NewsStyle.默认排列)
			{
				// One article per row, used for both 单列排列 and 默认排列.
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					tabRowTemp = new TableRow();
					tabCellTemp=new TableCell();
					tabCellTemp.Height = Unit.Pixel(20);

					HtmlAnchor _tophyper = new HtmlAnchor();
					_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
					_tophyper.Target = "_blank";
					_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
					_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();
						
					Label _imagelabel = new Label();
					_imagelabel.Text = _topimagemark;

					//加入列
					tabCellTemp.Controls.Add(_imagelabel);
					tabCellTemp.Controls.Add(_tophyper);
					tabRowTemp.Controls.Add(tabCellTemp);
					_Tablelist.Controls.Add(tabRowTemp);
				}
			}
			else if (_newstype == NewsStyle.双列排列)
			{

				// Two articles per row: each pass handles an even index on the left and the next
				// odd index on the right.
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					tabRowTemp = new TableRow();
					// i is even at the top of every pass, since it starts at 0 and moves on by two
					// (the i++ below plus the loop's own), so this test always holds.
					if (i % 2 == 0)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Height = Unit.Pixel(20);

						HtmlAnchor _tophyperleft = new HtmlAnchor();
						_tophyperleft.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyperleft.Target = "_blank";
						_tophyperleft.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyperleft.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();
						
						Label _imagelabelleft = new Label();
						_imagelabelleft.Text = _topimagemark;

						//加入列
						tabCellTemp.Controls.Add(_imagelabelleft);
						tabCellTemp.Controls.Add(_tophyperleft);
						tabRowTemp.Controls.Add(tabCellTemp);
					}
					// Moves to the right-hand article. With 5 articles the rows hold 0 and 1, then
					// 2 and 3, then 4 alone, because index 5 fails the bound check.
					i++;
					if (i< TopDataTable.Rows.Count &&  i % 2 == 1)
					{
						tabCellTemp=new TableCell();
						tabCellTemp.Height = Unit.Pixel(20);

						HtmlAnchor _tophyperright = new HtmlAnchor();
						_tophyperright.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
						_tophyperright.Target = "_blank";
						_tophyperright.Title = TopDataTable.Rows[i]["title"].ToString();
						_tophyperright.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

						Label _imagelabelright = new Label();
						_imagelabelright.Text = _topimagemark;

						//加入列
						tabCellTemp.Controls.Add(_imagelabelright);
						tabCellTemp.Controls.Add(_tophyperright);
						tabRowTemp.Controls.Add(tabCellTemp);
					}
					// The row is added even when only the left cell was filled.
					_Tablelist.Controls.Add(tabRowTemp);

				}

			}
			else if (_newstype == NewsStyle.单行排列) 
			{
				// All articles go in a single row, one cell each, with no cell width set.
				tabRowTemp = new TableRow();
				for (int i=0;i<TopDataTable.Rows.Count;i++)
				{
					tabCellTemp=new TableCell();					
					tabCellTemp.Height = Unit.Pixel(18);
					
					HtmlAnchor _tophyper = new HtmlAnchor();
					_tophyper.InnerText = tempstringclass.GetWordTrueLength(TopDataTable.Rows[i]["title"].ToString(),_topwordlenth);
					_tophyper.Target = "_blank";
					_tophyper.Title = TopDataTable.Rows[i]["title"].ToString();
					_tophyper.HRef = _toptitleurl + "?" + _toptitleurlquerystring + "=" + TopDataTable.Rows[i][_toptitleurlquerystring].ToString();

					Label _imagelabel = new Label();
					_imagelabel.Text = _topimagemark;

					//加入列
					tabCellTemp.Controls.Add(_imagelabel);
					tabCellTemp.Controls.Add(_tophyper);
					tabRowTemp.Controls.Add(tabCellTemp);
				}
				_Tablelist.Controls.Add(tabRowTemp);

			}
			
			// A NewsStyle value that matches none of the branches above leaves the table with no
			// rows, and it is returned empty.
			TopDataTable.Dispose();
			return _Tablelist;
		}


		///<summary>
		/// 控件预览函数
		///</summary>
		public void RenderAtDesignTime()
		{
			// Builds the children directly so a designer can show the table. Because
			// CreateChildControls clears first, calling this more than once still leaves a single
			// table.
			CreateChildControls();
		}

	}
}
