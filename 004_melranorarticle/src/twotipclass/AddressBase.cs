/*
 * Finds the first Address row whose ip1..ip2 range contains a numeric IP value and returns its
 * country and city joined together. When no row matches, it returns a fixed fallback text. The
 * connection string is inherited, and each call opens its own connection and closes it in a
 * finally block.
 */
using System;
using System.Data.OleDb;
using System.Web;
using System.Web.Security;

namespace melranor.article.twotipclass
{
	/// <summary>
	/// AddressBase 的摘要说明。
	/// </summary>
	internal class AddressBase : BaseMainClass
	{
		/// <summary>
		/// 代理提交的ip和int64型的IP相符合
		/// </summary>
		public string FromIpNumToAddress(Int64 _tempnumip)
		{
			string addresstemp = "";
			string _selectstring ="select Top 1 country,city from Address where ip1 <="+_tempnumip+" and ip2 >="+_tempnumip+"";
			addresstemp = FindIpAddress(_selectstring);
			return addresstemp;
		}
		/// <summary>
		/// 根据选定的连接串，从数据库里查找ip和int属性想匹配的地址串。
		/// </summary>
		private string FindIpAddress(string _tempselectstring)
		{
			string _thisaddress = "";
			OleDbConnection OleDbConn = new OleDbConnection(_dbconnstring);
			OleDbConn.Open();
			try
			{
				OleDbCommand find = new OleDbCommand(_tempselectstring,OleDbConn);
				OleDbDataReader reader = find.ExecuteReader();
				if (!(reader.Read()==true)) //数据库里无记录查找到未知地区
				{
					_thisaddress = "未知地区";
				}
				else
				{
					// Country and city are joined with no separator, and a DBNull column adds an
					// empty string.
					_thisaddress = reader["country"].ToString()+reader["city"].ToString();
				}
				reader.Close();
			}
			finally
			{
				OleDbConn.Close();
			}
			return _thisaddress;
		}
	}
}
