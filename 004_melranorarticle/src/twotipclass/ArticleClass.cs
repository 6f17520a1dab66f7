/*
 * Fills drop-down lists and paged grids from a DataView cached in the ASP.NET cache, or builds
 * that view through base-class helpers when it is absent. It also turns an ArticleAddInfo into an
 * INSERT or UPDATE statement and runs it, and shows a stored article while bumping its hit count.
 * The publish, inactivate, delete and admin-user operations hand their arguments to base-class
 * methods, in some cases after first removing the article's published HTML file.
 */
namespace melranor.article.twotipclass
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web.UI.WebControls;
	using System.Web;
	using System.Web.SessionState;
	using melranor.article.Components;
	using melranor.article.twotipclass;
	/// <summary>
	/// ArticleClass
	/// </summary>
	internal sealed class ArticleClass : ArticleClassBase,iArticleClass
	{
		#region iarticleDostaff Members

		/// <summary>
		/// The cache key is getway itself: a cached DataView under that key is bound directly,
		/// otherwise the base helper builds the source from getway. Both paths bind the "text" and
		/// "value" columns.
		/// </summary>
		public void Addarticle_Sort(DropDownList menunclass,string getway)
		{
			DataView result=(DataView)HttpContext.Current.Cache[getway];
			if(result==null)
			{
			menunclass.DataSource =  DropDownList_bind_Addarticle_Sort(getway);
			}
			else
			{
			menunclass.DataSource =  result;
			}
			menunclass.DataTextField = "text";
			menunclass.DataValueField = "value";
			menunclass.DataBind();
		}

		public void AdminMenu(DropDownList menunclass,string typeselectnclass,string typeselecttype)
		{
			menunclass.DataSource =  DropDownList_bind_Addarticle_Sort(typeselectnclass,typeselecttype);
			menunclass.DataTextField = "text";
			menunclass.DataValueField = "value";
			menunclass.DataBind();
		}

		/// <summary>
		/// Uses the fixed cache key "zhuanti". On a miss it queries the zhuanti table through
		/// DropDownList_bind with the arguments "0" and "无专题", mapping zhuantiid and zhuantiname,
		/// and passes true as the last argument.
		/// </summary>
		public void Addarticle_Zhuanti(DropDownList menunclass)
		{
			DataView result=(DataView)HttpContext.Current.Cache["zhuanti"];
			if(result==null)
			{
			string selectstring="select * from zhuanti";
			menunclass.DataSource =  DropDownList_bind(selectstring,"zhuanti","0","无专题","zhuantiid","zhuantiname",true);
			}
			else
			{
			menunclass.DataSource =  result;
			}
			menunclass.DataTextField = "text";
			menunclass.DataValueField = "value";
			menunclass.DataBind();
		}

		public ArticleListView GetArticle_View(int _newsid,bool _action)
		{
		    // If ArticleBool is false, content is not converted, hits are not updated, and a
		    // not-found notice is appended to whatever content came back.
		    ArticleListView articleshow=GetArticle_From_NewsId(_newsid,_action);			
			if(articleshow.ArticleBool)
			{
			articleshow.ArticleContent=_stringclass.SqlChangeString(articleshow.ArticleContent);
			// The article still displays when the hit update fails; only a warning block is
			// appended to its content.
			if(!F_updata_Article_Hits(_newsid))
			{
			articleshow.ArticleContent=articleshow.ArticleContent + "<blockquote>阅读次数更新不成功！</blockquote>";
			}
			}
			else
			{
			articleshow.ArticleContent=articleshow.ArticleContent + "<blockquote>不存在要浏览的文章，请检查！</blockquote>";
			}
			return articleshow;
		}

		/// <summary>
		/// Doubles each single quote so the value fits inside a single-quoted SQL literal: it's
		/// becomes it''s. Null stays null, and concatenation then writes it as an empty string.
		/// </summary>
		private static string SqlText(string _value)
		{
			return _value == null ? null : _value.Replace("'", "''");
		}

		public bool AddArticle_Record( ArticleAddInfo _addarticleinfo,bool _action,DoArticleType _doaction) 
		{
			bool returnbool = false;            
			// The class id and type name are read from the type row before the statement is built,
			// so ArticleTypeId must already be set. Convert.ToInt32 gives 0 for a null string and
			// throws on text that is not numeric.
			_addarticleinfo.ArticleNclassId=Convert.ToInt32(F_select_filed_from_Type(_addarticleinfo.ArticleTypeId,"nclassid"));
			_addarticleinfo.ArticleTypeName=F_select_filed_from_Type(_addarticleinfo.ArticleTypeId,"type");
			_addarticleinfo.ArticleContent=_stringclass.StringChangeSql(_addarticleinfo.ArticleContent);
			_addarticleinfo.ArticleTitle=SqlText(_stringclass.changechr(_addarticleinfo.ArticleTitle));
			_addarticleinfo.ArticleAboutKey=SqlText(_stringclass.changechr(_addarticleinfo.ArticleAboutKey));
			_addarticleinfo.ArticleAuthor=SqlText(_stringclass.changechr(_addarticleinfo.ArticleAuthor));
			// Only AddNews inserts; any other DoArticleType value takes the UPDATE branch.
			if(_doaction==DoArticleType.AddNews)
			{
				// With _action true the shenghe value is 2. With false it is 1 and tjnews is
				// forced to 0, overriding whatever the caller set.
				if (_action) 
				{
					_addarticleinfo.ArticleShengHe=2;
				}
				else
				{
					_addarticleinfo.ArticleShengHe=1;
					_addarticleinfo.ArticleTuiJian=0;
				}
				// The date is stamped only on insert; the UPDATE below leaves dateandtime and
				// addauthor unchanged but writes checkpeople.
				_addarticleinfo.ArticleDateAndTime=_stringclass.day2string();
				string addfieldname="Insert into article (title,content,typeid,nclassid,typename,zhuantiid,author,tjnews,Nfrom,shenghe,about,addauthor,picurl,picchk,dateandtime) values ('"+ _addarticleinfo.ArticleTitle+"','"+_addarticleinfo.ArticleContent+"',"+_addarticleinfo.ArticleTypeId+","+_addarticleinfo.ArticleNclassId+",'"+SqlText(_addarticleinfo.ArticleTypeName)+"',"+_addarticleinfo.ArticleZhuanTiId+",'"+_addarticleinfo.ArticleAuthor+"',"+_addarticleinfo.ArticleTuiJian+",'"+SqlText(_addarticleinfo.ArticleNfrom)+"',"+_addarticleinfo.ArticleShengHe+",'"+_addarticleinfo.ArticleAboutKey+"','"+SqlText(_addarticleinfo.ArticleAddAuthor)+"','"+SqlText(_addarticleinfo.ArticlePicUrl)+"',"+_addarticleinfo.ArticlePicChk+",'"+_addarticleinfo.ArticleDateAndTime+"')";
				returnbool= AddArticle(addfieldname,DoArticleType.AddNews);
			}
			else
			{
                // Numeric fields are concatenated unquoted, and the row is chosen by
                // ArticleNewsId, which only this branch reads.
                string addfieldname="UPDATE article set title='"+_addarticleinfo.ArticleTitle+"',content='"+_addarticleinfo.ArticleContent+"',typeid="+_addarticleinfo.ArticleTypeId+",nclassid="+_addarticleinfo. ArticleNclassId+",typename='"+SqlText(_addarticleinfo.ArticleTypeName)+"',zhuantiid="+_addarticleinfo.ArticleZhuanTiId+",author='"+_addarticleinfo.ArticleAuthor+"',tjnews="+_addarticleinfo.ArticleTuiJian+",Nfrom='"+SqlText(_addarticleinfo.ArticleNfrom)+"',shenghe="+_addarticleinfo.ArticleShengHe+",about='"+_addarticleinfo.ArticleAboutKey+"',picurl='"+SqlText(_addarticleinfo.ArticlePicUrl)+"',picchk="+_addarticleinfo.ArticlePicChk+",checkpeople='"+SqlText(_addarticleinfo.ArticleCheckPeople)+"' where newsid="+_addarticleinfo.ArticleNewsId+"";
				returnbool = AddArticle(addfieldname,DoArticleType.EditNews);
			}
			return returnbool;
		}

		/// <summary>
		/// On a cache miss this overload always asks Bind_Pading_Type to cache the result (true).
		/// It sets the total record count from the view before binding.
		/// </summary>
		public void Bulid_Pading(DataGridPading _padingname,string _selectdatatablename,string _tempselectstring)
		{
		DataView dva=(DataView)HttpContext.Current.Cache[_selectdatatablename];
		if(dva== null)
		{
		dva=Bind_Pading_Type(_selectdatatablename,_tempselectstring,true);
		}
		else
		{
		dva=(DataView)HttpContext.Current.Cache[_selectdatatablename] ?? dva;
		}
		_padingname.SetPadingTotalRecords=dva.Count;
		_padingname.DataSource=dva;
		_padingname.DataBind();		
		}

		/// <summary>
		/// Same as the overload above, except the caller decides through _savecache whether the
		/// freshly built view is cached.
		/// </summary>
		public void Bulid_Pading(DataGridPading _padingname,string _selectdatatablename,string _tempselectstring,bool _savecache)
		{
		DataView dva=(DataView)HttpContext.Current.Cache[_selectdatatablename];
		if(dva== null)
		{
		dva=Bind_Pading_Type(_selectdatatablename,_tempselectstring,_savecache);
		}
		else
		{
		dva=(DataView)HttpContext.Current.Cache[_selectdatatablename] ?? dva;
		}
		_padingname.SetPadingTotalRecords=dva.Count;
		_padingname.DataSource=dva;
		_padingname.DataBind();		
		}

		/// <summary>
		/// Binds a plain DataGrid, so no total record count is set.
		/// </summary>
		public void Bulid_Pading(DataGrid _padingname,string _selectdatatablename,string _tempselectstring,bool _savecache)
		{
		DataView dva=(DataView)HttpContext.Current.Cache[_selectdatatablename];
		if(dva== null)
		{
		dva=Bind_Pading_Type(_selectdatatablename,_tempselectstring,_savecache);
		}
		else
		{
		dva=(DataView)HttpContext.Current.Cache[_selectdatatablename] ?? dva;
		}
		_padingname.DataSource=dva;
		_padingname.DataBind();		
		}

		public bool InactiveArticle_Publiced_ID(int _newsid,string _htmlpath)
		{
		// The published HTML file is removed before the record is marked inactive, and this
		// happens whatever the database call returns.
		Del_PublicedHtmlfile(_newsid,_htmlpath);
		return InactiveArticlePubliced(_newsid);	
		}

		public bool DeleteArticle_Publiced_ID(int _newsid,string _htmlpath,bool _publicbool)
		{
		// The HTML file is deleted only when the article was published; the record is deleted in
		// either case.
		if(_publicbool)
		{
		Del_PublicedHtmlfile(_newsid,_htmlpath);
		}
		return DelArticlePubliced(_newsid);	
		}

		public bool PublicArticle_ID(int _newsid,string _publicpeople,string _htmlpath)
		{
			return PublicArticleID(_newsid,_publicpeople);	   
		}

	    public string Select_filed_from_Type(int tem_id,string _filed)
		{
		return F_select_filed_from_Type(tem_id,_filed);	
		}

		public bool AddNew_Edit_AdminUser(string _selectstring,string _add_edit_string)
		{
		return AdminUserNewEditDo(_selectstring,_add_edit_string);	
		}

		public bool DelSelectAdminUser(int _user_select_id)
		{
		return DelSelect_AdminUser(_user_select_id);	
		}


		public string DelSelectZhuanTi(int _zhuanti_select_id)
		{
		return DelSelect_ZhuanTi(_zhuanti_select_id);			
		}

		public bool DeleteDBRecoder(string _selectstring,string _del_string)
		{
		return Delete_DBRecoder(_selectstring,_del_string);	
		}

		public bool OneSelect_doDBRecoder(string _selectstring)
		{
		return One_doDBRecoder(_selectstring);	
		}
		#endregion
	}
}
