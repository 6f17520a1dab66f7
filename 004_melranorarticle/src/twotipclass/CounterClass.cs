/*
 * Keeps a site visit counter in a row of an OleDb table named counters, using the connection
 * string _dbconnstring inherited from BaseMainClass. Reading maps the first returned row's columns
 * into a CounterInfo. Recording a visit first reads the row and resets the daily fields when the
 * stored date's month or day differs from today; a month change also resets the monthly field. It
 * then adds one to the total, today and month counts, plus either the inside or the outside daily
 * count. Each update opens the connection, runs through UpDataDo and closes it, writing a message
 * to the response when UpDataDo returns false.
 */
using System;
using System.Web;
using System.Data.OleDb;
namespace melranor.article.twotipclass
{
	internal sealed class CounterClass:BaseMainClass,iCounterClass
	{
		/// <summary>
		/// 返回网站的计数状态
		/// </summary>
		/// <returns></returns>		
		public CounterInfo GetWebCurrentCounter()
		{
			CounterInfo TCounterInfo;
			
			string strSql;
			strSql="Select * From counters";
			TCounterInfo=this.GetWebCurrentCounter(strSql);
			return TCounterInfo;
		}

		/// <summary>
		/// 使用参数执行查询，并返回计数状态
		/// </summary>
		/// <returns></returns>
		public CounterInfo GetWebCurrentCounter(string querystring)
		{
			// When the query returns no row, the CounterInfo keeps its default values.
			CounterInfo TCounterInfo;
			TCounterInfo=new CounterInfo();
			
			OleDbConnection thisConnection=new OleDbConnection(_dbconnstring);
			thisConnection.Open();
			OleDbCommand thisCommand=new OleDbCommand(querystring,thisConnection);
			OleDbDataReader thisReader=thisCommand.ExecuteReader();
			if (thisReader.Read())
			{				
				// Only the first row is read; a DBNull in any of these columns makes Convert
				// throw.
				TCounterInfo.TotalCount=Convert.ToInt32(thisReader["total"]);
				TCounterInfo.TodayCount=Convert.ToInt32(thisReader["today"]);
				TCounterInfo.OutTodayCount=Convert.ToInt32(thisReader["out_today"]);
				TCounterInfo.InsideTodayCount=Convert.ToInt32(thisReader["inside_today"]);
				TCounterInfo.YesterdayCount=Convert.ToInt32(thisReader["yesterday"]);
				TCounterInfo.ThisMonthCount=Convert.ToInt32(thisReader["monthe"]);
				TCounterInfo.LastMonthCount=Convert.ToInt32(thisReader["bmonth"]);
				TCounterInfo.TodayDateTime=Convert.ToDateTime(thisReader["datee"]);
			}
			thisReader.Close();
			thisConnection.Close();
			return TCounterInfo;
		}

		/// <summary>
		/// 处理网站的积数数据，更新计数器。		
		/// </summary>
		public void AddWebCurrentCounter(bool iptonum)
		{
			CounterInfo TCounterInfo= this.GetWebCurrentCounter();
			
			string strSql="";
			string strSqlAdd="";
			OleDbConnection thisConnection=new OleDbConnection(this._dbconnstring);
			bool Toperateflag, Yoperateflag;

			//更新新一天的信息计数
			if (TCounterInfo.TodayDateTime.Month != DateTime.Today.Month)
			{
				// Month change: yesterday takes today's count, bmonth takes this month's count,
				// and the daily and monthly counts return to 0; the datee<>today condition makes
				// the update change nothing once datee already holds today.
				strSql="UPDATE counters set datee ='"+DateTime.Today+"',yesterday =" 
					+TCounterInfo.TodayCount+", bmonth="+TCounterInfo.ThisMonthCount
					+",out_today = 0,inside_today=0,MONTHe=0,TODAY=0 where id=1 and datee<>'"+DateTime.Today+"'";
				TCounterInfo.OutTodayCount=0;
				TCounterInfo.InsideTodayCount=0;
				TCounterInfo.YesterdayCount=TCounterInfo.TodayCount;
				TCounterInfo.ThisMonthCount=0;
				TCounterInfo.LastMonthCount=TCounterInfo.ThisMonthCount;
				TCounterInfo.TodayDateTime=DateTime.Today;
				thisConnection.Open();
				Toperateflag=this.UpDataDo(strSql,thisConnection);
				thisConnection.Close();
				if(!Toperateflag)
				{
					HttpContext.Current.Response.Write("计数器增加操作失败！");
				}
			}
			else
			{
				// Same month but a different day: only the daily counts roll over, and the monthly
				// count carries on.
				if (TCounterInfo.TodayDateTime.Day != DateTime.Today.Day)
				{
					strSql="UPDATE counters set datee ='"+DateTime.Today+"',yesterday =" 
						+TCounterInfo.TodayCount+",out_today = 0,inside_today=0,TODAY=0 where id=1 and datee<>'"+DateTime.Today+"'"; 
					TCounterInfo.OutTodayCount=0;
					TCounterInfo.InsideTodayCount=0;
					TCounterInfo.YesterdayCount=TCounterInfo.TodayCount;
					TCounterInfo.TodayCount=0;
					TCounterInfo.TodayDateTime=DateTime.Today;
					thisConnection.Open();
					Yoperateflag=this.UpDataDo(strSql,thisConnection);
					thisConnection.Close();
					if(!Yoperateflag)
					{
						HttpContext.Current.Response.Write("计数器增加操作失败！");
					}
				}
			}
			
			// iptonum chooses the daily bucket: true increments inside_today and false increments
			// out_today; total, today and month each grow by 1 either way.
			if(iptonum==true)
			{
				strSqlAdd ="UPDATE counters set TOTAL =TOTAL+1,TODAY =TODAY+1, MONTHe =MONTHe+1,inside_today =inside_today+1 where id=1";
				TCounterInfo.TotalCount=TCounterInfo.TotalCount+1;
				TCounterInfo.TodayCount=TCounterInfo.TodayCount+1;
				TCounterInfo.InsideTodayCount=TCounterInfo.InsideTodayCount+1;
				TCounterInfo.ThisMonthCount=TCounterInfo.ThisMonthCount+1;
			}
			else
			{
				strSqlAdd ="UPDATE counters set TOTAL =TOTAL+1,TODAY =TODAY+1, MONTHe =MONTHe+1,out_today =out_today+1 where id=1";
				TCounterInfo.TotalCount=TCounterInfo.TotalCount+1;
				TCounterInfo.TodayCount=TCounterInfo.TodayCount+1;
				TCounterInfo.OutTodayCount=TCounterInfo.OutTodayCount+1;
				TCounterInfo.ThisMonthCount=TCounterInfo.ThisMonthCount+1;
			}			
			
			thisConnection.Open();
			// A failure is written to the response, not thrown.
			if(!this.UpDataDo(strSqlAdd,thisConnection))
			{
				HttpContext.Current.Response.Write("计数器增加操作失败！");
			}
			thisConnection.Close();
		}
	}
}
