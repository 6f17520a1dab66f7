/*
 * Implements the user account operations: it fills dropdowns of user classes and groups, checks
 * the login state of the current request, logs in users and administrators, registers users, and
 * manages groups and user records. Most methods pass straight through to UserClassBase. Before
 * they do, the login and registration methods run the user name through StringClass.changechr and
 * the password and answer through md5_screat_string, so the base class only ever sees those
 * transformed values. Both login-state checks first reset the session key userlogin_state to false
 * and set it to true only on success, so a failed check never leaves an earlier true in place.
 */
using System.Data;
using System.Data.OleDb;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.Security;
using System.Web.Caching;
namespace melranor.article.twotipclass
{
	/// <summary>
	/// 用户类
	/// </summary>
	internal sealed class UserClass:UserClassBase,iUserClass
	{
		#region 1. 数据库综合语句操作程序
		/// <summary>
		/// 通过DropDownList控件绑定IUserClass类的用户SQL语句集
		/// </summary>
		/// <param name="menunclass">DropDownList对象</param>
		public void AddUser_UserClass(DropDownList menunclass)
		{
			// A cached DataView under the key userclass is reused when present; on a miss the
			// query runs through DropDownList_bind, which is given the same cache key.
			DataView _tempDataView = (DataView)HttpContext.Current.Cache["userclass"];
			if (_tempDataView == null)
			{
				string _tempsql= "select * from UserClass";
				menunclass.DataSource=DropDownList_bind(_tempsql,"userclass","一般用户","一般用户","UserClassName","UserClassName",true);
			}
			else
			{
				menunclass.DataSource=_tempDataView;
			}
			// Whether it came from the cache or from DropDownList_bind, the source must expose
			// columns named text and value, because the list binds to those names whatever the
			// underlying tables call their columns.
			menunclass.DataTextField="text";
			menunclass.DataValueField="value";
			menunclass.DataBind();
		}
		/// <summary>
		/// 通过DropDownList控件绑定IUserClass类的用户组SQL语句集
		/// </summary>
		/// <param name="menunclass">DropDownList对象</param>
		public void AddUser_UserGroup(DropDownList menunclass)
		{
			DataView _tempDataView = (DataView)HttpContext.Current.Cache["DropUserGroup"];
			if (_tempDataView == null)
			{
				string _tempsql= "select * from UserGroup";
				menunclass.DataSource=DropDownList_bind(_tempsql,"DropUserGroup","","所属组名","UserGroupId","UserGroup",true);
			}
			else
			{
				menunclass.DataSource=_tempDataView;
			}
			menunclass.DataTextField="text";
			menunclass.DataValueField="value";
			menunclass.DataBind();
		}
		/// <summary>
		/// 从数据库获得用户信息
		/// </summary>
		/// <param name="_userid">用户ID</param>
		/// <returns>返回用户信息</returns>
		public CheckUserState Getuserinfo(int _userid)
		{
			// The id is an int, so only digits are concatenated into the SQL. The join requires a
			// matching UserGroup row; without one, no row comes back and the result is a default
			// CheckUserState with null strings and LockUser 0.
			string  _selection_run_SQL = "SELECT ur.UserID,ur.UserName,ur.UserClass,ur.LockUser,ur.UserGroup,ur.UserGroupId,gr.Html_Level,gr.Upload_Level,gr.ShengHe_Level,gr.MonthePlan_level FROM UserDB as ur,UserGroup as gr where ur.UserID= " + _userid + " and ur.UserGroupId=gr.UserGroupId ";
			return Reader_UserName_NormalUserRegInfo(new CheckUserState(),_selection_run_SQL);
		}
		#endregion 1. 数据库综合语句操作程序
		#region 2. 用户登陆及身份确认模块
		/// <summary>
		///当用户不是通过网站登陆，直接通过使用URL路径登陆时检测使用
		/// </summary>
		/// <returns>true 或 false</returns>
		public bool GetUserLoginCheck()
		{
			HttpContext.Current.Session["userlogin_state"]=false;
			bool _boolean_state_userlogin=false;
			if(HttpContext.Current.User.Identity.IsAuthenticated)
			{
				FormsIdentity _temp_identity = (FormsIdentity) HttpContext.Current.User.Identity;
				// An authenticated identity with an empty name still counts as not logged in.
				if (_temp_identity.Name !="" )
				{
					HttpContext.Current.Session["userlogin_state"]=true;
					_boolean_state_userlogin=true;
				}
			}
			return _boolean_state_userlogin;
		}
		/// <summary>
		///当用户不是通过网站登陆，直接通过使用URL路径登陆时检测使用
		/// </summary>
		/// <returns>true 或 false</returns>
		public bool GetUserCookies()
		{
			HttpContext.Current.Session["userlogin_state"]=false;
			bool _boolean_state_userlogin=false;
			// Both conditions are required: the UserInfo cookie must exist, and its UserName value
			// must equal the authenticated identity's name. A cookie naming a different user
			// leaves the result false.
			if (HttpContext.Current.Request.Cookies["UserInfo"] == null)
			{
				_boolean_state_userlogin = false;
			}
			else if (HttpContext.Current.User.Identity.IsAuthenticated && HttpContext.Current.Request.Cookies["UserInfo"]["UserName"]==HttpContext.Current.User.Identity.Name)
			{
				HttpContext.Current.Session["userlogin_state"]=true;
				_boolean_state_userlogin=true;
			}
			return _boolean_state_userlogin;
		}
		///<summary>
		///读取用户密码后，开始检测用户名密码方法
		///</summary>
		///<param name="username">用户名</param>
		///<param name="userpassword">用户密码</param>
		///<returns>返回检测成功或失败都是入表，如果正确要做修改</returns>
		public CheckUserState CheckUserLogin(string username,string userpassword)
		{
			var _is_string = new StringClass();//建立字符串处理类
			string _trueusername =_is_string.changechr(username);
			// Only the transformed values reach the base class. A match there also records the
			// login date and IP; a miss returns a default struct whose UserName is null.
			string _truepassword =_is_string.md5_screat_string(userpassword);
			return Reader_UserName_CheckUserState(_trueusername,_truepassword);
		}
		///<summary>
		///用户注册方法
		///</summary>
		///<param name="userreg">传进的用户注册信息变量</param>
		public bool UserReg(NormalUserRegInfo userreg,bool _intusergrouplevel)
		{
			bool _check_is_ok = false;
			var _is_string = new StringClass();
			string _trueusername = _is_string.changechr(userreg.UserName);
			string _truepassword = _is_string.md5_screat_string(userreg.UserPassWord);
			// The question, email and user class are passed on unchanged; the base class escapes
			// quotes in all of them before it builds the insert.
			string _truequestion = userreg.Quesion;
			string _trueanswer = _is_string.md5_screat_string(userreg.Answer);
			string _trueemail = userreg.UserEmail;
			string _trueuserclass = userreg.UserClass;
			// The flag selects which group the new user is inserted into. The result is false when
			// the name is already taken.
			_check_is_ok = UserRegReturn(_trueusername,_truepassword,_truequestion,_trueanswer,_trueemail,_trueuserclass,_intusergrouplevel);
			return _check_is_ok;
		}
		///<summary>
		///从数据库读取管理员信息
		///</summary>
		///<param name="username">用户名</param>
		///<param name="userpassword">用户密码</param>
		///<returns>AdminUserInfo类型</returns>
		public  AdminUserInfo CheckAdminUserLogin(string username,string userpassword)
		{
			AdminUserInfo _checkresult;
			_checkresult =new AdminUserInfo();
			string _selection_run_SQL = "";
			username = SqlString(username);
			// The value from md5_screat_string is escaped as well. If it comes back empty or null,
			// the lookup below matches on user name alone.
			userpassword = SqlString(new StringClass().md5_screat_string(userpassword));
			if (userpassword =="" || userpassword == null)
			{
				_selection_run_SQL = "select * from ArticleAdmin where UserName= '" + username + "'";
			}
			else
			{
				_selection_run_SQL = "select * from ArticleAdmin where UserName= '" + username + "' and PassWD = '" + userpassword +  "'";
			}
			// When no row matches, every field of the returned struct stays null.
			_checkresult =Reader_UserName_AdminUserRegInfo(_checkresult,_selection_run_SQL);
			return _checkresult;
		}
		#endregion 2. 用户登陆及身份确认模块
		#region 3. 用户组控制模块
		/// <summary>
		/// 得到用户组信息
		/// </summary>
		/// <param name="_usergroupid">用户组ID</param>
		/// <returns>用户组信息</returns>
		public CheckUserState UserGroupInfo(int _usergroupid)
		{
			return Reader_UserGroup(_usergroupid);
		}
		/// <summary>
		/// 新建用户组，增加用户组
		/// </summary>
		/// <param name="_newusergroup">新用户组信息</param>
		/// <returns>true 或 false</returns>
		public bool AddNewUserGroup(CheckUserState _newusergroup)
		{
			// Returns false without inserting when a group with the same name already exists.
			return AddNew_UserGroup(_newusergroup);
		}
		///<summary>
		///编辑用户组
		///</summary>
		///<param name="_newusergroup">新用户组信息</param>
		///<param name="_selectusergroupid">选择修改的用户id号</param>
		///<returns>true 或 false</returns>
		public bool EditSelectUserGroup(CheckUserState _newusergroup,int _selectusergroupid)
		{
			// Returns false when a group with a different id already has the new name. On success,
			// the new name is also written into every UserDB row of that group.
			return EditSelect_UserGroup(_newusergroup,_selectusergroupid);
		}
		///<summary>
		///删除用户组
		///</summary>
		///<param name="_selectusergroupid">选择修改的用户id号</param>
		///<returns>true 或 false</returns>
		public bool DelSelectUserGroup(int _selectusergroupid)
		{
			// Returns false while any user still belongs to the group, so members must be moved or
			// deleted first.
			return DelSelect_UserGroup(_selectusergroupid);
		}
		#endregion 3. 用户组控制模块
		#region 4. 用户管理模块
		///<summary>
		///修改用户信息
		///</summary>
		///<param name="_newusergroup">修改的新用户信息</param>
		///<param name="_selectuserid">用户信息id</param>
		///<param name="_selectusergroupid">用户组ID号</param>
		///<param name="_newuserpass">新密码</param>
		///<returns>true 或 false</returns>
		public bool EditSelectUserId(CheckUserState _newusergroup,int _selectuserid,int _selectusergroupid,string _newuserpass )
		{
			// An empty new password keeps the stored one; any other value is run through
			// md5_screat_string before it is saved. Returns false when another user already has
			// the new name.
			return EditSelect_UserId(_newusergroup,_selectuserid,_selectusergroupid,_newuserpass);
		}
		/// <summary>
		/// 通过用户UserID从数据库内删除用户信息
		/// </summary>
		/// <param name="_user_select_id">用户UserID</param>
		/// <returns>true成功操作，false失败操作</returns>
		public bool DelSelectUserDB(int _user_select_id)
		{
			// Reports true whenever the delete runs without throwing, even if no row had that id.
			return DelSelect_UserDB(_user_select_id);
		}
		#endregion 4. 用户管理模块
	}
}
