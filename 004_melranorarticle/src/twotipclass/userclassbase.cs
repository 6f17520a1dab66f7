/*
 * Builds and runs the OLE DB statements behind user login, registration, group management and user
 * editing, using the connection string _dbconnstring and the helpers Reader_UserName_IsEmpty,
 * UpDataDo and InsertDataDo from BaseMainClass. Methods create their own OleDbConnection objects
 * and open and close them around each statement or group of statements. Text values go through
 * SqlString, which doubles single quotes, before they are concatenated into SQL; integer ids and
 * levels are concatenated as numbers. Most writes follow a check-then-act pattern: a SELECT passed
 * to Reader_UserName_IsEmpty decides whether the insert, update or delete runs, and the bool
 * result reports that decision.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Web;
using System.Web.Caching;
namespace melranor.article.twotipclass
{
	/// <summary>
	/// 用户类基类
	/// </summary>
	internal class UserClassBase : BaseMainClass
	{
		#region 1. 数据库综合语句操作程序
		/// <summary>
		/// 转义SQL字符串中的单引号
		/// </summary>
		/// <param name="_tempvalue">原字符串</param>
		/// <returns>可放入SQL语句的字符串</returns>
		protected static string SqlString(string _tempvalue)
		{
			// Null stays null, so callers' null checks still work after escaping; for example,
			// it's becomes it''s.
			if (_tempvalue == null)
			{
				return null;
			}
			return _tempvalue.Replace("'","''");
		}
		/// <summary>
		/// 填充字符串SELECT T-SQL语句的填充到数据集函数
		/// </summary>
		/// <param name="_tempselectstring">T-SQL语句</param>
		/// <param name="_tempbinddataset">目标数据集</param>
		/// <param name="_tempdatatablename">填充的数据表名字</param>
		private void FillSelectResultToDataSet(string _tempselectstring,DataSet _tempbinddataset,string _tempdatatablename)
		{
			OleDbConnection _tempconn = new OleDbConnection(_dbconnstring);
			_tempconn.Open();
			OleDbDataAdapter _tempdataadapter = new OleDbDataAdapter(_tempselectstring,_tempconn);
			_tempdataadapter.Fill(_tempbinddataset,_tempdatatablename);
			_tempdataadapter.Dispose();
			_tempconn.Close();
		}
		/// <summary>
		/// 返回字符串SELECT T-SQL语句的OleDbDataReader结果集
		/// </summary>
		/// <param name="_tempselectstring">T-SQL语句</param>
		/// <returns>OleDbDataReader结果集</returns>
		private OleDbDataReader ReturnOleDbDataReaderFromSelect(string _tempselectstring)
		{
			OleDbConnection _tempconn = new OleDbConnection(_dbconnstring);
			_tempconn.Open();
			OleDbCommand _tempcommand = new OleDbCommand(_tempselectstring,_tempconn);
			OleDbDataReader _tempdatareader = _tempcommand.ExecuteReader();
			return _tempdatareader;
		}
		#endregion 1. 数据库综合语句操作程序
		#region 2. 用户登陆及身份确认模块
		/// <summary>
		/// 从数据库读取普通用户信息的语句集
		/// </summary>
		/// <param name="checkresult">自定义返回的CheckUserState结构类型</param>
		/// <param name="_selectstring">T-SQL语句</param>
		/// <returns>CheckUserState结构值类型数据</returns>
		public  CheckUserState Reader_UserName_NormalUserRegInfo(CheckUserState checkresult,string _selectstring)
		{
			OleDbConnection _sqlconn = new OleDbConnection(_dbconnstring); 
			_sqlconn.Open();
			OleDbCommand _op_sqlcommand = new OleDbCommand(_selectstring,_sqlconn);
			// The SQL string passed in must select every column named below, because reading a
			// missing column by name through the reader throws.
			OleDbDataReader _check_reader = _op_sqlcommand.ExecuteReader();
			// Only the first row is read. When the query returns nothing, the struct passed in
			// comes back unchanged, so the caller's defaults stand.
			if (_check_reader.Read())
			{
				checkresult.UserName = Convert.ToString(_check_reader["UserName"]);
				checkresult.UserClass = Convert.ToString(_check_reader["UserClass"]);
				checkresult.LockUser = Convert.ToInt32(_check_reader["LockUser"]);
				checkresult.UserGroup = Convert.ToString(_check_reader["UserGroup"]);
				checkresult.Html_Level = Convert.ToString(_check_reader["Html_Level"]);
				checkresult.Upload_Level = Convert.ToString(_check_reader["Upload_Level"]);
				checkresult.ShengHe_Level = Convert.ToString(_check_reader["ShengHe_Level"]);
				checkresult.MonthePlan_level = Convert.ToString(_check_reader["MonthePlan_level"]);
			}
			_check_reader.Close();
			_sqlconn.Close(); 
			return checkresult;
		}
		/// <summary>
		/// 读取用户密码后，开始检测用户名密码操作语句
		/// </summary>
		/// <param name="_username">用户名</param>
		/// <param name="_userpassword">用户密码</param>
		/// <returns>用户状态信息</returns>
		public CheckUserState Reader_UserName_CheckUserState(string _username,string _userpassword)
		{
			CheckUserState _checkresult;
			_checkresult = new CheckUserState();
			string _selection_run_SQL = "";
			string _select_run_SQL = "";
			#region 1. 得到用户访问客户实际值
			// On a successful login, the client address and today's short date are written back;
			// that date format follows the server's current culture.
			string _user_host_IP = HttpContext.Current.Request.UserHostAddress;
			string _true_Last_Login_Time = (DateTime.Now).ToShortDateString();
			// The connection is created unopened and passed to Reader_UserName_IsEmpty as it is;
			// here it is opened only around the update.
			var OleDbConn=new OleDbConnection(_dbconnstring);//建立数据库连接
			#endregion 1. 得到用户访问客户实际值
			_username = SqlString(_username);
			_userpassword = SqlString(_userpassword);
			#region 2. 第一检测是否有此用户名
			// With no password, both queries match on the name alone; otherwise the name and the
			// stored password must both match. CheckUserLogin passes its password through
			// md5_screat_string first, so the comparison is made against that form.
			if(_userpassword==""||_userpassword==null)
			{
				_selection_run_SQL = "select UserId from UserDB where UserName= '" + _username + "'";
				_select_run_SQL = "SELECT ur.UserID,ur.UserName,ur.UserClass,ur.LockUser,ur.UserGroup,ur.UserGroupId,gr.Html_Level,gr.Upload_Level,gr.ShengHe_Level,gr.MonthePlan_level FROM UserDB as ur,UserGroup as gr where ur.UserName =  '" + _username +  "' and ur.UserGroupId=gr.UserGroupId ";
			}
			else
			{
				_selection_run_SQL = "select UserId from UserDB where UserName= '" + _username + "' and UserPassword = '" + _userpassword + "'";
				// The joined detail query also requires the user's group row to exist, so a user
				// whose UserGroupId has no UserGroup row passes the first check but gets a default
				// struct.
				_select_run_SQL = "SELECT ur.UserID,ur.UserName,ur.UserPassword,ur.UserClass,ur.LockUser,ur.UserGroup,ur.UserGroupId,gr.Html_Level,gr.Upload_Level,gr.ShengHe_Level,gr.MonthePlan_level FROM UserDB as ur,UserGroup as gr where ur.UserName = '" + _username +  "' and ur.UserPassword = '" + _userpassword +  "' and ur.UserGroupId=gr.UserGroupId ";
			}
			#endregion 2. 第一检测是否有此用户名
			#region 3. 检测操作 
			// The detail read and the login update happen only when the id lookup is not reported
			// empty; otherwise the default CheckUserState is returned.
			if(!Reader_UserName_IsEmpty(_selection_run_SQL,OleDbConn))
			{
				_checkresult = Reader_UserName_NormalUserRegInfo(_checkresult,_select_run_SQL);
				//执行的T-SQL语句
				string _up_run_SQL = "UPDATE UserDB set LastLogin='" + _true_Last_Login_Time + "',UserLastIP = '" + _user_host_IP + "' where  UserName= '" + _username +  "'" ;
				OleDbConn.Open();
				bool _check_is_ok = UpDataDo(_up_run_SQL,OleDbConn);
				OleDbConn.Close();
				if (_check_is_ok == false )
				{
					// A failed update is reported by writing text into the HTTP response, but the
					// user data already read is still returned.
					HttpContext.Current.Response.Write("用户登陆统计增加操作失败！");
				}
			}
			#endregion 3. 检测操作 
			return _checkresult;
		}
		///<summary>
		///注册用户
		///</summary>
		///<param name="_UserName">用户名</param>
		///<param name="_UserPassWord">密码</param>
		///<param name="_Question">提问</param>
		///<param name="_Answer">回答</param>
		//<param name="_UserEmail">电邮</param>
		//<param name="_UserClass">用户类别</param>
		public bool UserRegReturn(string _UserName,string _UserPassWord,string _Question,string _Answer,string _UserEmail,string _UserClass,bool _intusergrouplevel)
		{
			bool _check_is_ok =false;
			string _user_host_IP = HttpContext.Current.Request.UserHostAddress;
			// The same IP goes into both the registration and last-IP columns, and the same date
			// into both AddDate and LastLogin.
			string _true_Last_Login_Time = (DateTime.Now).ToShortDateString();
			var appConn=new OleDbConnection(_dbconnstring);//建立数据库连接
			string _sql_select_user="", _sql_insert_user="";
			_UserName = SqlString(_UserName);
			_UserPassWord = SqlString(_UserPassWord);
			_Question = SqlString(_Question);
			_Answer = SqlString(_Answer);
			_UserEmail = SqlString(_UserEmail);
			_UserClass = SqlString(_UserClass);
			#region 1. 检测用户状态
			_sql_select_user = "select UserName from UserDB where UserName= '" + _UserName + "'";
			#endregion 1. 检测用户状态
			#region 2. 拼接SQL建立用户T-SQL语句
			// The flag sets the group written into the row: true gives UserGroupID 5 and false
			// gives 1, each with a fixed group-name literal. The group name is stored in UserDB as
			// a copy, not looked up.
			if (_intusergrouplevel)
			{
				_sql_insert_user = "Insert into UserDB (UserName,UserPassword,UserClass,Quesion,Answer,UserEmail,LockUser,UserGroupID,UserGroup,UserRegIP,UserLastIP,AddDate,LastLogin) values ('"+_UserName+"','"+_UserPassWord+"','"+_UserClass+"','"+_Question+"','"+_Answer+"','"+_UserEmail+"',0,5,'校内一般用户','"+_user_host_IP+"','"+_user_host_IP+"','"+_true_Last_Login_Time+"','"+_true_Last_Login_Time+"')";
			}
			else
			{
				_sql_insert_user = "Insert into UserDB (UserName,UserPassword,UserClass,Quesion,Answer,UserEmail,LockUser,UserGroupID,UserGroup,UserRegIP,UserLastIP,AddDate,LastLogin) values ('"+_UserName+"','"+_UserPassWord+"','"+_UserClass+"','"+_Question+"','"+_Answer+"','"+_UserEmail+"',0,1,'普通用户','"+_user_host_IP+"','"+_user_host_IP+"','"+_true_Last_Login_Time+"','"+_true_Last_Login_Time+"')";
			}
			#endregion 2. 拼接SQL建立用户T-SQL语句
			#region 3. 检测操作 
			// The insert runs only when no user has this name. InsertDataDo's result is not
			// checked, so true means the name was free and the insert was issued.
			if(Reader_UserName_IsEmpty(_sql_select_user,appConn))
			{
				appConn.Open();
				InsertDataDo(_sql_insert_user,appConn);
				appConn.Close();
				_check_is_ok = true;
			}
			#endregion 3. 检测操作
			return _check_is_ok;
		}		
		/// <summary>
		/// 从数据库读取管理员用户信息的语句集
		/// </summary>
		/// <param name="checkresult">自定义返回的AdminUserInfo结构类型</param>
		/// <param name="_selectstring">T-SQL语句</param>
		/// <returns>AdminUserInfo结构值类型数据</returns>
		public  AdminUserInfo Reader_UserName_AdminUserRegInfo(AdminUserInfo checkresult,string _selectstring)
		{
			OleDbConnection _sqlconn = new OleDbConnection(_dbconnstring); 
			_sqlconn.Open();
			OleDbCommand _op_sqlcommand = new OleDbCommand(_selectstring,_sqlconn);
			OleDbDataReader _check_reader = _op_sqlcommand.ExecuteReader();
			// Only the first matching row is used. When no row matches, the struct passed in is
			// returned unchanged.
			if (_check_reader.Read())
			{
				checkresult.UserName = Convert.ToString(_check_reader["UserName"]);
				checkresult.TrueName = Convert.ToString(_check_reader["TrueName"]);
				checkresult.UserPassWord = Convert.ToString(_check_reader["PassWD"]);
				checkresult.OsKey = Convert.ToString(_check_reader["OsKey"]);
				checkresult.M_id = Convert.ToString(_check_reader["M_id"]);
				checkresult.TypeSelect = Convert.ToString(_check_reader["TypeSelect"]);
			}
			_check_reader.Close();
			_sqlconn.Close(); 
			return checkresult;
		}
		#endregion 2. 用户登陆及身份确认模块	
		#region 3. 用户组控制模块
		/// <summary>
		/// 读取用户组信息
		/// </summary>
		/// <param name="_usergroupid">用户GROUP ID</param>
		/// <returns>用户组信息</returns>
		public CheckUserState Reader_UserGroup(int _usergroupid)
		{
			CheckUserState _checkresult = new CheckUserState();
			string _selection_run_SQL = "";
			// The id is an int, so the query holds digits only. When no group matches, the struct
			// comes back with null fields.
			_selection_run_SQL = "select * from UserGroup where UserGroupId= " + _usergroupid + "";
			_checkresult = Reader_UserGroup_Info(_checkresult,_selection_run_SQL);
			return _checkresult;
		}
		/// <summary>
		/// 从数据库读取用户组信息的语句集
		/// </summary>
		/// <param name="checkresult">自定义返回的CheckUserState结构类型</param>
		/// <param name="_selectstring">T-SQL语句</param>
		/// <returns>CheckUserState结构值类型数据</returns>
		public  CheckUserState Reader_UserGroup_Info(CheckUserState checkresult,string _selectstring)
		{
			OleDbConnection _sqlconn = new OleDbConnection(_dbconnstring); 
			_sqlconn.Open();
			OleDbCommand _op_sqlcommand = new OleDbCommand(_selectstring,_sqlconn);
			OleDbDataReader _check_reader = _op_sqlcommand.ExecuteReader();
			// Only the group columns are copied; UserName, UserClass and LockUser keep their
			// default values.
			if (_check_reader.Read())
			{
				checkresult.UserGroup = Convert.ToString(_check_reader["UserGroup"]);
				checkresult.Html_Level = Convert.ToString(_check_reader["Html_Level"]);
				checkresult.Upload_Level = Convert.ToString(_check_reader["Upload_Level"]);
				checkresult.ShengHe_Level = Convert.ToString(_check_reader["ShengHe_Level"]);
				checkresult.MonthePlan_level = Convert.ToString(_check_reader["MonthePlan_level"]);
			}
			_check_reader.Close();
			_sqlconn.Close(); 
			return checkresult;
		}
		///<summary>
		///新增用户组
		///</summary>
		///<param name="_newusergroup">新用户组信息</param>
		///<returns>true为成功，false为失败</returns>
		public bool AddNew_UserGroup(CheckUserState _newusergroup)
		{
			bool _check_is_ok =false;
			_newusergroup.UserGroup = SqlString(_newusergroup.UserGroup);
			string _sql_select_user="select UserGroup from UserGroup where UserGroup= '" + _newusergroup.UserGroup + "'";
			var appConn=new OleDbConnection(_dbconnstring);//建立数据库连接
			string _sql_insert_user = "";
			#region 拼接SQL建立用户组T-SQL语句
			_sql_insert_user = "Insert into UserGroup (UserGroup,Html_Level,Upload_Level,ShengHe_Level,MonthePlan_level) values ('" + _newusergroup.UserGroup + "'," + System.Convert.ToInt32(_newusergroup.Html_Level) +"," + System.Convert.ToInt32(_newusergroup.Upload_Level) + "," + System.Convert.ToInt32(_newusergroup.ShengHe_Level) + ","+ System.Convert.ToInt32(_newusergroup.MonthePlan_level) +")";
			#endregion 拼接SQL建立用户组T-SQL语句
			#region 检测操作
			// Group names are kept unique: when any group already has this name, the insert is
			// skipped and false is returned.
			if(Reader_UserName_IsEmpty(_sql_select_user,appConn))
			{
				appConn.Open();
				InsertDataDo(_sql_insert_user,appConn);
				appConn.Close();
				_check_is_ok = true;
			}
			#endregion 检测操作
			return _check_is_ok;
		}
		///<summary>
		///编辑用户组
		///</summary>
		///<param name="_newusergroup">新用户组信息</param>
		///<param name="_selectusergroupid">选择修改的用户id号</param>
		public bool EditSelect_UserGroup(CheckUserState _newusergroup,int _selectusergroupid)
		{
			bool _check_is_ok =false;
			var appConn=new OleDbConnection(_dbconnstring);//建立数据库连接
			string _sql_query_user,_sql_update_user,_sql_update_user_db; 
			_newusergroup.UserGroup = SqlString(_newusergroup.UserGroup);
			// The duplicate check leaves out the group being edited, so saving a group under its
			// own name still succeeds.
			_sql_query_user="select * from UserGroup where (UserGroup= '" + _newusergroup.UserGroup + "' and UserGroupId <> " + _selectusergroupid + ")";
			_sql_update_user = "UPDATE UserGroup set UserGroup='" + _newusergroup.UserGroup + "',Html_Level=" + System.Convert.ToInt32(_newusergroup.Html_Level) +",Upload_Level=" + System.Convert.ToInt32(_newusergroup.Upload_Level) + ",ShengHe_Level=" + System.Convert.ToInt32(_newusergroup.ShengHe_Level) + ",MonthePlan_level=" + System.Convert.ToInt32(_newusergroup.MonthePlan_level) +" where UserGroupId = " + _selectusergroupid + "";
			// UserDB keeps its own copy of the group name, so a rename has to update both tables;
			// both updates run on one open connection and their results are not checked.
			_sql_update_user_db = "UPDATE UserDB set UserGroup='" + _newusergroup.UserGroup + "' where UserGroupId = " + _selectusergroupid + "";
			if(Reader_UserName_IsEmpty(_sql_query_user,appConn))
			{
				appConn.Open();
				UpDataDo(_sql_update_user,appConn);
				UpDataDo(_sql_update_user_db,appConn);
				appConn.Close();
				_check_is_ok = true;
			}
			return _check_is_ok;
		}
		///<summary>
		///删除用户组
		///</summary>
		///<param name="_selectusergroupid">选择修改的用户id号</param>
		public bool DelSelect_UserGroup(int _selectusergroupid)
		{
			bool _check_is_ok =false;
			var appConn=new OleDbConnection(_dbconnstring);//建立数据库连接
			string _sql_query_user;
			string _sql_delete_user;
			// Deletion is refused while any UserDB row still refers to this group id.
			_sql_query_user = "select UserGroup from UserDB where UserGroupId = " + _selectusergroupid;
			_sql_delete_user = "Delete From UserGroup where UserGroupId = " + _selectusergroupid;
			if(Reader_UserName_IsEmpty(_sql_query_user,appConn))
			{
				appConn.Open();
				UpDataDo(_sql_delete_user,appConn);
				appConn.Close();
				_check_is_ok = true;
			}
			return _check_is_ok;
		}
		#endregion 3. 用户组控制模块
		#region 4.用户管理模块
		///<summary>
		///修改用户信息
		///</summary>
		///<param name="_newusergroup">修改的新用户信息</param>
		///<param name="_selectuserid">用户信息id</param>
		///<param name="_selectusergroupid">用户组ID号</param>
		///<param name="_newuserpass">新密码</param>
		public bool EditSelect_UserId(CheckUserState _newusergroup,int _selectuserid,int _selectusergroupid,string _newuserpass )
		{
			bool _check_is_ok = false;
			string _sql_update_user = "";
			var OleDbConn=new OleDbConnection(_dbconnstring);
			_newusergroup.UserName = SqlString(_newusergroup.UserName);
			_newusergroup.UserGroup = SqlString(_newusergroup.UserGroup);
			_newusergroup.UserClass = SqlString(_newusergroup.UserClass);
			// The edited user is left out of the check, so keeping the same name passes.
			string _sql_user_query = "select * from UserDB where (UserName= '" + _newusergroup.UserName + "' and UserId <> " + _selectuserid + ")";
			// Only a non-empty new password is run through md5_screat_string and written; an empty
			// one leaves the UserPassWord column untouched.
			if (_newuserpass !="")
			{
				var _is_string = new StringClass();
				_newuserpass =_is_string.md5_screat_string(_newuserpass);
				_sql_update_user = "UPDATE UserDB set UserName='" + _newusergroup.UserName + "',UserGroup='" + _newusergroup.UserGroup + "',UserClass='" + _newusergroup.UserClass + "',UserGroupID=" + _selectusergroupid + ",LockUser=" + System.Convert.ToInt32(_newusergroup.LockUser) + ",UserPassWord='" + _newuserpass + "' where UserId = " + _selectuserid + "";
			}
			else
			{
				_sql_update_user = "UPDATE UserDB set UserName='" + _newusergroup.UserName + "',UserGroup='" + _newusergroup.UserGroup + "',UserClass='" + _newusergroup.UserClass + "',UserGroupID=" + _selectusergroupid + ",LockUser=" + System.Convert.ToInt32(_newusergroup.LockUser) + " where UserId = " + _selectuserid + "";
			}
			if (Reader_UserName_IsEmpty(_sql_user_query,OleDbConn))
			{
				OleDbConn.Open();
				UpDataDo(_sql_update_user,OleDbConn);
				OleDbConn.Close();
				_check_is_ok = true;
			}
			return _check_is_ok;
		}
		/// <summary>
		/// 通过用户UserID从数据库内删除用户信息
		/// </summary>
		/// <param name="_user_select_id">用户UserID</param>
		/// <returns>true成功操作，false失败操作</returns>
		public bool DelSelect_UserDB(int _user_select_id)
		{
			bool _check_is_ok = false;
			var OleDbConn=new OleDbConnection(_dbconnstring);
			string _sql_user_delete = "Delete From UserDB where UserId = " + _user_select_id;
			// No existence check comes first: the delete always runs, and true is returned
			// whenever it does not throw.
			OleDbConn.Open();
			UpDataDo(_sql_user_delete,OleDbConn);
			OleDbConn.Close();
			_check_is_ok = true;
			return _check_is_ok;
		}
		#endregion 4.用户管理模块
	}
}
