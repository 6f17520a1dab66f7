/*
 * Declares the value types that carry administrator, article, user-state and counter data between
 * the service classes and their callers, plus the enums for database kind, article operation,
 * language and log kind. The structs only hold fields and have no behaviour. Because they are
 * value types, they are copied on assignment and when passed as arguments, so a method that fills
 * one must return it, as the user readers in this namespace do.
 */
using System;
namespace melranor.article.twotipclass
{
	/// <summary>
	/// 管理员用户信息
	/// </summary>
	public struct AdminUserInfo
	{
		public string UserName;
		public string TrueName;
		/// <summary>
		/// The admin reader fills UserPassWord from the PassWD column; the other fields are read
		/// from ArticleAdmin columns with the same names.
		/// </summary>
		public string UserPassWord;
		public string OsKey;
		public string M_id;
		public string TypeSelect;
	}
	/// <summary>
	/// 文章新增信息
	/// </summary>
	public struct ArticleAddInfo
	{
		public int ArticleNewsId;
		public string ArticleTitle;
		public string ArticleContent;
		public int ArticleTypeId;
		public int ArticleNclassId;
		public string ArticleTypeName;
		public int ArticleZhuanTiId;
		public string ArticleAuthor;
		public int ArticleTuiJian;
		public string ArticleNfrom;
		public int ArticleShengHe;
		public string ArticleAboutKey;
		public string ArticleAddAuthor;
		public string ArticlePicUrl;
		public int ArticlePicChk;
		public string ArticleCheckPeople;
		public string ArticleDateAndTime;
		public int ArticleShtml_Y;
		public string ArticleShtmlUrl;
	}
	/// <summary>
	/// 文章显示信息
	/// </summary>
	public struct ArticleListView
	{
		public bool ArticleBool;
		public int ArticleNewsId;
		public string ArticleTitle;
		public string ArticleContent;
		public int ArticleTypeId;
		public int ArticleNclassId;
		public string ArticleNclassName;
		public string ArticleTypeName;
		public int ArticleZhuanTiId;
		public string ArticleZhuanTiName;
		public string ArticleAuthor;
		public int ArticleTuiJian;
		public string ArticleNfrom;
		public int ArticleShengHe;
		public string ArticleAboutKey;
		public int ArticleHits;
		public string ArticleAddAuthor;
		public string ArticlePicUrl;
		public int ArticlePicChk;
		public string ArticleCheckPeople;
		public string ArticleDateAndTime;
		public int ArticleShtml_Y;
		public string ArticleShtmlUrl;
	}
	/// <summary>
	/// 用户状态信息
	/// </summary>
	public struct CheckUserState
	{
		public string UserName;
		public string UserGroup;
		public string UserClass;
		/// <summary>
		/// LockUser is the only integer field. The four level fields are strings, and the group add
		/// and edit code runs them through Convert.ToInt32 before writing SQL, so they must hold
		/// numeric text or be null, which becomes 0.
		/// </summary>
		public int LockUser;
		public string Html_Level;
		public string Upload_Level;
		public string ShengHe_Level;
		public string MonthePlan_level;
	}
	/// <summary>
	/// 计数器信息
	/// </summary>
	public struct CounterInfo
	{
		public int TotalCount;
		public int TodayCount;
		public int OutTodayCount;
		public int InsideTodayCount;
		public int YesterdayCount;
		public int ThisMonthCount;
		public int LastMonthCount;
		public DateTime TodayDateTime;
	}
	/// <summary>
	/// 数据库类型
	/// </summary>
	public enum DataBaseType : int
	{
		/// <summary>
		/// The explicit underlying values let these enums be stored or compared as plain integers.
		/// </summary>
		SQL = 0,
		OleDb = 1,
	}
	/// <summary>
	/// 文章操作类型
	/// </summary>
	public enum DoArticleType : int
	{
		AddNews = 0,
		EditNews = 1,
	}
	/// <summary>
	/// 程序语言类型
	/// </summary>
	public enum LanguageType : int
	{
		Normal = 0,
		VB = 1,
		JAVASCRIPT = 2,
		CSharp = 3,
		DLEPHI = 4,
		HTML = 5,
		C = 6,
		CSS = 7,
		JAVA = 8,
		JSP = 9,
		ASP = 10,
		PHP = 11,
	}
	/// <summary>
	/// 日志类型
	/// </summary>
	public enum LogType : int
	{
		User = 0,
		System = 1,
	}
}
