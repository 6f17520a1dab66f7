using System;
using System.Diagnostics;
using System.IO;
using System.Web;
using melranor.article.twotipclass;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace solmetia.Tests
{
	/// <summary>
	/// A database made fresh from the site's news.sql with sqlite3, its log files, and a request
	/// context, in a folder of its own.
	/// </summary>
	public sealed class SiteDatabase : IDisposable
	{
		public static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";
		public readonly string Folder = Path.Combine(Path.GetTempPath(), "solmetia-" + Guid.NewGuid().ToString("N"));
		public readonly string Connstring;
		public readonly string LogXml, LogXsd;

		public SiteDatabase()
		{
			Directory.CreateDirectory(Folder);
			string db = Path.Combine(Folder, "news.db");
			ProcessStartInfo start = new ProcessStartInfo("sqlite3", "\"" + db + "\"");
			start.UseShellExecute = false;
			start.RedirectStandardInput = true;
			using (Process sqlite = Process.Start(start))
			{
				sqlite.StandardInput.Write(File.ReadAllText(Bin + "site/database/news.sql"));
				sqlite.StandardInput.Close();
				sqlite.WaitForExit();
			}
			Connstring = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + db;
			LogXml = Path.Combine(Folder, "log.xml");
			File.Copy(Bin + "site/xml/normal.xml", LogXml);
			LogXsd = Bin + "site/xml/log.xsd";
			HttpRuntime.Cache.Remove("search");
		}

		/// <summary>
		/// Makes a library class outside any request (its settings are read from the
		/// configuration when it is made), then gives the test a request context.
		/// </summary>
		public static T Made<T>(Func<T> make)
		{
			HttpContext.Current = null;
			T made = make();
			HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/", ""), new HttpResponse(new StringWriter()));
			return made;
		}

		public iArticleClass Articles()
		{
			iArticleClass a = Made(() => HowToUsingMelranor.iArticleClass(Bin));
			a.SetDBConnstring = Connstring;
			a.SetLogXmlDocument = LogXml;
			a.SetLogXmlSchema = LogXsd;
			return a;
		}

		public iUserClass Users()
		{
			iUserClass u = Made(() => HowToUsingMelranor.iUserClass(Bin));
			u.SetDBConnstring = Connstring;
			u.SetLogXmlDocument = LogXml;
			return u;
		}

		public void Dispose()
		{
			HttpContext.Current = null;
			Directory.Delete(Folder, true);
		}
	}
}
