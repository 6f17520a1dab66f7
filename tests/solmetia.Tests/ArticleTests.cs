/*
 * Drives the article class against a fresh database from SiteDatabase: each test seeds a category,
 * adds articles through AddArticle_Record and reads them back with GetArticle_View. The first test
 * walks one article through publish, unpublish and delete, and the second checks that an edit
 * rewrites a row instead of adding one.
 */
using System;
using System.Web.UI.WebControls;
using melranor.article.twotipclass;
using Xunit;

namespace solmetia.Tests
{
	public class ArticleTests
	{
		static ArticleAddInfo Article(string title)
		{
			ArticleAddInfo info = new ArticleAddInfo();
			info.ArticleTitle = title;
			// The apostrophe and the markup let the later read-back check that the content
			// survives storage unchanged.
			info.ArticleContent = "it's <b>content</b>";
			info.ArticleTypeId = 1;
			info.ArticleAuthor = "author";
			info.ArticleNfrom = "here";
			info.ArticleAboutKey = "key";
			info.ArticleAddAuthor = "admin";
			info.ArticlePicUrl = "";
			return info;
		}

		[Fact]
		public void Articles_AddViewPublishUnpublishDelete()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iArticleClass a = site.Articles();
				// The test inserts only the type row, so the class name checked below comes from
				// the seeded script.
				Assert.True(a.OneSelect_doDBRecoder("Insert into type (type,nclassid) values ('国内',1)"));
				Assert.True(a.AddArticle_Record(Article("published"), true, DoArticleType.AddNews));
				// The false flag stores the article as pending, which shows as ArticleShengHe 1
				// and hides it from the view called with true.
				Assert.True(a.AddArticle_Record(Article("pending"), false, DoArticleType.AddNews));

				ArticleListView first = a.GetArticle_View(1, true);
				Assert.True(first.ArticleBool);
				Assert.Equal("published", first.ArticleTitle);
				Assert.Equal("it's <b>content</b>", first.ArticleContent);
				Assert.Equal("国内", first.ArticleTypeName);
				Assert.Equal("新闻中心", first.ArticleNclassName);
				Assert.Equal(0, first.ArticleHits);
				// The first view reports 0 hits and the second reports 1, so a view with true adds
				// its hit after the count is read.
				Assert.Equal(1, a.GetArticle_View(1, true).ArticleHits);

				Assert.False(a.GetArticle_View(2, true).ArticleBool);
				Assert.Equal(1, a.GetArticle_View(2, false).ArticleShengHe);
				// The folder string ends with a slash because it is handed over as a directory
				// prefix.
				Assert.True(a.PublicArticle_ID(2, "checker", site.Folder + "/"));
				ArticleListView second = a.GetArticle_View(2, true);
				Assert.True(second.ArticleBool);
				Assert.Equal("checker", second.ArticleCheckPeople);

				Assert.True(a.InactiveArticle_Publiced_ID(1, site.Folder + "/"));
				Assert.False(a.GetArticle_View(1, true).ArticleBool);
				Assert.True(a.DeleteArticle_Publiced_ID(1, site.Folder + "/", true));
				Assert.False(a.GetArticle_View(1, false).ArticleBool);

				Assert.StartsWith("Wrong|", a.DelSelectZhuanTi(99));

				DataGrid grid = new DataGrid();
				// By now the first article is deleted and the second is published, so exactly one
				// row matches.
				a.Bulid_Pading(grid, "search", "select newsid,title from article where shenghe=2", false);
				Assert.Single(grid.Items);
			}
		}

		[Fact]
		public void Articles_EditUpdatesInPlace()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iArticleClass a = site.Articles();
				a.OneSelect_doDBRecoder("Insert into type (type,nclassid) values ('国内',1)");
				a.AddArticle_Record(Article("old"), true, DoArticleType.AddNews);
				ArticleAddInfo edit = Article("new");
				edit.ArticleNewsId = 1;
				edit.ArticleShengHe = 2;
				Assert.True(a.AddArticle_Record(edit, true, DoArticleType.EditNews));
				Assert.Equal("new", a.GetArticle_View(1, true).ArticleTitle);
				// A second row would exist if EditNews had inserted instead of updating row 1.
				Assert.False(a.GetArticle_View(2, false).ArticleBool);
			}
		}
	}
}
