/*
 * Creates the program's service objects by loading them from a separate assembly file at run time
 * instead of referencing them directly. Every factory method follows the same steps. It appends
 * one fixed DLL file name to the caller's directory path and loads that assembly. It then looks up
 * a full type name in the twotipclass namespace, calls the type's public parameterless constructor
 * and casts the result to the interface of the same name. If the assembly fails to load or the
 * type is not found, the method returns null, so callers must check the result. The public
 * constructor exists only so the class can be used through its static members.
 */
using System;
using System.Reflection;
using System.Web;
namespace melranor.article.twotipclass
{
	/// <summary>
	/// HowToUsingMelranor 引用类
	/// </summary>
	public sealed class HowToUsingMelranor
	{
		/// <summary>
		/// 定义的需要使用的AddressClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iAddressClass iAddressClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.AddressClass";
			// This is plain string concatenation, so the argument must end with a path separator:
			// "bin\" gives "bin\" followed by the file name, while "bin" would run the folder and
			// file names together.
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				// GetType returns null for an unknown type name, and the GetConstructor call on
				// that null then throws inside the try, which also yields null. An empty Type
				// array selects the public parameterless constructor.
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				// Catching every exception turns a missing file, an invalid assembly or an unknown
				// type into a null result.
				return null;
			}
			// Invoke(null) passes no arguments. This line is outside the try, so a failed cast to
			// the interface throws to the caller.
			return (iAddressClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的CounterClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iCounterClass iCounterClass(string _AssemblyFilePath)
		{
			// The loading steps match iAddressClass; only the type name and the interface it is
			// cast to differ.
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.CounterClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iCounterClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的FileDoClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iFileDoClass iFileDoClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.FileDoClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iFileDoClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的StringClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iStringClass iStringClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.StringClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iStringClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的SystemClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iSystemClass iSystemClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.SystemClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iSystemClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的XmlCodeClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iXmlCodeClass iXmlCodeClass(string _AssemblyFilePath)
		{
			// XmlCodeClass is internal, but loading it by name through reflection still works
			// because its constructor is public.
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.XmlCodeClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iXmlCodeClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的UserClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iUserClass iUserClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.UserClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iUserClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 定义的需要使用的ArticleClass类路径
		/// </summary>
		/// <param name="_AssemblyFilePath">dll文件的物理路径</param>
		public static iArticleClass iArticleClass(string _AssemblyFilePath)
		{
			const string _temp_string_assemblytypename = "melranor.article.twotipclass.ArticleClass";
			string _temp_Assembly_File_Path = _AssemblyFilePath + "solmetia.dll";
			ConstructorInfo _temp_constructor;
			try
			{
				_temp_constructor = Assembly.LoadFrom(_temp_Assembly_File_Path).GetType(_temp_string_assemblytypename).GetConstructor(new Type[]{});
			}
			catch (System.Exception)
			{
				return null;
			}
			return (iArticleClass)_temp_constructor.Invoke(null);
		}
		/// <summary>
		/// 把HowToUsingMelranor类作为静态类使用
		/// </summary>
		public HowToUsingMelranor(){}
	}
}
