/*
 * Tests registration, member and administrator login, and management of groups and users against a
 * fresh database. Reg builds the registration record that each test starts from, and later calls
 * rely on the rows that earlier calls made.
 */
using System;
using melranor.article.twotipclass;
using Xunit;

namespace solmetia.Tests
{
	public class MemberTests
	{
		static NormalUserRegInfo Reg(string name, string password)
		{
			NormalUserRegInfo reg = new NormalUserRegInfo();
			reg.UserName = name;
			reg.UserPassWord = password;
			reg.Quesion = "q";
			reg.Answer = "答案";
			reg.UserEmail = "m@localhost";
			reg.UserClass = "学生";
			return reg;
		}

		[Fact]
		public void Members_RegisterLogInAndRefuseDuplicatesOrWrongPasswords()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iUserClass u = site.Users();
				Assert.True(u.UserReg(Reg("reader", "secret1"), false));
				// A second registration with a taken name is refused whatever the flag.
				Assert.False(u.UserReg(Reg("reader", "other"), true));

				CheckUserState ok = u.CheckUserLogin("reader", "secret1");
				Assert.Equal("reader", ok.UserName);
				Assert.Equal("普通用户", ok.UserGroup);
				Assert.Equal("1", ok.Upload_Level);
				// Both a near miss and a plainly wrong password give a state with no user name.
				Assert.Null(u.CheckUserLogin("reader", "secret2").UserName);
				Assert.Null(u.CheckUserLogin("reader", "wrong").UserName);

				// The admin account comes from the seeded script.
				Assert.Equal("super", u.CheckAdminUserLogin("admin", "admin").OsKey);
				Assert.Null(u.CheckAdminUserLogin("admin", "nope").OsKey);
				// An empty password is refused as well.
				Assert.Null(u.CheckAdminUserLogin("admin", "").OsKey);
			}
		}

		[Fact]
		public void Members_GroupsAndUsersAreManaged()
		{
			using (SiteDatabase site = new SiteDatabase())
			{
				iUserClass u = site.Users();
				u.UserReg(Reg("reader", "secret"), false);
				CheckUserState group = new CheckUserState();
				group.UserGroup = "编辑";
				group.Html_Level = "1";
				group.Upload_Level = "0";
				group.ShengHe_Level = "1";
				group.MonthePlan_level = "0";
				Assert.True(u.AddNewUserGroup(group));
				// Adding the same group name again fails.
				Assert.False(u.AddNewUserGroup(group));
				group.UserGroup = "编辑部";
				// The group added above is expected at id 6.
				Assert.True(u.EditSelectUserGroup(group, 6));
				Assert.Equal("编辑部", u.UserGroupInfo(6).UserGroup);
				Assert.False(u.EditSelectUserGroup(group, 1));

				// Group 1 can be neither renamed here nor deleted.
				Assert.False(u.DelSelect_UserGroup(1));
				Assert.True(u.DelSelect_UserGroup(6));
				Assert.Null(u.UserGroupInfo(6).UserGroup);

				CheckUserState user = u.Getuserinfo(1);
				Assert.Equal("reader", user.UserName);
				user.UserGroup = "校内一般用户";
				// One call changes the group and the password, so the old password stops working.
				Assert.True(u.EditSelectUserId(user, 1, 5, "newpass"));
				Assert.Equal("校内一般用户", u.CheckUserLogin("reader", "newpass").UserGroup);
				Assert.Null(u.CheckUserLogin("reader", "secret").UserName);
				Assert.True(u.DelSelectUserDB(1));
				// After deletion the lookup returns a state with no name.
				Assert.Null(u.Getuserinfo(1).UserName);
			}
		}
	}
}
