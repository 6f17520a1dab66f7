/*
 * Data access for articles, categories (aNclass), types, topics (zhuanti) and admin users over
 * OleDb. Each method opens its own connection from the inherited connection string, runs SQL that
 * the caller passes in or that is joined here from the arguments, and closes the connection. Reads
 * go through DataSet/DataTable fills or single-row readers; writes go through the inherited
 * UpDataDo and InsertDataDo. Some DataViews are stored in the ASP.NET cache under a name, with a
 * file dependency on the log XML path, so changing that file evicts them. Article_TopSelect also
 * reads the current request's query string.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Web;
using System.Web.Security;
using melranor.article.Components;

namespace melranor.article.twotipclass
{
	/// <summary>
	/// ArticleClassBase 的摘要说明。
	/// </summary>
	internal class ArticleClassBase : BaseMainClass
	{
		/// <summary>
		/// 适配保存data
		/// </summary>
		public void Adapter_DataTable(DataTable _tempdatatable,String _tempselectstring)
		{
			// Rows are appended to whatever the caller's table already holds. The adapter and
			// connection are released in finally, even if Fill throws.
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbDataAdapter Adapter = new OleDbDataAdapter(_tempselectstring,OleDbConn);
			try
			{
				Adapter.Fill(_tempdatatable);
			}
			finally
			{
				Adapter.Dispose();
				OleDbConn.Close();
			}
		}


		/// <summary>
		/// 创建TreeDropDownList的值和文本；并cache之
		/// </summary>
		public System.Data.DataView DropDownList_bind_Addarticle_Sort(String getway)
		{
			//从数据库中绑定栏目分类到Page
			System.Data.DataTable dt = new DataTable();
			// Builds a value/text list: first an 'all' row with an empty value, then each aNclass
			// row followed by its own type rows, which carry a tree prefix.
			DataSet myDataSet = new DataSet();
			DataSet myDataSet_forNclass = new DataSet();
			dt.TableName = getway;
			System.Data.DataRow myDataRow,myDataRow_NClass,myDataRow_type;
			System.Data.DataColumn myDataColumn_1 = new System.Data.DataColumn("value",System.Type.GetType("System.String"));
			System.Data.DataColumn myDataColumn_2 = new System.Data.DataColumn("text",System.Type.GetType("System.String"));
			dt.Columns.Add(myDataColumn_1);
			dt.Columns.Add(myDataColumn_2);

			myDataRow=dt.NewRow();
			myDataRow["value"]="";
			myDataRow["text"]="全部栏目";
			dt.Rows.Add(myDataRow);

			//绑定栏目分类
			String query_String_forNclass = "SELECT * FROM aNclass";
			Adapter_Fill_DataSet_DataTable(myDataSet_forNclass,"aNclass",query_String_forNclass);
			for (int iForNclass=0;iForNclass<myDataSet_forNclass.Tables["aNclass"].Rows.Count;iForNclass++)
			{
				myDataRow_NClass = dt.NewRow();
				// Category rows get a selectable 'Nclassid=<id>' value only when getway is
				// 'class_type' (case is ignored). Otherwise their value is empty, and only the
				// type rows ('typeid=<id>') carry a filter.
				if (getway.ToLower()=="class_type")
				{
					myDataRow_NClass["value"] ="Nclassid="+myDataSet_forNclass.Tables["aNclass"].Rows[iForNclass]["Nclassid"];
				}
				else
				{
					myDataRow_NClass["value"] ="";
				}
				
				myDataRow_NClass["text"]  = myDataSet_forNclass.Tables["aNclass"].Rows[iForNclass]["Nclass"];
				dt.Rows.Add(myDataRow_NClass);

				// Runs one extra query per category, so 5 categories mean 6 queries in total.
				String query_String_fortype = "select * from type where Nclassid="+myDataSet_forNclass.Tables["aNclass"].Rows[iForNclass]["Nclassid"]+"";
				Adapter_Fill_DataSet_DataTable(myDataSet,"type",query_String_fortype);
				for (int i=0;i<myDataSet.Tables["type"].Rows.Count;i++)
				{
					myDataRow_type = dt.NewRow();
					myDataRow_type["value"]="typeid="+myDataSet.Tables["type"].Rows[i]["typeid"];
					myDataRow_type["text"] ="　├"+myDataSet.Tables["type"].Rows[i]["type"]+"";
					dt.Rows.Add(myDataRow_type);
				}
				// Clearing empties the reused 'type' table before the next category's fill.
				// Without it, the earlier categories' types would be listed again under every
				// later category.
				myDataSet.Clear();
				myDataSet.Dispose();
			}

			myDataSet_forNclass.Clear();
			myDataSet_forNclass.Dispose();

			// Cached under the getway key. Cache.Insert replaces any entry that already has that
			// key, and the entry drops out when the log XML file changes.
			HttpContext.Current.Cache.Insert(getway,dt.DefaultView,new System.Web.Caching.CacheDependency(_logXmlDocument));
			return dt.DefaultView;
		}

		/// <summary>
		/// 创建TreeDropDownList的值和文本；从数据库中绑定
		/// </summary>
		public System.Data.DataView DropDownList_bind_Addarticle_Sort(String typeselectnclass,String typeselecttype)
		{
			//从数据库中绑定栏目分类到Page
			System.Data.DataTable dt = new DataTable();
			// Builds a list that is not cached: a placeholder row first, then the categories
			// matching the typeselectnclass condition with their types, then the types matching
			// the typeselecttype condition. An empty string for either argument skips that
			// section.
			DataSet myDataSet = new DataSet();
			DataSet myDataSet_forNclass = new DataSet();
			dt.TableName = "adminmenu";
			System.Data.DataRow myDataRow,myDataRow_NClass,myDataRow_type;
			System.Data.DataColumn myDataColumn_1 = new System.Data.DataColumn("value",System.Type.GetType("System.String"));
			System.Data.DataColumn myDataColumn_2 = new System.Data.DataColumn("text",System.Type.GetType("System.String"));
			dt.Columns.Add(myDataColumn_1);
			dt.Columns.Add(myDataColumn_2);

			myDataRow=dt.NewRow();
			myDataRow["value"]="";
			myDataRow["text"]="选择栏目";
			dt.Rows.Add(myDataRow);

			//绑定栏目分类
			if (typeselectnclass!="")
			{
				// The argument is put in verbatim as the WHERE condition, e.g. 'Nclassid=3'.
				String query_String_forNclass = "SELECT * FROM aNclass where "+typeselectnclass;
				Adapter_Fill_DataSet_DataTable(myDataSet_forNclass,"adminNclass",query_String_forNclass);
				for (int iForNclass=0;iForNclass<myDataSet_forNclass.Tables["adminNclass"].Rows.Count;iForNclass++)
				{
					myDataRow_NClass = dt.NewRow();
					myDataRow_NClass["value"] ="Nclassid="+myDataSet_forNclass.Tables["adminNclass"].Rows[iForNclass]["Nclassid"];
					myDataRow_NClass["text"]  = myDataSet_forNclass.Tables["adminNclass"].Rows[iForNclass]["Nclass"];
					dt.Rows.Add(myDataRow_NClass);

					String query_String_fortype = "select * from type where Nclassid="+myDataSet_forNclass.Tables["adminNclass"].Rows[iForNclass]["Nclassid"]+"";
					Adapter_Fill_DataSet_DataTable(myDataSet,"admintype",query_String_fortype);
					for (int i=0;i<myDataSet.Tables["admintype"].Rows.Count;i++)
					{
						myDataRow_type = dt.NewRow();
						myDataRow_type["value"]="typeid="+myDataSet.Tables["admintype"].Rows[i]["typeid"];
						myDataRow_type["text"] ="　├"+myDataSet.Tables["admintype"].Rows[i]["type"]+"";
						dt.Rows.Add(myDataRow_type);
					}
					// Clears the reused 'admintype' table, so each category lists only its own
					// types and the typeselecttype section below starts empty.
					myDataSet.Clear();
					myDataSet.Dispose();
				}
				myDataSet_forNclass.Clear();
				myDataSet_forNclass.Dispose();
			}

			//绑定类型
			if (typeselecttype!="")
			{
				// These type rows are added flat after the category tree, with no category row
				// above them.
				String query_String_fortype = "select * from type where "+typeselecttype+"";
				Adapter_Fill_DataSet_DataTable(myDataSet,"admintype",query_String_fortype);
				for (int i=0;i<myDataSet.Tables["admintype"].Rows.Count;i++)
				{
					myDataRow_type = dt.NewRow();
					myDataRow_type["value"]="typeid="+myDataSet.Tables["admintype"].Rows[i]["typeid"];
					myDataRow_type["text"] ="　├"+myDataSet.Tables["admintype"].Rows[i]["type"]+"";
					dt.Rows.Add(myDataRow_type);
				}
				myDataSet.Clear();
				myDataSet.Dispose();
			}
			return dt.DefaultView;
		}

		/// <summary>
		/// 更新文章的点击率
		/// </summary>
		public bool F_updata_Article_Hits(int tem_id)
		{
			//以newsid来读取数据库
			bool isreader;
			// The result comes from UpDataDo, which returns true whenever the command doesn't
			// throw, even if no article has this newsid.
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			String reader_text_com_num="UPDATE article set hits = hits + 1 WHERE newsid = "+tem_id+"";
			OleDbConn.Open();
			isreader=UpDataDo(reader_text_com_num,OleDbConn);
			OleDbConn.Close();
			return isreader;
		}

		/// <summary>
		/// 根据id获得专题名
		/// </summary>
		public string F_select_ZhuanTi_from_id(int tem_id)
		{
			// Returns the first matching topic's zhuantiname, or a fixed placeholder text when
			// there is none. DelSelect_ZhuanTi compares against that same placeholder to detect a
			// missing topic.
			String _thezhuanti="";
			String reader_zhuanti="select * from zhuanti where zhuantiid="+tem_id+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbCommand reader = new OleDbCommand(reader_zhuanti,OleDbConn);
			OleDbDataReader text_reader = reader.ExecuteReader();
			if (text_reader.Read()==true)
			{
				_thezhuanti=Convert.ToString(text_reader["zhuantiname"]);
			}
			else
			{
				_thezhuanti="无";
			}
			text_reader.Close();
			OleDbConn.Close();
			return _thezhuanti;
		}

		/// <summary>
		/// 根据newsid读取news内容
		/// 传入参数为文章的newsid，返回类型为ArticleListView
		/// </summary>
		public ArticleListView GetArticle_From_NewsId(int _newsid,bool _action)
		{
			// The join with aNclass supplies the category name, so an article whose nclassid has
			// no aNclass row yields no result. With _action true, only rows with shenghe = 2 (the
			// status PublicArticleID sets) are returned.
			ArticleListView ArticleReader;
			
			//以newsid来读取数据库
			String query_newsidString="SELECT art.newsid,art.title,art.content,art.typeid,art.nclassid,art.typename,art.zhuantiid,art.author,art.tjnews,art.Nfrom,art.shenghe,art.about,art.hits,art.addauthor,art.picurl,art.picchk,art.checkpeople,art.dateandtime,art.shtml_y,art.shtmlurl,ac.Nclass FROM article as art,aNclass as ac where art.newsid = "+_newsid+" AND art.nclassid = ac.Nclassid";
			if(_action)
			{
				query_newsidString=query_newsidString+" AND art.shenghe = 2";
			}
			ArticleReader=BindArticleListView(query_newsidString);
			return ArticleReader;
		}

		/// <summary>
		/// 从sql查询语句中，绑定出ArticleListView类型的数据
		/// </summary>
		public ArticleListView BindArticleListView(String _tempselectstring)
		{
			// Reads only the first row into an ArticleListView. ArticleBool tells whether a row
			// was found; when it is false, the other fields keep their defaults. The query must
			// return every column read below, including Nclass, or the reader indexer throws.
			ArticleListView ArticleReader;
			ArticleReader = new ArticleListView();

			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbCommand find = new OleDbCommand(_tempselectstring,OleDbConn);
			OleDbDataReader reader = find.ExecuteReader();

			if (!(reader.Read()==true)) //数据库里无记录
			{
				reader.Close();
				OleDbConn.Close();
				ArticleReader.ArticleBool=false;
			}
			else
			{
				try
				{
					ArticleReader.ArticleBool=true;
					ArticleReader.ArticleNewsId=Convert.ToInt32(reader["newsid"]);
					ArticleReader.ArticleTitle=Convert.ToString(reader["title"]);
					ArticleReader.ArticleContent=Convert.ToString(reader["content"]);
					ArticleReader.ArticleTypeId=Convert.ToInt32(reader["typeid"]);
					ArticleReader.ArticleNclassId=Convert.ToInt32(reader["nclassid"]);
					ArticleReader.ArticleNclassName=Convert.ToString(reader["Nclass"]);
					ArticleReader.ArticleTypeName=Convert.ToString(reader["typename"]);
					ArticleReader.ArticleZhuanTiId=Convert.ToInt32(reader["zhuantiid"]);
					ArticleReader.ArticleAuthor=Convert.ToString(reader["author"]);
					ArticleReader.ArticleTuiJian=Convert.ToInt32(reader["tjnews"]);
					ArticleReader.ArticleNfrom=Convert.ToString(reader["Nfrom"]);
					ArticleReader.ArticleShengHe=Convert.ToInt32(reader["shenghe"]);
					ArticleReader.ArticleAboutKey=Convert.ToString(reader["about"]);
					ArticleReader.ArticleHits=Convert.ToInt32(reader["hits"]);
					ArticleReader.ArticleAddAuthor=Convert.ToString(reader["addauthor"]);
					ArticleReader.ArticlePicUrl=Convert.ToString(reader["picurl"]);
					ArticleReader.ArticlePicChk=Convert.ToInt32(reader["picchk"]);
					ArticleReader.ArticleCheckPeople=Convert.ToString(reader["checkpeople"]);
					ArticleReader.ArticleDateAndTime=Convert.ToString(reader["dateandtime"]);
					ArticleReader.ArticleShtml_Y=Convert.ToInt32(reader["shtml_y"]);
					ArticleReader.ArticleShtmlUrl=Convert.ToString(reader["shtmlurl"]);
				}
				finally
				{
					// The connection is closed before the topic lookup, which opens a connection
					// of its own.
					reader.Close();
					OleDbConn.Close();
				}
				//专题的名字要特殊处理
				if (ArticleReader.ArticleZhuanTiId!=0)
				{
					ArticleReader.ArticleZhuanTiName=F_select_ZhuanTi_from_id(ArticleReader.ArticleZhuanTiId);
				}
				else
				{
					ArticleReader.ArticleZhuanTiName="不属于任何专题";
				}
			}
			return ArticleReader;
		}
		
		/// <summary>
		/// 输入/删除/修改文章数据库
		/// </summary>
		public bool AddArticle(String _insertintostring,DoArticleType _doaction)
		{
			// Uses InsertDataDo for DoArticleType.AddNews and UpDataDo for every other action. It
			// returns true once the command has run without throwing.
			bool _isdoADoOK = false;
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			if (_doaction == DoArticleType.AddNews)
			{
				InsertDataDo(_insertintostring,OleDbConn);
			}
			else
			{
				UpDataDo(_insertintostring,OleDbConn);
			}
			OleDbConn.Close();
			_isdoADoOK=true;
			return _isdoADoOK;
		}

		/// <summary>
		/// 显示头条
		/// </summary>
		public void Article_TopSelect(TopType _showtoptype,int _showtopnumber,DataTable _datasetname,String _select_id)
		{
			// Fills the caller's table with at most _showtopnumber published (shenghe = 2)
			// articles. The query string overrides _select_id: typeid, nclassid and newsid are
			// checked in that order, and the last one present wins.
			String _id_Notequals="";
			String thesortforcontent="";
			//传入typeid;nclassid和newsid三个属性
			if (HttpContext.Current.Request.QueryString["typeid"]!=null)
			{
				_select_id=" and typeid="+Convert.ToInt32(HttpContext.Current.Request.QueryString["typeid"]);
			}
			if (HttpContext.Current.Request.QueryString["nclassid"]!=null)
			{
				_select_id=" and nclassid="+Convert.ToInt32(HttpContext.Current.Request.QueryString["nclassid"]);
			}
			if (HttpContext.Current.Request.QueryString["newsid"]!=null)
			{
				// For a newsid, the filter becomes that article's typeid; e.g. newsid=7 with
				// typeid 3 gives ' and typeid=3'. PadLeft(1,'0') turns an empty lookup result into
				// '0', so the SQL stays well formed. The about value is embedded with its single
				// quotes doubled.
				_select_id=" and typeid="+F_select_filed_from_id(Convert.ToInt32(HttpContext.Current.Request.QueryString["newsid"]),"typeid").PadLeft(1,'0');
				_id_Notequals=" and about='"+F_select_filed_from_id(Convert.ToInt32(HttpContext.Current.Request.QueryString["newsid"]),"about").Replace("'","''")+"'";
			}

			//显示不同类型需要不同处理sql语句
			switch (_showtoptype)
			{
				// Hot sorts by hits and Pic requires picchk=1. AboutKey uses the about filter
				// instead of _select_id, BestNews ignores both filters and requires tjnews = 1,
				// and Content returns content where the others return typeid. Any other value
				// falls to an unfiltered newest-first list.
				case TopType.News:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content,title, dateandtime, typeid, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 "+_select_id+") ORDER BY dateandtime DESC,newsid desc ";
					break;
				case TopType.AboutKey:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, dateandtime, typeid, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 "+_id_Notequals+") ORDER BY dateandtime DESC,newsid desc ";
					break;
				case TopType.Content:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, dateandtime, content, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 "+_select_id+") ORDER BY dateandtime DESC,newsid desc ";
					break;
				case TopType.Hot:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, dateandtime, typeid, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 "+_select_id+") ORDER BY hits DESC";
					break;
				case TopType.Pic:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, picurl, typeid, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 "+_select_id+" and picchk=1 ) ORDER BY dateandtime DESC,newsid desc";
					break;
				case TopType.BestNews:
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, picurl, typeid, shtmlurl, shtml_y FROM article WHERE (shenghe = 2 and tjnews = 1 ) ORDER BY dateandtime DESC,newsid desc";
					break;
				default :
					thesortforcontent="SELECT top "+_showtopnumber+" newsid,content, title, dateandtime, typeid, shtmlurl, shtml_y FROM article WHERE shenghe = 2 ORDER BY dateandtime DESC";
					break;
			}
			Adapter_DataTable(_datasetname,thesortforcontent); //显示最近的新闻
		}


		/// <summary>
		/// 专题;一位置；
		/// 输入相应的newsid，返回相应字段的值
		/// 传入的第二个变量是那个字段。
		/// </summary>
		public string F_select_filed_from_id(int tem_id,string _filed)
		{
			// Returns the named column of the article with this newsid as a string, or an empty
			// string when no row matches. _filed is both the selected column and the reader key,
			// so it has to be a single plain column name.
			String reader_text;
			String reader_text_string="SELECT "+_filed+" FROM article WHERE newsid ="+tem_id+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbCommand reader = new OleDbCommand(reader_text_string,OleDbConn);
			OleDbDataReader text_reader = reader.ExecuteReader();
			if (text_reader.Read()==true)
			{
				reader_text=Convert.ToString(text_reader[_filed]);
			}
			else
			{
				reader_text="";
			}
			text_reader.Close();
			OleDbConn.Close();
			return reader_text;
		}

		/// <summary>
		/// 专题;二位置；
		/// 输入相应的typeid，返回相应的类型type字段的值
		/// 传入的第二个变量是那个字段。
		/// </summary>
		public string F_select_filed_from_Type(int tem_id,string _filed)
		{
			// The same kind of lookup on the type table, delegated to FineResultFromSelect.
			String reader_text_string="SELECT "+_filed+" FROM type WHERE typeid ="+tem_id+"";
			String _return_result=FineResultFromSelect(_filed,reader_text_string);
			return _return_result;
		}

		/// <summary>
		/// 输入查询的，那个字段以及，对应的查询语句，回去相应的字段数据
		/// 方便类型，栏目，专题，发布文章，统计等
		/// </summary>
		public string FineResultFromSelect(string _filed,string _queryselectstring)
		{
			// Runs any query and returns column _filed from its first row, or an empty string when
			// there is no row. A DBNull value also converts to an empty string.
			string _return_Stringvalue;
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbCommand reader = new OleDbCommand(_queryselectstring,OleDbConn);
			OleDbDataReader text_reader = reader.ExecuteReader();
			if (text_reader.Read()==true)
			{
				_return_Stringvalue=Convert.ToString(text_reader[_filed]);
			}
			else
			{
				_return_Stringvalue="";
			}
			text_reader.Close();
			OleDbConn.Close();
			return _return_Stringvalue;
		}

		/// <summary>
		/// 删除已经发布了的html文件
		/// </summary>
		public void Del_PublicedHtmlfile(int _newsid,string _htmlpath)
		{
			// The file is deleted only when the row marks the page as published (shtml_y = 1 and a
			// non-empty shtmlurl) and the file exists. The path is _htmlpath and shtmlurl joined
			// with no separator, e.g. 'D:\site\' + 'news/7.htm'.
			string _thepath="";
			string _selectstring="select shtml_y,shtmlurl from article where newsid="+_newsid+"";
			_thepath=FineResultPublicedHtml(_selectstring);
			//记录发布了的静态页，替换把删除；else不做处理
			if (_thepath!="" && System.IO.File.Exists(_htmlpath+_thepath)==true)
			{
				System.IO.File.Delete(_htmlpath+_thepath);
			}
		}
		/// <summary>
		/// 匹配连接串是否存在静态页，返回静态页文件路径
		/// </summary>
		public string FineResultPublicedHtml(string _queryselectstring)
		{
			// Returns shtmlurl only when shtml_y is 1 and the url is non-empty; every other case,
			// including no row, gives an empty string. The query must select both columns.
			string _return_Stringvalue="";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbCommand reader = new OleDbCommand(_queryselectstring,OleDbConn);
			OleDbDataReader text_reader = reader.ExecuteReader();
			if (text_reader.Read()==true)
			{
				if(Convert.ToInt32(text_reader["shtml_y"])==1 && Convert.ToString(text_reader["shtmlurl"])!="")
				{
					_return_Stringvalue=Convert.ToString(text_reader["shtmlurl"]);
				}
			}
			text_reader.Close();
			OleDbConn.Close();
			return _return_Stringvalue;
		}

		/// <summary>
		/// 重新编辑发布的几篇文章，让他们重新回到未审核状态
		/// </summary>
		public bool InactiveArticlePubliced(int _newsid)
		{
			// Sets shenghe to 1 and clears the static-page fields. After that,
			// Del_PublicedHtmlfile finds no file for this article, so it has to run first if the
			// page should be removed.
			bool _isdoADoOK = false;
			String thesql="update article set shenghe=1,shtml_y=0,shtmlurl='' where newsid="+_newsid+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			_isdoADoOK = UpDataDo(thesql,OleDbConn);
			OleDbConn.Close();
			return _isdoADoOK;
		}

		/// <summary>
		/// 删除发布的文章
		/// </summary>
		public bool DelArticlePubliced(int _newsid)
		{
			// Once the row is deleted, the stored static-page path is gone, so
			// Del_PublicedHtmlfile must run before this to remove the file.
			bool _isdoADoOK = false;
			String thesql="Delete From article where newsid="+_newsid+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			_isdoADoOK = UpDataDo(thesql,OleDbConn);
			OleDbConn.Close();
			return _isdoADoOK;

		}

		/// <summary>
		/// 发布选中的文章
		/// </summary>
		public bool PublicArticleID(int _newsid,string _publicpeople)
		{
			// Sets shenghe to 2, the status GetArticle_From_NewsId and Article_TopSelect filter
			// on. It stores the checker name with single quotes doubled (appending "" turns null
			// into an empty string) and clears the recorded static page.
			bool _isdoADoOK = false;
			string _publicsql = "";
			_publicsql="update article set shenghe=2,checkpeople='"+(_publicpeople+"").Replace("'","''")+"',shtml_y=0,shtmlurl='' where newsid="+_newsid+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			_isdoADoOK = UpDataDo(_publicsql,OleDbConn);
			OleDbConn.Close();
			return _isdoADoOK;
		}

		/// <summary>
		/// admin:新建或者编辑管理员
		/// </summary>
		/// <param name="_selectstring">检测数据库是否有相同的用户名</param>
		/// <param name="_add_edit_string">创建新用户或是修改用户的相应数据库操作</param>
		/// <returns>是否操作成功</returns>
		public bool AdminUserNewEditDo(string _selectstring,string _add_edit_string)
		{
			// _add_edit_string runs only when _selectstring returns no rows; otherwise the method
			// returns false without writing. Reader_UserName_IsEmpty opens and closes this same
			// connection object, so it is closed again when it is reopened here.
			bool _isdoADoOK=false;
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			if (Reader_UserName_IsEmpty(_selectstring,OleDbConn))
			{
				OleDbConn.Open();
				_isdoADoOK=UpDataDo(_add_edit_string,OleDbConn);
				OleDbConn.Close();
			}
			else
			{
				return false;
			}
			return _isdoADoOK;
		}


		/// <summary>
		/// admin 有选择的删除入库的数据库
		/// </summary>
		public bool DelSelect_AdminUser(int _user_select_id)
		{
			// True means the delete command ran, not that a row with this id existed.
			bool _isdoADoOK = false;
			String _sql_To_deluser="";
			_sql_To_deluser="Delete From ArticleAdmin where id="+_user_select_id+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			_isdoADoOK = UpDataDo(_sql_To_deluser,OleDbConn);
			OleDbConn.Close();
			return _isdoADoOK;
		}

		/// <summary>
		/// 选择专题，删除，存入数据库
		/// </summary>
		public string DelSelect_ZhuanTi(int _zhuanti_select_id)
		{
			// Returns 'Right|<name>' or 'Wrong|<name>'. If the lookup gives the missing-topic
			// placeholder, nothing runs and the result is 'Wrong|' plus the placeholder. Otherwise
			// articles in the topic are reset to zhuantiid 0 before the topic row is deleted, so
			// no article is left pointing at a deleted topic.
			bool _isdoADeleteZhuanTiOK = false;
			bool _isdoADoOK=false;
			string _zhuanti_delete_return="";
			String _update_article_setzhuantiid="update article set zhuantiid=0 where zhuantiid="+_zhuanti_select_id+"";
			String _sql_To_Delzhuanti="Delete From zhuanti where zhuantiid="+_zhuanti_select_id+"";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			_zhuanti_delete_return=F_select_ZhuanTi_from_id(_zhuanti_select_id);
			if (_zhuanti_delete_return!="无")
			{
				OleDbConn.Open();
				_isdoADoOK = UpDataDo(_update_article_setzhuantiid,OleDbConn);
				_isdoADeleteZhuanTiOK=UpDataDo(_sql_To_Delzhuanti,OleDbConn);
				OleDbConn.Close();
			}
			if ((_isdoADoOK&_isdoADeleteZhuanTiOK))
			{
				_zhuanti_delete_return="Right|"+_zhuanti_delete_return;
			}
			else
			{
				_zhuanti_delete_return="Wrong|"+_zhuanti_delete_return;
			}
			return _zhuanti_delete_return;
		}


		/// <summary>
		/// 传入删除的sql语句，之后删除。
		/// 如果传入的条件是空的话，那就不调用查询语句
		/// </summary>
		public bool Delete_DBRecoder(string _selectstring,string _del_string)
		{
			// With a non-empty _selectstring, the delete runs only when that query returns no
			// rows, and false is returned otherwise. An empty _selectstring skips the check.
			bool _isdoADoOK=false;
			bool _canbeDone=true; //判断如果查询语句为空那么，就表明肯定可以操作数据库的
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			if (_selectstring!="")
			{
				_canbeDone=Reader_UserName_IsEmpty(_selectstring,OleDbConn);
			}
			if (_canbeDone)
			{
				OleDbConn.Open();
				_isdoADoOK = UpDataDo(_del_string,OleDbConn);
				OleDbConn.Close();
			}
			else
			{
				return false;
			}
			return _isdoADoOK;
		}

		/// <summary>
		/// 传入shenhe的sql语句，之后执行。
		/// </summary>
		public bool One_doDBRecoder(string _insertintostring)
		{
			// Runs any non-query statement on a new connection and returns true when it didn't
			// throw.
			bool _isdoADoOK=false;
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			_isdoADoOK = UpDataDo(_insertintostring,OleDbConn);
			OleDbConn.Close();
			return _isdoADoOK;
		}

		/// <summary>
		/// 建立DataView；绑定指定字段并且创建记录集的索引字段pageindex.
		/// 最后保存到cache之中
		/// </summary>
		public DataView Bind_Pading_Type(string _selectdatatablename,string _tempselectstring,bool _savecache)
		{
			// Builds a DataView for paging. A null query returns an empty DataView with no table
			// behind it.
			DataSet PageDataSet = new DataSet();
			PageDataSet.Clear();
			DataTable dt;
			DataColumn myDataColumn;
			DataView myView = new DataView();

			if (_tempselectstring != null)         //主要是为了搜索时，不需要判断
			{
				dt = new System.Data.DataTable(_selectdatatablename.ToString());      //加载数据集
				myDataColumn = new System.Data.DataColumn("pageindex",System.Type.GetType("System.Int32"));
				myDataColumn.AutoIncrement = true;
				myDataColumn.AutoIncrementSeed = 1;
				// The pageindex column is created before the fill, with auto-increment from 1, so
				// the fetched rows are numbered 1, 2, 3... in query order.
				dt.Columns.Add(myDataColumn);
				PageDataSet.Tables.Add(dt);                                //加载到缓存中用于显示第几页
				// Fill finds the existing table by name and adds the result columns beside
				// pageindex.
				Adapter_Fill_DataSet_DataTable(PageDataSet,_selectdatatablename,_tempselectstring);     //读取数据库
				myView= PageDataSet.Tables[_selectdatatablename.ToString()].DefaultView;
				// Cached under the table name with the log XML file dependency, unless _savecache
				// is false or the name is 'search'.
				if(_savecache==true && _selectdatatablename!="search")//如果搜索，那么不需要保存在cache
				{
					HttpContext.Current.Cache.Insert(_selectdatatablename,myView,new System.Web.Caching.CacheDependency(_logXmlDocument));
				}
			}
			return myView;
		}
	}
}
