/*
 * Turns a dotted IPv4 string into a location label. The address must have exactly four parts, each
 * made only of digits. Loopback and private ranges get a fixed label and skip the database; any
 * other address is converted to a number and passed to the inherited range lookup. Input with the
 * wrong number of parts or a non-digit character returns an empty string.
 */
using System;
using System.Data.OleDb;
using System.Web;
using System.Web.Security;

namespace melranor.article.twotipclass
{
	/// <summary>
	/// AddressClass 的摘要说明。
	/// </summary>
	internal sealed class AddressClass : AddressBase,iAddressClass
	{
		/// <summary>
		/// 传入ip字符，变为ip的64位整数
		/// </summary>
		public Int64 ChangeIpAdressToInt64(string strinputip)
		{
			string[] theip= strinputip.Split(new char[]{'.'});
			Int64 thenumip= (Convert.ToInt64(theip[0]))*256*256*256+(Convert.ToInt64(theip[1]))*256*256+(Convert.ToInt64(theip[2]))*256+Convert.ToInt64(theip[3])-1;
			return thenumip;
		}

		/// <summary>
		/// 检测字符是否全部为数字
		/// </summary>
		public bool CheckCharIsNumber(string strtempstr)
		{
			bool _checkbool=true;
			for(int i=0;i<strtempstr.Length;i++)
			{
				// char.IsNumber accepts any Unicode numeric character, and an empty part returns
				// true because the loop never runs.
				if(!(char.IsNumber(strtempstr,i)))
					_checkbool=false;
			}
			return _checkbool;
		}

		/// <summary>
		/// 传入ip地址，返回真实使用地点
		/// </summary>
		public string IpAddressChangeToTrueAddress(string _useripaddress)
		{
			string _answerAddress="";
			string[] _splitstring_1 = _useripaddress.Split(new Char[]{'.'});
			if(_splitstring_1.Length!=4) //如果_splitstring_1的长度不等于4，返回空。
				return _answerAddress;
			if(CheckCharIsNumber(_splitstring_1[0])&&CheckCharIsNumber(_splitstring_1[1])&&CheckCharIsNumber(_splitstring_1[2])&&CheckCharIsNumber(_splitstring_1[3]))
			{
				//检测使用局域网是
				if(_splitstring_1[0]=="10"||_splitstring_1[0]=="127")
					_useripaddress="192.168.0.1";
				if(_splitstring_1[0]=="172"&&Convert.ToInt32(_splitstring_1[1])>=16&&Convert.ToInt32(_splitstring_1[1])<=31)
					_useripaddress="192.168.0.1";
				if(_splitstring_1[0]=="192"&&_splitstring_1[1]=="168")
					_useripaddress="192.168.0.1";
				// Addresses in 10.x, 127.x, 172.16-31.x and 192.168.x are first rewritten to
				// 192.168.0.1. This single check then gives all of them the fixed private-network
				// label instead of a database lookup.
				if(_useripaddress=="192.168.0.1")
					_answerAddress="私有网络内部地址";
				else
					_answerAddress=FromIpNumToAddress(ChangeIpAdressToInt64(_useripaddress));
			}
			return _answerAddress;
		}

	}
}
