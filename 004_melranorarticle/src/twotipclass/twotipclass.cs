/*
 * Declares the shared data shapes and contracts of an ASP.NET article site: an enum of password
 * character sets, value structs for code-language, article-detail and user records, and interfaces
 * covering strings, XML code records, users, IP addresses, articles, counters, system info and
 * files. Nothing here has behaviour; implementing classes supply it. The structs are value types,
 * so every assignment or by-value argument copies them, and a callee's changes to a passed record
 * do not reach the caller.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Text;

using System.Collections;            //导入集合类

namespace melranor.article.twotipclass
{
	 /// <summary>
	 /// As the first member, NumberPass has the value 0, so an unset Passtype field or a
	 /// default(Passtype) reads as NumberPass; reordering the members changes every stored numeric
	 /// value.
	 /// </summary>
	 public enum Passtype
	{
		NumberPass,
		SpeCharPass,
		UpStringPass,
		LowStringPass,
		UpStringNumberPass,
		LowStringNumberPass,
		UpLowStrNumPass,
		AllCharPass
	}

	/// <summary>
	/// The same record type appears as the return of SelectRecorder and as a parameter of
	/// AddWriteRecorder and TransFormLanguageText; when it is passed by value, a callee that edits
	/// it edits only its own copy.
	/// </summary>
	public struct ProgramCodeInfo
	{
		public int 		LanguageID;
		public string 	LanguageName;     
		public string 	LanguageKeyWord;
		public string	LanguagePropertiesWord;
		public string	LanguageContent;
	}

	/// <summary>
	/// In a default instance every int field is 0 and every string is null, so ArticleShtml_Y
	/// starts at 0 unless it is set.
	/// </summary>
	public struct TransForArticleDetail
	{
		public int ArticleNewsId;
		public int ArticleTypeId;
		public int ArticleNclassId;
		public string ArticleNclassName;
		public string ArticleTypeName;
		public int ArticleZhuanTiId;
		public string ArticleZhuanTiName;
		public string ArticleAboutKey;
		public int ArticleShtml_Y;//看是不是静态的n,y，默认是否
		public string ArticleShtmlUrl;
	}

	/// <summary>
	/// The fields mix string and int; in a default instance the strings are null rather than empty,
	/// and the ints, such as LockUser and UserGroupId, are 0.
	/// </summary>
	public struct NormalUserInfo
	{
		public string 	UserName;
		public string 	UserPassWord;		
		public string	Quesion;
		public string	Answer;
		public string	UserEmail;
		public string	UserClass;
		public string	Sign;
		public string	Sex;
		public string	HomePage;
		public string	AddDate;
		public string	Face;
		public int		Width;
		public int		Height;		
		public string	LastLogin;	
		public int	 	LockUser;	
		public string	UserGroup;
		public int	 	UserGroupId;	
		public string	BirthDay;
		public int		OICQ;	
		public int		ICQ;	
		public string	MSN;
		public string	UserLastIP;	
		public string	UserPhoto;
		public string	UserInfo;	
	}
	/// <summary>
	/// These six fields repeat the first six fields of NormalUserInfo, and this is the type
	/// iUserClass.UserReg accepts.
	/// </summary>
	public struct NormalUserRegInfo
	{
		public string	UserName;	
		public string	UserPassWord;				
		public string	Quesion;	
		public string	Answer;
		public string	UserEmail;
		public string	UserClass;
	}
}


namespace melranor.article.twotipclass //接口_定义声明
{
	/// <summary>
	/// The four colour members are set-only, so an implementation can be configured with them but
	/// callers cannot read the colours back through this interface.
	/// </summary>
	public interface  iStringClass
	{			 
		String day2string();
		/// <summary>
		/// Overload of day2string that takes the moment to format explicitly, while the
		/// parameterless form chooses its own time.
		/// </summary>
		String day2string(DateTime currenttime);
		byte[] convert2bytearray(string strinput); 
		string md5_screat_string(string _string_temp);
		string changechr(string str); 
		string StringChangeSql(string str); 
		string SqlChangeString(string str); 
        string Randomstring(int intnum);
		string	RandomFileName(int _intnumber);
		string GetWordTrueLength(string strChinese,int lenMaxWord);
		Color SetKeyTextColor{set;}
		Color SetPropertyTextColor{set;}
		Color SetValueTextColor{set;}
		Color SetCommentTextColor{set;}
		string TransFormLanguageText(string _tempstringinput ,LanguageType _language,ProgramCodeInfo returnstring);
	}


	/// <summary>
	/// Both path members are set-only; records move in and out only as ProgramCodeInfo values
	/// selected by a language-name string.
	/// </summary>
	public interface iXmlCodeClass
	{		
		string SetCodeXmlDocumentFile{set;}
		string SetCodeXmlSchemaFile{set;}
		ProgramCodeInfo SelectRecorder(string _selectlangeagename);
		void AddWriteRecorder(ProgramCodeInfo returnstring);
	}



	/// <summary>
	/// AddUser_UserClass and AddUser_UserGroup take a Web Forms DropDownList, so any implementation
	/// is bound to System.Web.UI controls.
	/// </summary>
	public interface  iUserClass    //用户类处理
	{	     
		string SetDBConnstring{set;}
		string SetLogXmlDocument{set;}
         void AddUser_UserClass(System.Web.UI.WebControls.DropDownList menunclass);
         void AddUser_UserGroup(System.Web.UI.WebControls.DropDownList menunclass); 
		bool GetUserLoginCheck();
		bool GetUserCookies();		
		CheckUserState Getuserinfo(int _userid);
		CheckUserState CheckUserLogin(string username, string userpassword);
		bool UserReg(NormalUserRegInfo userreg,bool _intusergrouplevel);					
		AdminUserInfo CheckAdminUserLogin(string username,string userpassword);
		CheckUserState UserGroupInfo(int _usergroupid);
		bool AddNewUserGroup(CheckUserState _newusergroup);
		bool EditSelectUserGroup(CheckUserState _newusergroup,int _selectusergroupid);
		bool DelSelect_UserGroup(int _selectusergroupid);
		bool EditSelectUserId(CheckUserState _newusergroup,int _selectuserid,int _selectusergroupid,string _newuserpass);
		bool DelSelectUserDB(int _user_select_id);
	}


	/// <summary>
	/// IpAddressChangeToTrueAddress takes and returns strings, while ChangeIpAdressToInt64 returns
	/// a 64-bit long rather than an int.
	/// </summary>
	public interface  iAddressClass    //IP地址类处理
	{
		string SetDBConnstring{set;}
		long ChangeIpAdressToInt64 (string strinputip);
		bool CheckCharIsNumber(string strtempstr);
		string IpAddressChangeToTrueAddress(string _ipaddress);
	}


	/// <summary>
	/// Bulid_Pading has three overloads: two take a DataGridPading and differ only by the trailing
	/// bool, and the one taking a plain DataGrid always requires that bool. A call without the bool
	/// therefore resolves to the first overload.
	/// </summary>
	public interface  iArticleClass		//文章处理
	{	 
		string SetDBConnstring{set;}
		string SetLogXmlDocument{set;}
		string SetLogXmlSchema{set;}
		void Addarticle_Sort(System.Web.UI.WebControls.DropDownList menunclass,string getway);
		void AdminMenu(System.Web.UI.WebControls.DropDownList menunclass,string typeselectnclass,string typeselecttype);
		void Addarticle_Zhuanti(System.Web.UI.WebControls.DropDownList menunclass);
		ArticleListView GetArticle_View(int _newsid,bool _action);
		bool AddArticle_Record(ArticleAddInfo _addarticleinfo,bool _action,DoArticleType _doaction);		
		void Bulid_Pading(melranor.article.Components.DataGridPading _padingname,string _selectdatatablename,string _tempselectstring);
		void Bulid_Pading(melranor.article.Components.DataGridPading _padingname,string _selectdatatablename,string _tempselectstring,bool _savecache);
		void Bulid_Pading(System.Web.UI.WebControls.DataGrid _padingname,string _selectdatatablename,string _tempselectstring,bool _savecache);
		string Select_filed_from_Type(int tem_id,string _filed);
		bool InactiveArticle_Publiced_ID(int _newsid,string _htmlpath);
		bool DeleteArticle_Publiced_ID(int _newsid,string _htmlpath,bool _publicbool);
		bool PublicArticle_ID(int _newsid,string _publicpeople,string _htmlpath);
		bool AddNew_Edit_AdminUser(string _selectstring,string _add_edit_string);
		bool DelSelectAdminUser(int _user_select_id);
		string DelSelectZhuanTi(int _zhuanti_select_id);
		bool DeleteDBRecoder(string _selectstring,string _del_string);
		bool OneSelect_doDBRecoder(string _selectstring);		
	}
	

	public interface  iCounterClass	 //累计处理
	{	 
		string SetDBConnstring{set;}
		CounterInfo GetWebCurrentCounter();
		void AddWebCurrentCounter(bool iptonum);
	}
	
	/// <summary>
	/// Log_Add_cache takes four strings in a fixed title, name, message, IP order, and a caller
	/// swapping them is not caught by the compiler.
	/// </summary>
	public interface  iSystemClass	//系统信息
	{
		string SetDBConnstring{set;}
		string SetLogXmlDocument{set;}
		string SetLogXmlSchema{set;}
		void GetWebSystemInfo(string[] _applicationkeyvalue);
		void Log_Add_cache(string _log_title,string _log_name,string _log_message,string _log_IP);
	}


	/// <summary>
	/// Most members are set-only configuration, while the get-only members, such as the message,
	/// size and name getters, expose the results of a call to FileUpload or AddSealTextImages.
	/// </summary>
	public interface iFileDoClass	//文件处理
	{
		string SetAllowFileUpLoadType{set; }
		int SetAllowFileUpLoadSize{set; }
		string SetFileDoTempPath{set;}
		string SetWebSiteUrl{set;}
		string SetFileUpLoadPath{set;}
		string GetDirectoryAndFileMessage{get;}
		string 	GetUploadFileMessage{get;}	//对文件上传操作的一些信息
		//加水印定义
		string	SetImageSealText{set ;}//图片文字标记
		float	SetImageSealTextLocationX{set ;}//文字位置 X
		float	SetImageSealTextLocationY{set ;}//文字位置 Y
		string	SetImageSealPic{set ;}//图片标记。
		System.Drawing.StringFormatFlags SetImageSealFontFormatFlags {set;}
		System.Drawing.Font SetImageSealFont{set;}	//文字样式
		System.Drawing.Color SetImageSealFontColor{set;}//文本颜色
		string Getimagefiletype{get;} //图片类型

		//属性定义 --------------------------
		int GetUploadsize{get;}		//上传文件大小
		string GetUploadFileName{get;} //上传文件名
		string SetUploadFileName{ set;}		//设置文件名
		int SetimageWidth{set;}//设置宽度
		int SetimageHeight{set;}//设置高度
		double SetimageZoomRate{set;}	//设置比例缩放
		string Setfilepassword{set;}	//上传文件的口令
		bool FileUpload(HttpPostedFile _postedFile);//文件上传操作

		//图像加载文字或图片
		bool AddSealTextImages(HttpPostedFile _postedFile,bool _boolresize,bool _booladdsealtext,bool _booladdsealpic);//图片是否等比缩放resampling

        //返回目录或文件
        DataView ShowDirectoryAndFile(string _webmanagefilepath);
        /// <summary>
        /// Returns a StringBuilder rather than a string, so the caller receives a mutable buffer it
        /// can append to before converting it.
        /// </summary>
        System.Text.StringBuilder ShowFileContent(string _webshowfilepath);

	}
}
