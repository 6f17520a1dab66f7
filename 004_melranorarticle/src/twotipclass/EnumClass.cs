/*
 * Declares an empty public class with only a default constructor.
 */
namespace melranor.article.twotipclass
{
	public class EnumClass
	{
		public EnumClass()
		{
		}
	}
}
