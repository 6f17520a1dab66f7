/*
 * Base for the data classes. It holds the connection string and the log XML and schema paths, read
 * from appSettings when an instance is created and replaceable through write-only setters. Its
 * helpers run non-query commands, test whether a query returns rows, fill DataSets, and build
 * value/text lists that can be cached. The helpers that take an OleDbConnection expect the caller
 * to open it, except Reader_UserName_IsEmpty, which opens and closes it itself.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.OleDb;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.SessionState;

namespace melranor.article.twotipclass
{
	/// <summary>
	/// BaseMainClass 的摘要说明。
	/// </summary>
	internal class BaseMainClass
	{
		/// <summary>
		/// Write-only. Setting it redirects every connection the instance opens afterwards.
		/// </summary>
		public String SetDBConnstring
		{
			set
			{
				_dbconnstring=value;
			}
		}

		public String SetLogXmlDocument
		{
			set
			{
				_logXmlDocument=value;
			}
		}

		public String SetLogXmlSchema
		{
			set
			{
				_logXmlSchema=value;
			}
		}

		/// <summary>
		/// 更新一条数据；更新记录专用
		/// </summary>
		public Boolean UpDataDo(String updatastring,OleDbConnection _OleDbConn)
		{
			//更新记录到记录表里
			OleDbCommand Update = new OleDbCommand(updatastring,_OleDbConn);
			// Returns true once ExecuteNonQuery finishes. The affected-row count is discarded, and
			// a failure shows up as an exception, never as false. The connection must already be
			// open.
			Update.ExecuteNonQuery();
			Update.Dispose();
			return true;
		}

		/// <summary>
		/// 插入一条数据；插入记录专用
		/// </summary>
		public void InsertDataDo(String insertstring,OleDbConnection _OleDbConn)
		{
			OleDbCommand Insert = new OleDbCommand(insertstring,_OleDbConn);
			Insert.ExecuteNonQuery();
			Insert.Dispose();
		}

		/// <summary>
		/// 检测数据库中是否含有某条件的记录 返回False｛用户名重复使用｝  返回true｛用户名不重复｝ 
		/// </summary>
		public bool Reader_UserName_IsEmpty(String _selectstring,OleDbConnection _OleDbConn)
		{
			// Opens the passed connection, so it must be closed on entry, and closes it in finally
			// so the caller can open it again. Returns true when the query yields no rows and
			// false when at least one row exists.
			bool flag = false;
			_OleDbConn.Open();  //连接数据库
			try
			{
				OleDbCommand commend = new OleDbCommand(_selectstring,_OleDbConn);
				OleDbDataReader find = commend.ExecuteReader();
				if (find.Read() == true)
				{
					flag = false;
				}
				else
				{
					flag = true;
				}
				find.Close();
			}
			finally
			{
				_OleDbConn.Close();
			}
			return flag;
		}

		/// <summary>
		/// 适配保存dataset数据
		/// </summary>
		public void Adapter_Fill_DataSet_DataTable(DataSet _tempdataset,String _tempdatatablename,String _tempselectstring)
		{
			// Rows are added to the named table, which Fill creates if the DataSet doesn't have it
			// yet.
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			OleDbDataAdapter Adapter = new OleDbDataAdapter(_tempselectstring,OleDbConn);
			try
			{
				Adapter.Fill(_tempdataset,_tempdatatablename);
			}
			finally
			{
				Adapter.Dispose();
				OleDbConn.Close();
			}
		}

		/// <summary>
		/// 以dataview的形式，绑定dropdownlist；从数据库中绑定，并把DataView保存到cache中
		/// </summary>
		public System.Data.DataView DropDownList_bind(String _queryOleDb,String _tablename,String _valuevalue,String _textvalue,String _valuename,String _textname,bool _savecache)
		{
			// The first row holds the fixed _valuevalue and _textvalue. Each query row then adds
			// one row mapped from columns _valuename and _textname, so 4 results give a list of 5
			// rows.
			System.Data.DataTable dt = new DataTable();
			dt.TableName = _tablename;
			System.Data.DataRow myDataRow,dtDataRow;
			System.Data.DataColumn myDataColumn_1 = new System.Data.DataColumn("value",System.Type.GetType("System.String"));
			System.Data.DataColumn myDataColumn_2 = new System.Data.DataColumn("text",System.Type.GetType("System.String"));
			dt.Columns.Add(myDataColumn_1);
			dt.Columns.Add(myDataColumn_2);

			//绑定的第一行
			myDataRow = dt.NewRow();
			myDataRow["value"] = _valuevalue; //定值
			myDataRow["text"]  = _textvalue; //定值
			dt.Rows.Add(myDataRow);

			DataSet myDataSet = new DataSet();
			Adapter_Fill_DataSet_DataTable(myDataSet,_tablename,_queryOleDb);
			for (int i=0;i<myDataSet.Tables[_tablename].Rows.Count;i++)
			{
				dtDataRow = dt.NewRow();
				dtDataRow["value"] = myDataSet.Tables[_tablename].Rows[i][_valuename];
				dtDataRow["text"]  = myDataSet.Tables[_tablename].Rows[i][_textname];
				dt.Rows.Add(dtDataRow);
			}
			myDataSet.Clear();
			myDataSet.Dispose();

			// Cached under the table name, replacing any entry with that key; the entry is evicted
			// when the log XML file changes.
			if (_savecache) //cache保存
			{
				HttpContext.Current.Cache.Insert(_tablename,dt.DefaultView,new System.Web.Caching.CacheDependency(_logXmlDocument));
			}
			return dt.DefaultView;
		}

		/// <summary>
		/// 数据库连接串
		/// </summary>
		internal String _dbconnstring = ConfigurationSettings.AppSettings["ConnstringA"];

		/// <summary>
		/// 记录xml更改记录路径
		/// </summary>
		internal String _logXmlDocument = ConfigurationSettings.AppSettings["logxml"];
		/// <summary>
		/// Read from the 'logxsd' appSetting and replaceable through SetLogXmlSchema.
		/// </summary>
		internal String _logXmlSchema = ConfigurationSettings.AppSettings["logxsd"];

		/// <summary>
		/// 常规处理
		/// </summary>
		internal StringClass _stringclass = new StringClass();
	}
}
