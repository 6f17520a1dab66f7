/*
 * Exercises helper classes that need no database: escaping and width-based cutting of strings, IP
 * and digit helpers, and an XML code store filled and searched by language name.
 */
using System;
using System.IO;
using melranor.article.twotipclass;
using Xunit;

namespace solmetia.Tests
{
	public class LibraryTests
	{
		/// <summary>
		/// BaseDirectory may or may not end in a slash, so it is trimmed and one is added back.
		/// </summary>
		static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";

		[Fact]
		public void StringClass_RoundTripsSqlAndCutsChineseByWidth()
		{
			iStringClass s = HowToUsingMelranor.iStringClass(Bin);
			string text = "it's 100% a|b";
			string stored = s.StringChangeSql(text);
			Assert.DoesNotContain("'", stored);
			Assert.DoesNotContain("|", stored);
			// Escaping must remove every apostrophe and pipe yet restore the exact text.
			Assert.Equal(text, s.SqlChangeString(stored));
			// a Chinese character counts two: 6 characters are 12 wide
			Assert.Equal("新闻发布系统", s.GetWordTrueLength("新闻发布系统", 12));
			// At width 10 the cut keeps three characters, six wide, and appends four dots.
			Assert.Equal("新闻发....", s.GetWordTrueLength("新闻发布系统", 10));
		}

		[Fact]
		public void AddressClass_TurnsIpIntoNumberAndChecksDigits()
		{
			iAddressClass a = HowToUsingMelranor.iAddressClass(Bin);
			// The plain base-256 value is 1·2^24 + 2·2^16 + 3·2^8 + 4 = 16909060, and the expected
			// result is one less.
			Assert.Equal(16909060L - 1, a.ChangeIpAdressToInt64("1.2.3.4"));
			Assert.True(a.CheckCharIsNumber("0123"));
			Assert.False(a.CheckCharIsNumber("12a"));
			Assert.Equal("私有网络内部地址", a.IpAddressChangeToTrueAddress("172.20.1.1"));
		}

		[Fact]
		public void XmlCodeClass_SelectRecorderGivesBackEachLanguage()
		{
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			string xml = Path.Combine(dir, "code.xml");
			// The document starts with an empty root so the three records added below are the only
			// ones.
			File.WriteAllText(xml, "<?xml version=\"1.0\" encoding=\"utf-8\"?><ProgramCodes></ProgramCodes>");
			iXmlCodeClass x = HowToUsingMelranor.iXmlCodeClass(Bin);
			x.SetCodeXmlDocumentFile = xml;
			x.SetCodeXmlSchemaFile = Bin + "site/xml/code.xsd";
			foreach (string name in new string[] { "VB", "CSharp", "JAVASCRIPT" })
			{
				ProgramCodeInfo info = new ProgramCodeInfo();
				info.LanguageName = name;
				info.LanguageKeyWord = name + "-keys";
				info.LanguagePropertiesWord = "";
				info.LanguageContent = "";
				x.AddWriteRecorder(info);
			}
			foreach (string name in new string[] { "VB", "CSharp", "JAVASCRIPT" })
			{
				ProgramCodeInfo found = x.SelectRecorder(name);
				Assert.Equal(name, found.LanguageName);
				Assert.Equal(name + "-keys", found.LanguageKeyWord);
			}
			// An unknown language comes back as a record with an empty name.
			Assert.Equal("", x.SelectRecorder("PHP").LanguageName);
			Directory.Delete(dir, true);
		}
	}
}
