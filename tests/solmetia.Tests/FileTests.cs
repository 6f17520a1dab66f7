/*
 * Checks the file class on temporary folders and in-memory posted files. Files() gives each check
 * a fresh instance that allows txt and zip up to 1000 bytes. The tests cover upload filtering,
 * saving a GIF, listing a folder and reading a file back.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Web;
using melranor.article.twotipclass;
using Xunit;

namespace solmetia.Tests
{
	public class FileTests
	{
		// What the page's Request.Files would hand over: the runtime builds HttpPostedFile itself.
		static HttpPostedFile Posted(string name, byte[] content)
		{
			// This calls a non-public instance constructor with the name, a fixed content type,
			// the stream, a start offset of 0 and the length.
			return (HttpPostedFile)Activator.CreateInstance(typeof(HttpPostedFile), BindingFlags.NonPublic | BindingFlags.Instance, null,
				new object[] { name, "application/octet-stream", new MemoryStream(content), 0L, (long)content.Length }, null);
		}

		static iFileDoClass Files(string folder)
		{
			iFileDoClass f = HowToUsingMelranor.iFileDoClass(SiteDatabase.Bin);
			f.SetAllowFileUpLoadType = "txt,zip";
			f.SetAllowFileUpLoadSize = 1000;
			f.SetFileUpLoadPath = folder + "/";
			return f;
		}

		[Fact]
		public void FileUpload_SavesAllowedTypesOnlyWithinTheSize()
		{
			string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			iFileDoClass f = Files(folder);
			f.SetUploadFileName = "note";
			// With SetUploadFileName set to "note" and a client path that includes folders, the
			// file is expected to land as note.txt directly in the folder.
			Assert.True(f.FileUpload(Posted("c:\\docs\\note.txt", new byte[] { 65, 66 })));
			Assert.Equal("AB", File.ReadAllText(Path.Combine(folder, "note.txt")));
			// The same name again overwrites the earlier file, so its content becomes "C".
			Assert.True(f.FileUpload(Posted("note.txt", new byte[] { 67 })));
			Assert.Equal("C", File.ReadAllText(Path.Combine(folder, "note.txt")));

			// The rejection checks below run on fresh instances so nothing set by the earlier
			// uploads carries over.
			f = Files(folder);
			// "run.aspxtxt" and "runtxt" end in "txt" but have no matching extension, so they are
			// refused like "run.exe".
			foreach (string name in new string[] { "run.exe", "run.aspxtxt", "runtxt" })
			{
				Assert.False(f.FileUpload(Posted(name, new byte[] { 1 })));
				Assert.Equal("上传文件并非是系统规定的类型！", f.GetUploadFileMessage);
			}
			f = Files(folder);
			// 2000 bytes is over the 1000-byte limit, even though zip is an allowed type.
			Assert.False(f.FileUpload(Posted("big.zip", new byte[2000])));
			Assert.Equal("上传文件超过系统规定的大小！", f.GetUploadFileMessage);
			// Only note.txt may remain, so no refused upload has left a file behind.
			Assert.Single(Directory.GetFiles(folder));
			Directory.Delete(folder, true);
		}

		[Fact]
		public void AddSealTextImages_StoresAGifWithoutResizing()
		{
			string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			MemoryStream gif = new MemoryStream();
			using (System.Drawing.Bitmap picture = new System.Drawing.Bitmap(30, 20))
				picture.Save(gif, System.Drawing.Imaging.ImageFormat.Gif);
			iFileDoClass f = Files(folder);
			// The limit is raised so the encoded GIF fits.
			f.SetAllowFileUpLoadSize = 100000;
			Assert.True(f.AddSealTextImages(Posted("a.gif", gif.ToArray()), false, true, false));
			// The stored name is read back from GetUploadFileName because the test sets none, and
			// width 30 shows the image kept its size.
			using (System.Drawing.Image stored = System.Drawing.Image.FromFile(Path.Combine(folder, f.GetUploadFileName)))
				Assert.Equal(30, stored.Width);
			Directory.Delete(folder, true);
		}

		[Fact]
		public void ShowDirectoryAndFile_ListsAFolderAndShowFileContentReadsAFile()
		{
			string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(folder, "sub"));
			File.WriteAllText(Path.Combine(folder, "a.txt"), "hello");
			iFileDoClass f = Files(folder);
			DataView list = f.ShowDirectoryAndFile(folder);
			Assert.Equal(2, list.Count);
			// The order of the two rows is not fixed, so each name is looked up in both; the
			// subfolder is listed in upper case.
			Assert.Contains(new object[] { list[0]["FileName"], list[1]["FileName"] }, n => (string)n == "SUB");
			Assert.Contains(new object[] { list[0]["FileName"], list[1]["FileName"] }, n => (string)n == "a.txt");
			Assert.Empty(f.ShowDirectoryAndFile(" "));
			Assert.Equal("hello", f.ShowFileContent(Path.Combine(folder, "a.txt")).ToString());
			// A missing file yields empty content instead of an error.
			Assert.Equal("", f.ShowFileContent(Path.Combine(folder, "missing.txt")).ToString());
			Directory.Delete(folder, true);
		}
	}
}
