/*
 * Renders a paged title list. A DataGrid subclass builds its columns from a PadingPageInfo: a
 * leading icon column, then either bound columns or hyperlink template columns. It also appends a
 * custom pager table to its parent, holding four link buttons, a status label and a page dropdown.
 * The current page index lives in Session["CurrentPageIndex"] and is copied into CurrentPageIndex
 * in OnInit on postbacks. Pager handlers change the index while postback events run. OnPreRender
 * then binds, fills the dropdown, sets which buttons are enabled and writes the status text.
 * Callers must set SetPadingPageInfo before child controls are built, and DataSource and
 * SetPadingTotalRecords before rendering.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;


namespace melranor.article.Components
{
	/// <summary>
	/// DataGridItemTemplate根据传来的参数在呈现不同的模板列
	/// </summary>
	internal class DataGridItemTemplate : ITemplate
	{
		/// <summary>
		/// Fixed at construction; InstantiateIn switches on this value, not on the type of the row
		/// being created.
		/// </summary>
		ListItemType templateType;
		/// <summary>
		/// For a header this is the caption; for an item it is the data field whose value becomes
		/// the link text.
		/// </summary>
		string columnName;
		/// <summary>
		/// Base page of the link; the query string is appended to it in
		/// TemplateControl_DataBinding.
		/// </summary>
		string purlstring;
		/// <summary>
		/// A '|'-separated list of data field names, each added to the link as a query parameter.
		/// </summary>
		string urlexpress;

		public DataGridItemTemplate(ListItemType type, string colname,string _tempurlstring,string _urlexpress)
		{
			templateType = type;
			columnName = colname;
			purlstring=_tempurlstring;
			urlexpress=_urlexpress;
		}
		public void InstantiateIn(System.Web.UI.Control container)
		{
			Literal lc;
			switch (templateType)
			{
				case ListItemType.Header:					
					lc = new Literal();
					lc.Text = columnName;
					container.Controls.Add(lc);
					break;
				case ListItemType.Item:
					HyperLink hLinkTocArticle;					
					hLinkTocArticle = new HyperLink();
					// The link is filled in on DataBinding because the row's DataItem is only
					// available once the grid binds that row.
					hLinkTocArticle.DataBinding+=new EventHandler(TemplateControl_DataBinding);
					container.Controls.Add(hLinkTocArticle);
					break;
				case ListItemType.AlternatingItem:
					// Adds nothing, so a template constructed with this type leaves the cell
					// empty.
					break;
				case ListItemType.EditItem:
					lc = new Literal();
					lc.Text = columnName;
					container.Controls.Add(lc);
					break;
				case ListItemType.Footer:
					lc = new Literal();
					lc.Text = columnName;
					container.Controls.Add(lc);
					break;
				default:
					break;
			}
		}

		private void TemplateControl_DataBinding(Object sender,EventArgs  e)
		{	
			twotipclass.StringClass tempStringClass=new melranor.article.twotipclass.StringClass();
			
			HyperLink hLinkTocArticle;
			DataGridItem ic;
			
			hLinkTocArticle =(HyperLink) sender;			
			// The hyperlink's naming container is the DataGridItem row, whose DataItem holds the
			// record being bound.
			ic = (DataGridItem)hLinkTocArticle.NamingContainer;
			
			hLinkTocArticle.Target="_blank";
			// The field value, passed through GetWordTrueLength with 28, is appended; the link is
			// created new for each row, so its text starts empty.
			hLinkTocArticle.Text+=tempStringClass.GetWordTrueLength(((string) DataBinder.Eval(ic.DataItem,columnName)),(28));

			string[] Urlarray=null;
			string tempstring=urlexpress;
			// Empty segments from leading, trailing or doubled '|' are skipped by the check below.
			Urlarray=tempstring.Split('|');			
			string turlString;						
			turlString=purlstring+"?";
		
			for(int i=0;i<Urlarray.Length;i++)
			{
				if(Urlarray[i]!=null&&Urlarray[i]!="")
				{
					// With purlstring "show.aspx" and urlexpress "id|cat", a row with id 5 and cat
					// 2 yields "show.aspx?id=5&cat=2&"; every parameter, including the last, ends
					// with '&'.
					turlString=""+turlString+""+Urlarray[i]+"="+DataBinder.Eval(ic.DataItem,Urlarray[i])+"&";
				}
			}
					
			hLinkTocArticle.NavigateUrl=turlString;
		}		
	}

	/// <summary>
	/// 自定义网格控件，显示分页标题列表的控件
	/// </summary>
	[ToolboxData("<{0}:DataGridPading runat=server></{0}:DataGridPading>")]
	public sealed class DataGridPading:DataGrid
	{
		private string _articleimageurl="images/bullet.gif";   //显示文章标题时所显示的小图片地址
		private int _articlewordlenth=38;                      //标题的字节长度
		private int _articlepagesize=20;                      //每页上所显示的行数
		/// <summary>
		/// Set by the caller through SetPadingTotalRecords; it feeds the status text and decides
		/// whether all pager buttons are disabled.
		/// </summary>
		private int _articletotalrecords=0;                   //为SQL数据库在小批量数据中需要统计出总记录数

		/// <summary>
		/// Source of the column layout; BulidDataGrid dereferences it, so it must be set before
		/// child controls are created.
		/// </summary>
		private PadingPageInfo _articlepageinfo;  //保存最后需要分页处理的数据记录
		
		
		//自定义分页按钮的初始化
		private LinkButton buttonfirst=null,buttonnext=null,buttonprev=null,buttonlast=null;
		/// <summary>
		/// These pager controls are created in RenderFooterTemplate when child controls are built,
		/// then updated during OnPreRender.
		/// </summary>
		private DropDownList turnpage=null;
		private Label currentPage=null;

		#region 公共属性[设计时使用][视觉属性]

		/// <summary>
		/// 设置文章标题前的小图片地址
		/// </summary>
		[Category("分页设置"),
		Browsable(true),
		DefaultValue("images/bullet.gif"),
		DescriptionAttribute("每条文章标题前的小图标，给出相对地址！")]
		public string SetPadingArticleImgUrl{
			get{
				return _articleimageurl;
			}
			set{
				_articleimageurl=value;
			}
		}

		/// <summary>
		/// 这个属性为控件的数据源
		/// </summary>
		public PadingPageInfo SetPadingPageInfo{
			get {
				return _articlepageinfo;
			}
			set{
				_articlepageinfo=value;
			}
		}
		/// <summary>
		/// 设置文章标题列表时的标题2字节长度
		/// </summary>
		[Category("分页设置"),
		Browsable(true),
		DefaultValue("38"),
		DescriptionAttribute("设置标题的字节长，注：一个汉字为2字节长")]
		public int SetPadingWordLenth{
			get{
				return _articlewordlenth;
			}
			// Values below 6 are stored as 6; for example 3 becomes 6, while 40 stays 40.
			set{
				if(value<6)
				{
					_articlewordlenth=6;
				}
				else
				{
					_articlewordlenth=value;
				}
			}
		}

		/// <summary>
		/// 设置文章列表时的每一页显示的行数
		/// </summary>
		[Category("分页设置"),
		Browsable(true),
		DefaultValue("20"),
		DescriptionAttribute("设置分页后每页所显示的文章数！")]
		public int SetPadingPageSize{
			get{
				//如果设置的页面尺寸小于1，则页面尺寸设置为20
				if (_articlepagesize<1)
				{
					// Reading corrects the field in place, so once BulidDataGrid has read this
					// property, direct uses of _articlepagesize see 20 instead of 0 or a negative
					// value.
					_articlepagesize=20;
				}				
				return _articlepagesize;
			}
			set{
				_articlepagesize= value;
			}
		}

		[Browsable(false)]
		public int SetPadingTotalRecords{
			get{
				return _articletotalrecords;
			}
			set{
				_articletotalrecords= value;
			}
		}

		/// <summary>
		/// 用该属性返回数据网格控件在当前的页面索引
		/// </summary>
		[Bindable(false),
		Browsable(false)]
		public int GetPadingPageindex{
			get{
				// Session-scoped under a fixed key, so every grid of this type in one session
				// shares the index; a missing key gives 0 because Convert.ToInt32 maps null to 0.
				return Convert.ToInt32(System.Web.HttpContext.Current.Session["CurrentPageIndex"]);
			}
			set{
				System.Web.HttpContext.Current.Session["CurrentPageIndex"]=value;
				// Mirrors the value into DataGrid.CurrentPageIndex, so the next DataBind shows
				// that page.
				CurrentPageIndex=Convert.ToInt32(System.Web.HttpContext.Current.Session["CurrentPageIndex"]);
			}
		}
		/// <summary>
		/// 返回该网格的总页数
		/// </summary>
		[Bindable(false),
		Browsable(false)]
		public int GetPadingPageCount
		{
			get
			{				 
				// The DataGrid computes PageCount from the bound rows and PageSize, e.g. 45 rows
				// at 20 per page gives 3; the ViewState round trip returns that same value.
				ViewState["PageCount"]=PageCount;
				return Convert.ToInt32(ViewState["PageCount"]);
			}
		}
		/// <summary>
		/// 设置或返回数据源
		/// </summary>
		[Bindable(false),
		Browsable(false)]
		public override Object DataSource{
			get{
				return base.DataSource;
			}
			set{
				base.DataSource=value;
			}
		}
		#endregion

		/// <summary>
		/// 创建组合子类，该函数至关重要！
		/// </summary>
		protected override void CreateChildControls()
		{
			BulidDataGrid();
			// The pager table is appended at the end of the parent's controls, so Parent must not
			// be null; the buttons must exist before postback events are raised, or their Click
			// handlers will not run.
			Parent.Controls.Add(RenderFooterTemplate());
		}
		protected override void OnPreRender(EventArgs e)
		{
			// Binding here comes after postback events have moved the index, so the grid shows the
			// page a click selected; it also refreshes the PageCount that the next three calls
			// read.
			this.DataSource=this.DataSource;
			this.DataBind();
			DropdownlistSelect();
			DisplayPrevNext();
			TurnPageDisplay();
		}
		protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
			// View state is off and pages bind in Page_Load: a postback binds the page the user sees.
			if(Page.IsPostBack) CurrentPageIndex=GetPadingPageindex;
		}
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			ViewState["PageCount"]=PageCount;
		}
		/// <summary>
		/// 构造数据网格
		/// </summary>
		private void BulidDataGrid()
		{
			BorderWidth=Unit.Pixel(1);
			BorderWidth=1;
			Width=Unit.Percentage(100);
			BorderStyle=BorderStyle.Solid;			

			ShowHeader=true;//显示表头
			HeaderStyle.HorizontalAlign=HorizontalAlign.Center;
			HeaderStyle.Font.Bold=true;
			HeaderStyle.Height=Unit.Pixel(30);

			HorizontalAlign=HorizontalAlign.Center;
			DataKeyField=_articlepageinfo.PadingDataKeyFiled;
			
			AutoGenerateColumns=false;
			AllowPaging=true;//设置允许分页
			// With view state off, rows are not restored on postback; OnPreRender rebinds on every
			// request.
			EnableViewState=false;	
			PageSize=SetPadingPageSize;//设置页面中的行数
			// The built-in pager is hidden; the table built by RenderFooterTemplate takes its
			// place.
			PagerStyle.Visible=false;
			
			HyperLinkColumn hyperlinkcolumn=new HyperLinkColumn();
			// The leading column shows only the icon image; no NavigateUrl is set on it here.
			hyperlinkcolumn.Text="<img src="+_articleimageurl+">";
			hyperlinkcolumn.ItemStyle.Width=Unit.Pixel(25);
			hyperlinkcolumn.ItemStyle.HorizontalAlign=HorizontalAlign.Center;
			Columns.Add(hyperlinkcolumn);
			if(_articlepageinfo.PadingColumnHeaderName.Length!=0)
			{
				// PadingColumnUrlName, PadingColumnWidth, PadingColumnItemFiled and
				// PadingColumnUrlExpress are read at the same index as the header name, so each
				// must have at least as many entries.
				for(int i=0;i<_articlepageinfo.PadingColumnHeaderName.Length;i++)
				{
					// A null or empty URL name gives a plain bound column; any other value gives a
					// link column built by DataGridItemTemplate.
					if(_articlepageinfo.PadingColumnUrlName[i]==""||_articlepageinfo.PadingColumnUrlName[i]==null)
					{
						BoundColumn boundcolumn=new BoundColumn();
						boundcolumn.ItemStyle.HorizontalAlign=HorizontalAlign.Center;
						if(_articlepageinfo.PadingColumnWidth[i]!=0||_articlepageinfo.PadingColumnWidth[i]>0)
						{
							// A width of 0 leaves the column width unset.
							boundcolumn.ItemStyle.Width=Unit.Pixel(_articlepageinfo.PadingColumnWidth[i]);
						}
						boundcolumn.HeaderText=_articlepageinfo.PadingColumnHeaderName[i];
						boundcolumn.DataField=_articlepageinfo.PadingColumnItemFiled[i];
						Columns.Add(boundcolumn);			
					}
					else
					{
						TemplateColumn templateColumn=new TemplateColumn();
						templateColumn.HeaderTemplate=new DataGridItemTemplate(ListItemType.Header,_articlepageinfo.PadingColumnHeaderName[i],"","");
						
						if(_articlepageinfo.PadingColumnWidth[i]!=0||_articlepageinfo.PadingColumnWidth[i]>0)
						{
							// For template columns the width goes on the header style rather than
							// the item style.
							templateColumn.HeaderStyle.Width=Unit.Pixel(_articlepageinfo.PadingColumnWidth[i]);
						}
						templateColumn.ItemTemplate=new DataGridItemTemplate(ListItemType.Item,_articlepageinfo.PadingColumnItemFiled[i],_articlepageinfo.PadingColumnUrlName[i],_articlepageinfo.PadingColumnUrlExpress[i]);
						Columns.Add(templateColumn);
					}
				}
			}
		}

		/// <summary>
		/// 构造数据网格的尾部模板，显示网格的分页功能
		/// </summary>
		/// <returns></returns>
		private Control RenderFooterTemplate()
		{
			Table tb=new Table();
			tb.Attributes.Add("align","center");			
			TableRow TR=new TableRow();
			TableCell TCell=new TableCell();
			TCell.Height=25;
			TCell.HorizontalAlign=HorizontalAlign.Center;
			
			Label lbl=new Label();
			lbl.Text="&nbsp;";
			
			// The buttons are added in the order first, next, previous, last, each preceded by a
			// non-breaking-space label.
			buttonfirst=new LinkButton();
			buttonfirst.Text="第一页";
			buttonfirst.Click+=new EventHandler(buttonfirst_Click);

			TCell.Controls.Add(lbl);
			TCell.Controls.Add(buttonfirst);
			lbl=new Label();
			lbl.Text="&nbsp;";

			buttonnext=new LinkButton();
			buttonnext.Text="下一页";
			buttonnext.Click+=new EventHandler(buttonnext_Click);

			TCell.Controls.Add(lbl);
			TCell.Controls.Add(buttonnext);

			lbl=new Label();
			lbl.Text="&nbsp;";

			buttonprev=new LinkButton();
			buttonprev.Text="上一页";
			buttonprev.Click+=new EventHandler(buttonprev_Click);

			TCell.Controls.Add(lbl);
			TCell.Controls.Add(buttonprev);


			lbl=new Label();
			lbl.Text="&nbsp;";

			buttonlast=new LinkButton();
			buttonlast.Text="最尾页";
			buttonlast.Click+=new EventHandler(buttonlast_Click);

			TCell.Controls.Add(lbl);
			TCell.Controls.Add(buttonlast);
						
			lbl=new Label();
			lbl.Text="&nbsp;&nbsp;&nbsp;&nbsp;";
			
			TCell.Controls.Add(lbl);
			
			// Its text is filled in by TurnPageDisplay during OnPreRender.
			currentPage=new Label();
			TCell.Controls.Add(currentPage);

			turnpage=new DropDownList();
			// Changing the selection posts back at once and raises change_page_list.
			turnpage.AutoPostBack=true;			
			turnpage.SelectedIndexChanged +=new EventHandler(change_page_list);

			TCell.Controls.Add(turnpage);
			
			TR.Controls.Add(TCell);
			tb.Controls.Add(TR);
			return tb;
		}

		/// <summary>
		/// 构造分页时网格底部的分页显示控件值
		/// </summary>
		private void TurnPageDisplay()
		{			
			// The index is shown 1-based; for example, 45 records, index 1, 3 pages and size 20
			// read as 45 articles, page 2 of 3, 20 per page, followed by the jump prompt.
			currentPage.Text="共"+_articletotalrecords+"篇文章"+"   页次：第"+(this.GetPadingPageindex+1)+"页"+"/共";
			currentPage.Text+=GetPadingPageCount+"页"+"  ";
			// Reads the field directly; it holds the corrected size once BulidDataGrid has read
			// SetPadingPageSize.
			currentPage.Text+=_articlepagesize +"篇/页"+"  "+"转到："; 
		}

		/// <summary>
		/// 为分页控件的转页列表创建项目，让下拉列表显示转页内容
		/// </summary>
		private void DropdownlistSelect()
		{
			if(!Page.IsPostBack)
			{
				// Items are added only on the first request, one per page and labelled 1 to
				// PageCount, and the session index starts at 0; on a postback no items are added
				// here.
				for(int i=1; i<=GetPadingPageCount; i++)
				{
					turnpage.Items.Add(i.ToString());
				}
				System.Web.HttpContext.Current.Session["CurrentPageIndex"]=0;	
			}
			else
			{
				// On postback the session value is resynced from CurrentPageIndex, which a pager
				// handler may have just changed.
				System.Web.HttpContext.Current.Session["CurrentPageIndex"]=CurrentPageIndex;
			}
			// Selects the entry for the current page; for example, index 2 selects the item "3".
			turnpage.SelectedIndex = GetPadingPageindex;
		}

		/// <summary>
		/// 信息分页列表中的页下拉列表处理SelectedIndexChanged事件
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void change_page_list(object  sender,EventArgs e)
		{
			// The item text is the 1-based page number, so "3" becomes index 2; this runs before
			// OnPreRender binds.
			GetPadingPageindex=Convert.ToInt32(((DropDownList)sender).SelectedItem.Text)-1;
		}
	
		/// <summary>
		/// 信息分页列表中的翻页按钮的高间显示设置
		/// </summary>
		private void DisplayPrevNext()
		{
			/*如果当前的也数既大于0，有小于总页数的话，那么就启动前后翻页按扭*/
			if(GetPadingPageindex>0 && GetPadingPageindex<(int)GetPadingPageCount-1)
			{
				// Reached only for a page strictly between the first and the last.
				buttonfirst.Enabled=true;
				buttonnext.Enabled=true;
				buttonprev.Enabled=true;
				buttonlast.Enabled=true;
			}
			else
			{
				/*如果总记录数小于等于每页所显示的记录数的话，那么就应该把所有的分页按钮都禁用*/
				if(_articletotalrecords<=_articlepagesize)
				{
					// Everything fits on one page, so all buttons are disabled; this test depends
					// on the caller having set SetPadingTotalRecords.
					buttonfirst.Enabled=false;
					buttonnext.Enabled=false;
					buttonprev.Enabled=false;
					buttonlast.Enabled=false;
				}
					/*如果当前索引为0的话，就说明位于首页，那么不需要显示首页和上一页按扭*/
				else if(GetPadingPageindex == 0)
				{
					// First page of several: only forward navigation is enabled.
					buttonfirst.Enabled =false;
					buttonnext.Enabled=true;
					buttonprev.Enabled=false;
					buttonlast.Enabled=true;
				}
					/*如果当前页等于总页面数的话，那么不需要显示下页和最后一页按扭*/
				else if(GetPadingPageindex == (int)GetPadingPageCount-1)
				{
					// Last page, e.g. index 2 of 3 pages: only backward navigation is enabled.
					buttonfirst.Enabled = true;
					buttonnext.Enabled=false;
					buttonprev.Enabled=true;
					buttonlast.Enabled=false;
				}
			}
		}

		/// <summary>
		/// 处理第一页事件
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonfirst_Click(object sender,EventArgs e)
		{
			// Setting the property also updates CurrentPageIndex; OnPreRender then binds that
			// page.
			GetPadingPageindex =0;						
		}
		private void buttonnext_Click(object  sender, EventArgs  e )
		{
			// Clamps at the last page; with 3 pages, index 2 stays at 2.
			if(GetPadingPageindex<(int)GetPadingPageCount-1)
			{
				GetPadingPageindex+=1;
			}
			else
			{
				GetPadingPageindex=(int)GetPadingPageCount-1;
			}
		}
		private void buttonprev_Click(object  sender, EventArgs  e )
		{
			// Clamps at page 0.
			if (GetPadingPageindex>0)
			{
				GetPadingPageindex-=1;
			}
			else
			{
				GetPadingPageindex=0;
			}
		}
		private void buttonlast_Click(object  sender, EventArgs  e )
		{
			// With 3 pages this sets index 2; it relies on PageCount reflecting the grid's current
			// binding.
			GetPadingPageindex = (int)GetPadingPageCount-1;
		}		
	}
}
