/*
 * Runs the counter, IP address and log classes against a fresh database and log file. The counter
 * test adds visits and then dates the stored row back by a day to force the rollover in
 * AddWebCurrentCounter.
 */
using System;
using System.IO;
using melranor.article.twotipclass;
using Xunit;

namespace solmetia.Tests
{
	public class SiteTests
	{
		[Fact]
		public void Counter_CountsInsideAndOutsideAndRollsOverOnANewDay()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				// The counter is built through Made so it reads its settings outside a request and
				// then has a response for any failure message.
				iCounterClass c = SiteDatabase.Made(() => HowToUsingMelranor.iCounterClass(SiteDatabase.Bin));
				c.SetDBConnstring = site.Connstring;
				c.AddWebCurrentCounter(true);
				CounterInfo first = c.GetWebCurrentCounter();
				Assert.Equal(1, first.TotalCount);
				Assert.Equal(1, first.TodayCount);
				Assert.Equal(1, first.InsideTodayCount);
				Assert.Equal(1, first.ThisMonthCount);
				Assert.Equal(DateTime.Today, first.TodayDateTime);
				c.AddWebCurrentCounter(false);
				CounterInfo second = c.GetWebCurrentCounter();
				Assert.Equal(2, second.TodayCount);
				Assert.Equal(1, second.OutTodayCount);

				// Any class with raw SQL access can move the stored date back. On the next visit,
				// yesterday takes the old today count 2, today restarts, and the outside visit
				// makes total 3, today 1 and outside 1.
				site.Articles().OneSelect_doDBRecoder("update counters set datee='" + DateTime.Today.AddDays(-1) + "' where id=1");
				c.AddWebCurrentCounter(false);
				CounterInfo next = c.GetWebCurrentCounter();
				Assert.Equal(3, next.TotalCount);
				Assert.Equal(1, next.TodayCount);
				Assert.Equal(2, next.YesterdayCount);
				Assert.Equal(1, next.OutTodayCount);
				Assert.Equal(0, next.InsideTodayCount);
			}
		}

		[Fact]
		public void Address_FindsTheRowThatCoversTheIp()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iAddressClass a = HowToUsingMelranor.iAddressClass(SiteDatabase.Bin);
				a.SetDBConnstring = site.Connstring;
				Assert.Equal("示例网络文档地址", a.IpAddressChangeToTrueAddress("203.0.113.5"));
				// An address that no row covers gives the unknown-region text.
				Assert.Equal("未知地区", a.IpAddressChangeToTrueAddress("8.8.8.8"));
				Assert.Equal("私有网络内部地址", a.IpAddressChangeToTrueAddress("127.0.0.1"));
				// Three parts or a non-digit part give an empty string.
				Assert.Equal("", a.IpAddressChangeToTrueAddress("1.2.3"));
				Assert.Equal("", a.IpAddressChangeToTrueAddress("1.2.3.x"));
			}
		}

		[Fact]
		public void System_AppendsLogEntries()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iSystemClass s = HowToUsingMelranor.iSystemClass(SiteDatabase.Bin);
				s.SetLogXmlDocument = site.LogXml;
				s.SetLogXmlSchema = site.LogXsd;
				// Each call appends one entry to the copied log file.
				s.Log_Add_cache("title one", "admin", "message one", "127.0.0.1");
				s.Log_Add_cache("title two", "admin", "message two", "127.0.0.1");
				string log = File.ReadAllText(site.LogXml);
				Assert.Contains("<Tittle>title one</Tittle>", log);
				Assert.Contains("<Message>message two</Message>", log);
				// The second entry is expected to carry ID 2.
				Assert.Contains("<ID>2</ID>", log);
			}
		}
	}
}
