/*
 * Provides text helpers: date strings, MD5 hex digests, HTML and SQL-character substitutions,
 * random numbers and file names, and weighted truncation. It also turns source code into HTML with
 * coloured font tags. TransFormLanguageText escapes the text, has GetLanguageKeyWord write regex
 * patterns for the chosen language into four instance fields, then applies them in a fixed order.
 * Colours and patterns live in instance fields, and the patterns are rebuilt at the start of each
 * conversion.
 */
using System;
using System.Text;
using System.Drawing;
using System.Security;
using System.Security.Cryptography;
using System.Web;
using System.Text.RegularExpressions;
namespace melranor.article.twotipclass
{
    internal sealed class StringClass:iStringClass
    {
        #region 基本方法
        /// <summary>
        /// 返回字符串类型的系府时间
        /// </summary>
        /// <returns>返回字符串类型的系府时间</returns>
        public string day2string()
        {
            // Today's local date as yyyy-MM-dd; a month or day below 10 gets a leading zero, so
            // month 3 becomes "03".
            string _month,_day,_searchtime;
            DateTime _temp_show=System.DateTime.Now;
            _month=_temp_show.Month.ToString();
            if(_month.Length==1)
                _month="0"+_month;
            _day=_temp_show.Day.ToString();
            if(_day.Length==1)
                _day="0"+_day;
            _searchtime=_temp_show.Year+"-"+_month+"-"+_day;
            return _searchtime;
        }
        /// <summary>
        /// 返回字符串类型的系府时间
        /// </summary>
        /// <returns>返回字符串类型的系府时间</returns>
        public string day2string(System.DateTime currenttime)
        {
            // Same format for a given DateTime; ShowDirectoryAndFile sorts these strings as text,
            // which follows date order because every part is fixed width.
            string _currentMonth,_currentDay,_getCurrentTime;
            _currentMonth=currenttime.Month.ToString();
            if(_currentMonth.Length==1)
                _currentMonth="0"+_currentMonth;
            _currentDay=currenttime.Day.ToString();
            if(_currentDay.Length==1)
                _currentDay="0"+_currentDay;
            _getCurrentTime=currenttime.Year+"-"+_currentMonth+"-"+_currentDay;
            return _getCurrentTime;
        }
        public byte[] convert2bytearray(string strinput)
        {
            return Encoding.UTF8.GetBytes(strinput);
        }

        /// <summary>
        /// 返回一个经过md5加密的字符串
        /// </summary>
        /// <param name="_string_temp">string类型的字符串</param>
        public string md5_screat_string(string _string_temp)
        {
            // Hashes the UTF-8 bytes of the input; BitConverter gives upper-case hex pairs joined
            // by dashes, which are removed, so the result is 32 hex characters.
            MD5CryptoServiceProvider _md5_hashcode=new MD5CryptoServiceProvider();
            byte[] _temp_hashcode=_md5_hashcode.ComputeHash(convert2bytearray(_string_temp));
            string _temp_md5_hashcode=BitConverter.ToString(_temp_hashcode).Replace("-","");
            return _temp_md5_hashcode;

        }

        /// <summary>
        /// 替换HTML特殊字符
        /// </summary>
        /// <param name="str">需替换的字符串</param>
        /// <returns>替换好的字符串</returns>
        public string changechr(string str)
        {
            // Escapes <, > and double quotes while leaving & as is; TransFormLanguageText needs
            // quotes turned into &quot;, since its string and comment patterns look for that
            // entity.
            str = str.Replace("<","&lt;");
            str = str.Replace(">","&gt;");
            str = str.Replace("\"","&quot;"); 
            return str;
        }
        /// <summary>
        /// 替换p标签
        /// </summary>
        /// <param name="str">需替换的字符串</param>
        /// <returns>替换好的字符串</returns>
        public string Remove_P_Tag(string str)
        {
            // Only bare <p> and </p> tags in either case are removed; a p tag with attributes,
            // such as <p class=x>, stays.
            str = str.Replace("<P>","");
            str = str.Replace("</P>","");
            str = str.Replace("<p>","");
            str = str.Replace("</p>","");
            return str;
        }
        /// <summary>
        /// 防止SQL注入
        /// </summary>
        /// <param name="str">需替换的字符串</param>
        /// <returns>替换好的字符串</returns>
        public string StringChangeSql(string str)
        {
            // Swaps the apostrophe, vertical bar and percent sign for look-alikes (a typographic
            // right quote and full-width bar and percent); SqlChangeString maps them back,
            // including any such look-alikes already in the original text.
            str=str.Replace("\'","’");//转数据库处理 
            str=str.Replace("|","｜");//转数据库处理 
            str=str.Replace("%","％");//转数据库处理
            return str;
        }
        /// <summary>
        /// 反解释特殊字符
        /// </summary>
        /// <param name="str">需替换的字符串</param>
        /// <returns>替换好的字符串</returns>
        public string SqlChangeString(string str)
        {
            str=str.Replace("’","\'");//转数据库处理 
            str=str.Replace("｜","|");//转数据库处理 
            str=str.Replace("％","%");//转数据库处理
            return str;
        
        }

        /// <summary>
        /// 获得随机字符串
        /// </summary>
        /// <param name="intnum">随机数数值大小</param>
        public string Randomstring(int intnum)
        {
            // Seeds from a new Guid's hash, so quick successive calls do not share a clock-based
            // seed; a bound above 1 gives 0 to bound - 1 without padding (1000 gives 0 to 999),
            // and any other bound gives a non-negative int.
            System.Random _randomnumber=new Random(Guid.NewGuid().GetHashCode());
            if(intnum>1)
                return _randomnumber.Next(intnum).ToString();
            else
                return _randomnumber.Next().ToString();
        }

        /// <summary>
        /// 获得当前系统时间并且转换为字符串类型为文件名专用
        /// </summary>
        /// <param name="_intnumber">随机数值长度</param>
        /// <returns>返回含有随机数字的字符串并且是当前系统时间</returns>
        public string RandomFileName(int _intnumber)
        {
            // Builds year, month, day, hour, minute and second from local time, each part after
            // the year zero-padded to two digits, then appends Randomstring(_intnumber); the
            // argument is the random upper bound, not a length.
            char mychar = '0';
            string _month, _day, _hour, _minute, _second, _randomname;
            DateTime _temp_show=System.DateTime.Now;
            _month=_temp_show.Month.ToString();
            _month=_month.PadLeft(2,mychar);
            _day=_temp_show.Day.ToString();
            _day=_day.PadLeft(2,mychar);
            _hour=_temp_show.Hour.ToString();
            _hour=_hour.PadLeft(2,mychar);
            _minute=_temp_show.Minute.ToString();
            _minute=_minute.PadLeft(2,mychar);
            _second=_temp_show.Second.ToString();
            _second=_second.PadLeft(2,mychar);



            _randomname=_temp_show.Year.ToString()+_month+_day+_hour+_minute+_second+Randomstring(_intnumber);
            return _randomname;
        }
        /// <summary>
        /// 截取指定长度的字符串
        /// </summary>
        /// <param name="strChinese">要截取的字符串</param>
        /// <param name="lenMaxWord">指定的长度</param>
        /// <returns>截取后的字符串</returns>
        public string GetWordTrueLength(string strChinese,int lenMaxWord) 
        {
            string strReturn ="";
            ASCIIEncoding ascii = new ASCIIEncoding();
            // ASCIIEncoding turns each non-ASCII character of the Basic Multilingual Plane into a
            // '?' byte (0x3F), so counting 0x3F twice weights those characters, and real question
            // marks, as two and everything else as one.
            byte[] byteArray = ascii.GetBytes(strChinese);
            int wordNum = 0;
            for (int i=0;i<byteArray.Length;i++) 
            {
                if (byteArray[i]==0x3F) wordNum ++;
                wordNum ++;
            }
            // Over the limit, characters are kept while the running weight stays within lenMaxWord
            // - 4, then "...." is appended: "ab中文cd" weighs 8, so with a limit of 6 only weight 2
            // fits and the result is "ab....". Within the limit the input is returned unchanged.
            if (wordNum > lenMaxWord) 
            {
                int currentWordNum = 0;
                StringBuilder sb =new StringBuilder();
                for (int i=0;i<byteArray.Length;i++) 
                {
                    if (byteArray[i]==0x3F) currentWordNum ++;
                    currentWordNum ++;
                    if (currentWordNum <= lenMaxWord - 4) 
                    {
                        // Substring(i,1) relies on byte i lining up with character i, one byte per
                        // character.
                        sb.Append(strChinese.Substring(i,1));
                    }
                    else 
                    {
                        strReturn = sb.Append("....").ToString();
                        break;
                    }
                }
            }
            else 
            {
                strReturn = strChinese;
            }
            return strReturn;
        }

        #endregion

        #region 颜色定义
        /// <summary>
        /// 定义设置文本字符颜色
        /// </summary>
        private Color _setnormaltextcolor=System.Drawing.Color.Black;


        /// <summary>
        /// 设置文本字符颜色
        /// </summary>
        /// <value>设置文本字符颜色</value>
        public Color SetNormalTextColor
        {
            // Each colour setter below treats Color.Empty as a request for its field's initial
            // colour: black here, then blue, red, fuchsia and green.
            set
            {
                if(value.IsEmpty)
                {
                    _setnormaltextcolor=System.Drawing.Color.Black;
                }
                else
                {
                    _setnormaltextcolor=value;
                }
            }
        }
        /// <summary>
        /// 定义设置Key颜色
        /// </summary>
        private Color _setkeytextcolor=System.Drawing.Color.Blue;
        /// <summary>
        /// 设置Key颜色
        /// </summary>

        public Color SetKeyTextColor
        {
            set
            {
                if(value.IsEmpty)
                {
                    _setkeytextcolor=System.Drawing.Color.Blue;
                }
                else
                {
                    _setkeytextcolor=value;
                }
            }
        }
        /// <summary>
        /// 定义设置属性颜色
        /// </summary>
        private Color _setpropertytextcolor=System.Drawing.Color.Red;
        /// <summary>
        /// 设置属性颜色
        /// </summary>
        public Color SetPropertyTextColor
        {
            set
            {
                if(value.IsEmpty)
                {
                    _setpropertytextcolor=System.Drawing.Color.Red;
                }
                else
                {
                    _setpropertytextcolor=value;
                }
            }
        }
        /// <summary>
        /// 定义设置值颜色
        /// </summary>
        private Color _setvaluetextcolor=System.Drawing.Color.Fuchsia;
        /// <summary>
        /// 设置值颜色
        /// </summary>
        public Color SetValueTextColor
        {
            set
            {
                if(value.IsEmpty)
                {
                    _setvaluetextcolor=System.Drawing.Color.Fuchsia;
                }
                else
                {
                    _setvaluetextcolor=value;
                }
            }
        }
        /// <summary>
        /// 定义设置注释颜色
        /// </summary>
        private Color _setcommenttextcolor=System.Drawing.Color.Green;
        ///<summary>
        /// 设置注释颜色
        /// </summary>
        public Color SetCommentTextColor
        {
                 set
                {
                    if(value.IsEmpty)
                    {
                        _setcommenttextcolor=System.Drawing.Color.Green;

                    }
                    else
                    {
                        _setcommenttextcolor=value;
                    }
                }
        }


        #endregion

        #region 源代码色彩显示功能
        /// <summary>
        /// Patterns written by GetLanguageKeyWord and read by TransFormLanguageText in the same
        /// call; they keep the last language's patterns between calls.
        /// </summary>
        private string _keyword="";
        private string _propertieswords="";
        private string _stringcomment="";
        private string _stringvalue="";
        /// <summary>
        /// 转换后重载函数
        /// </summary>
        /// <param name="_tempstringinput">输入代码</param>
        /// <param name="_language">语言类型</param>
        /// <returns>转换后字符串</returns>
        public  string TransFormLanguageText(string _tempstringinput,LanguageType _language,ProgramCodeInfo returnstring)
        {
            string _return_string="";
            // ColorTranslator.ToHtml yields a colour name or #RRGGBB value, written unquoted into
            // font tags.
            string _temp_Normal_COLOR="<font color="+System.Drawing.ColorTranslator.ToHtml(_setnormaltextcolor)+">";
            string _temp_Properties_COLOR="<font color="+System.Drawing.ColorTranslator.ToHtml(_setpropertytextcolor)+">";
            string _temp_KeyWord_COLOR="<font color="+System.Drawing.ColorTranslator.ToHtml(_setkeytextcolor)+">";
            string _temp_Comment_COLOR="<font color="+System.Drawing.ColorTranslator.ToHtml(_setcommenttextcolor)+">";
            string _temp_Value_COLOR="<font color="+System.Drawing.ColorTranslator.ToHtml(_setvaluetextcolor)+">";
            string _temp_end_COLOR="</font>";
            // Null or empty input returns an empty string with no tags at all.
            if(_tempstringinput==null||_tempstringinput=="")
            {
                _return_string="";
                return _return_string;
            }
            // Escaping comes first, so the font tags added later are not escaped and the patterns
            // see quotes as &quot;.
            _tempstringinput=changechr(_tempstringinput);
            // Each tab becomes four spaces.
            _tempstringinput=System.Text.RegularExpressions.Regex.Replace(_tempstringinput,@"(?i)(\t)","    ");
            // Must run before the regexes below, which read the patterns it stores; the group
            // names keyword, propertieswords, stringsvalue and comment must match those patterns.
            GetLanguageKeyWord( _language,returnstring);
            // Keyword and property passes are skipped when ProgramCodeInfo supplies no word list
            // for them.
            if(returnstring.LanguageKeyWord!="")
            {
                System.Text.RegularExpressions.Regex _regular_keyword=new System.Text.RegularExpressions.Regex(_keyword);
                _tempstringinput=_regular_keyword.Replace(_tempstringinput,_temp_KeyWord_COLOR+"${keyword}"+_temp_end_COLOR);
            }
            if(returnstring.LanguagePropertiesWord!="")
            {
                System.Text.RegularExpressions.Regex _regular_properties=new System.Text.RegularExpressions.Regex(_propertieswords);
                _tempstringinput=_regular_properties.Replace(_tempstringinput,_temp_Properties_COLOR+"${propertieswords}"+_temp_end_COLOR);
            }
                // Strings and numbers are highlighted in every call, after keywords and properties
                // and before comments, so each later pass runs over text that already holds
                // earlier font tags.
                System.Text.RegularExpressions.Regex _regular_string=new System.Text.RegularExpressions.Regex(_stringvalue);
                _tempstringinput=_regular_string.Replace(_tempstringinput,_temp_Value_COLOR+"${stringsvalue}"+_temp_end_COLOR);

            // The comment pass runs only when returnstring.LanguageContent is non-empty.
            if(returnstring.LanguageContent!="")
            {
                System.Text.RegularExpressions.Regex _regular_comment=new System.Text.RegularExpressions.Regex(_stringcomment);
                _tempstringinput=_regular_comment.Replace(_tempstringinput,_temp_Comment_COLOR+"${comment}"+_temp_end_COLOR);
            }
            // The whole result is wrapped once in the normal text colour.
            _return_string=_temp_Normal_COLOR+_tempstringinput+_temp_end_COLOR;
            return _return_string;
        }

        /// <summary>
        /// Word lists from ProgramCodeInfo are spliced verbatim into a named group between \b
        /// anchors and matched case-insensitively, so they must already be valid regex text.
        /// </summary>
        private void GetLanguageKeyWord(LanguageType _language,ProgramCodeInfo returnstring)
        {
            switch(_language)
            {
                case LanguageType.VB:
                    // VB comments run from an apostrophe to the line end (multiline $), and each
                    // word pattern ends in a negative lookbehind over apostrophe and &quot;
                    // prefixes.
                    _keyword=@"(?i)\b(?<keyword>" + returnstring.LanguageKeyWord + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + returnstring.LanguagePropertiesWord + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    // A value is a lazily matched &quot;…&quot; pair or a run starting with a
                    // digit at a word boundary up to the next boundary, e.g. 42 in x=42.
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;

                case LanguageType.JAVASCRIPT:
                    // JavaScript and C# share patterns: comments start at //, and the lookbehind
                    // lists // as well as apostrophe and &quot;.
                    _keyword=@"(?i)\b(?<keyword>" + returnstring.LanguageKeyWord + @")\b(?<!(//.*$|'.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + returnstring.LanguagePropertiesWord + @")\b(?<!(//.*$|'.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>//.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;

                case LanguageType.CSharp:
                    _keyword=@"(?i)\b(?<keyword>" + returnstring.LanguageKeyWord + @")\b(?<!(//.*$|'.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + returnstring.LanguagePropertiesWord + @")\b(?<!(//.*$|'.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>//.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;

                case LanguageType.DLEPHI:
                    // For this and the remaining cases, default included, the word groups are
                    // empty and comments use the apostrophe rule.
                    _keyword=@"(?i)\b(?<keyword>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;

                case LanguageType.HTML:
                    _keyword=@"(?i)\b(?<keyword>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;

                case LanguageType.C:
                    _keyword=@"(?i)\b(?<keyword>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;
                case LanguageType.CSS:
                    _keyword=@"(?i)\b(?<keyword>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;
                default:
                    _keyword=@"(?i)\b(?<keyword>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _propertieswords=@"(?i)\b(?<propertieswords>" + "" + @")\b(?<!('.*$|&quot;.*?))";
                    _stringcomment=@"(?m)(?<comment>'.*$)(?<!(&quot;.*?))";
                    _stringvalue=@"(?<stringsvalue>((&quot;.*?&quot;)|(\b\d.*?\b)))";
                    return;
            }
        }
        #endregion
    }
}
