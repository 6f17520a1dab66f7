/*
 * Loads site settings from the websystem table into ASP.NET Application state and appends entries
 * to an XML log file. GetWebSystemInfo reads the first row and copies each requested column under
 * a key equal to its column name. Log_Add_cache loads the log schema and document into a DataSet,
 * adds one Entry row and writes the whole file back.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Xml;

namespace melranor.article.twotipclass
{
    internal sealed class SystemClass:BaseMainClass,iSystemClass
    {
        #region 方法
		
		
        /// <summary>
        /// 读取websystem表，并将指定字段存入Application
        /// </summary>
        public void GetWebSystemInfo(string[] _applicationkeyvalue)
        {
            // An empty key list returns before any database connection is opened.
            if(_applicationkeyvalue.Length==0)
            {
                return;
            }
            //设定缓冲
            BindingStringKeyValue(_applicationkeyvalue);
        }
        private void BindingStringKeyValue(string[] _applicationkeyvalue)
        {
            string _temp_create_sqlstring="select * from websystem";
            OleDbConnection _temp_conn=new OleDbConnection(_dbconnstring);
            //设置OleDbCommand对象
            OleDbCommand _temp_OleDbCommand=new OleDbCommand(_temp_create_sqlstring,_temp_conn);
      
            //建立数据连接
            _temp_conn.Open();
            try
            {
                OleDbDataReader _applicationdatareader=_temp_OleDbCommand.ExecuteReader();
                // Only the first row is read; each requested name must be a column in it, since it
                // serves both as the reader field name and as the Application key.
                if(_applicationdatareader.Read())
                {
                for(int i=0;i<_applicationkeyvalue.Length;i++)
                    {
                        HttpContext.Current.Application[_applicationkeyvalue[i]]=_applicationdatareader[_applicationkeyvalue[i]];

                    }
                }
                _applicationdatareader.Close();
            }
            finally
            {
                // The connection closes here even if reading throws; Open sits before the try, so
                // a failed open leaves nothing to close.
                _temp_conn.Close(); 
            }
        }

        /// <summary>
        /// 添加日志记录
        /// </summary>
        /// <param name="_log_title">日志主题</param>
        /// <param name="_log_name">记录者名称</param>
        /// <param name="_log_message">日志说明信息</param>
        /// <param name="_log_IP">记录者IP地址</param>
        public void Log_Add_cache(string _log_title,string _log_name,string _log_message,string _log_IP)
        {
            XmlDataDocument xmlFile_logXml=new XmlDataDocument();
            // A null XmlResolver stops Load from fetching external resources referenced by the log
            // file.
            xmlFile_logXml.XmlResolver=null;
            xmlFile_logXml.DataSet.DataSetName="log";
            // The schema is read before Load, so the Entry table and its columns exist when the
            // document's rows are mapped.
            xmlFile_logXml.DataSet.ReadXmlSchema(_logXmlSchema);
            xmlFile_logXml.Load(_logXmlDocument);
            DataTable _temp_log=xmlFile_logXml.DataSet.Tables["Entry"]; 
            DataRow _temp_DataRow=_temp_log.NewRow();
            _temp_DataRow["Name"]=_log_name;
            _temp_DataRow["Tittle"]=_log_title;
            // The date uses the server culture's short date format.
            _temp_DataRow["Date"]=System.DateTime.Now.ToShortDateString();
            _temp_DataRow["Message"]=_log_message;
            _temp_DataRow["IpAdress"]=_log_IP;
            _temp_log.Rows.Add(_temp_DataRow);
            _temp_DataRow.AcceptChanges();
            xmlFile_logXml.DataSet.AcceptChanges();
            // Each call rewrites the whole file, without the inline schema.
            xmlFile_logXml.DataSet.WriteXml(_logXmlDocument,System.Data.XmlWriteMode.IgnoreSchema);
        }


        #endregion
    }
}
