/*
 * Declares the layout and ranking options used by the article display components, and a struct
 * whose string and int arrays describe the key field and the columns of a paged list.
 */
namespace melranor.article.Components
{
	/// <summary>
	/// 新闻排列方式
	/// </summary>
	public enum NewsStyle : int
	{
		默认排列 = 0,
		单列排列 = 1,
		双列排列 = 2,
		单行排列 = 3,
	}
	/// <summary>
	/// 分页显示设定信息
	/// </summary>
	public struct PadingPageInfo
	{
		public string PadingDataKeyFiled;
		public string[] PadingColumnHeaderName;
		public string[] PadingColumnItemFiled;
		public string[] PadingColumnUrlName;
		public string[] PadingColumnUrlExpress;
		public int[] PadingColumnWidth;
	}
	/// <summary>
	/// 排行显示方向
	/// </summary>
	public enum TopStyle : int
	{
		None = 0,
		Horizontal = 1,
		Vertical = 2,
	}
	/// <summary>
	/// 排行显示类型
	/// </summary>
	public enum TopType : int
	{
		News = 1,
		Pic = 2,
		Content = 3,
		Hot = 4,
		AboutKey = 5,
		BestNews = 6,
		All = 7,
	}
}
