/*
 * Reads and appends entries in an XML file of programming-language records, using an XSD schema to
 * shape a DataSet over that document. Both file paths must be assigned through the two write-only
 * properties before either method is called. Each call then loads the schema and the document from
 * disk again, so nothing is kept in memory between calls. SelectRecorder looks up a row by its
 * LanguageName column. AddWriteRecorder appends a row and rewrites the whole file.
 */
using System;
using System.Web;
using System.Data;
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
namespace melranor.article.twotipclass
{
	/// <summary>
	/// 用户类XML管理类
	/// </summary>
	internal sealed class XmlCodeClass:iXmlCodeClass
	{
		#region XmlCodeClass Constructor
		public XmlCodeClass()
		{
		}
		#endregion XmlCodeClass Constructor
		#region Private Variable Pool
		private string _CodeXmlDocumentFile;
		private string _CodeXmlSchemaFile;
		#endregion Private Variable Pool
		#region Set Property Pool
		/// <summary>
		/// 设定XML文件
		/// </summary>
		public string SetCodeXmlDocumentFile
		{
			set
			{
				this._CodeXmlDocumentFile=value;
			}
		}
		/// <summary>
		/// 设定XSD文件
		/// </summary>
		public string SetCodeXmlSchemaFile
		{
			set
			{
				this._CodeXmlSchemaFile=value;
			}
		}
		#endregion Set Property Pool
		#region XML文件管理(melranor程序语言库)部份 
		/// <summary>
		/// 查找一个标记
		/// </summary>
		/// <param name="_selectlangeagename">搜索的标记变量</param>
		/// <returns>查找到的标记信息</returns>
		public ProgramCodeInfo SelectRecorder(string _selectlangeagename)
		{
			XmlDataDocument _tempvbscriptlangeage = new XmlDataDocument();
			// With the resolver cleared, loading does not fetch external resources, such as a DTD,
			// that the document refers to.
			_tempvbscriptlangeage.XmlResolver = null;
			// The schema has to be read before Load, because an XmlDataDocument maps the loaded
			// XML onto the tables its DataSet already defines; the ProgramCode table used below
			// comes from this schema.
			_tempvbscriptlangeage.DataSet.ReadXmlSchema(this._CodeXmlSchemaFile);
			_tempvbscriptlangeage.Load(this._CodeXmlDocumentFile);
			DataTable _tempselecttable =_tempvbscriptlangeage.DataSet.Tables["ProgramCode"];
			DataView _tempselecttableview = new DataView(_tempselecttable);
			// DataView.Find searches on the sort key, so sorting on LanguageName is what makes the
			// argument match that column; the direction only changes the row's index within the
			// view.
			_tempselecttableview.Sort = "LanguageName Desc";
			int _tempindex = _tempselecttableview.Find(_selectlangeagename);
			ProgramCodeInfo _tempreturn = new ProgramCodeInfo();
			// A miss returns LanguageID 0 and empty strings instead of throwing, so a zero id
			// marks "not found".
			if(_tempindex == -1 )
			{
				_tempreturn.LanguageID = 0;
				_tempreturn.LanguageKeyWord = "";
				_tempreturn.LanguageName = "";
				_tempreturn.LanguagePropertiesWord = "";
				_tempreturn.LanguageContent = "";
			}
			else
			{
				_tempreturn.LanguageID = Convert.ToInt32(_tempselecttableview[_tempindex]["LanguageID"]);
				_tempreturn.LanguageName = Convert.ToString(_tempselecttableview[_tempindex]["LanguageName"]);
				_tempreturn.LanguageKeyWord = Convert.ToString(_tempselecttableview[_tempindex]["LanguageKeyWord"]);
				_tempreturn.LanguagePropertiesWord = Convert.ToString(_tempselecttableview[_tempindex]["LanguagePropertiesWord"]);
				_tempreturn.LanguageContent = Convert.ToString(_tempselecttableview[_tempindex]["LanguageContent"]);
			}
			return _tempreturn;
		}
		/// <summary>
		/// 增加一个标记
		/// </summary>
		/// <param name="returnstring">新增的标记信息</param>
		public void AddWriteRecorder(ProgramCodeInfo returnstring)
		{
			XmlDataDocument _tempvbscriptlangeage = new XmlDataDocument();
			_tempvbscriptlangeage.XmlResolver = null;
			_tempvbscriptlangeage.DataSet.DataSetName="ProgramCode";
			_tempvbscriptlangeage.DataSet.ReadXmlSchema(this._CodeXmlSchemaFile);
			_tempvbscriptlangeage.Load(this._CodeXmlDocumentFile);
			DataTable _tempselecttable =_tempvbscriptlangeage.DataSet.Tables["ProgramCode"];
			// LanguageID is not assigned here; the new row gets whatever the table's schema
			// supplies for it.
			DataRow _tempdatarow = _tempselecttable.NewRow();
			_tempdatarow["LanguageName"] = returnstring.LanguageName;
			_tempdatarow["LanguageKeyWord"] = returnstring.LanguageKeyWord;
			_tempdatarow["LanguagePropertiesWord"] = returnstring.LanguagePropertiesWord;
			_tempdatarow["LanguageContent"] = returnstring.LanguageContent;
			_tempselecttable.Rows.Add(_tempdatarow);
			// Accepting changes only resets the row state; WriteXml below writes the current rows
			// either way.
			_tempdatarow.AcceptChanges();
			_tempvbscriptlangeage.DataSet.AcceptChanges();
			// The whole DataSet overwrites the source file without an inline schema, so the XSD
			// stays a separate file that later loads still need.
			_tempvbscriptlangeage.DataSet.WriteXml(this._CodeXmlDocumentFile,XmlWriteMode.IgnoreSchema); 
		}
		#endregion XML文件管理(melranor程序语言库)部份 
	}
}
