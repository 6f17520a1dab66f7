/*
 * Validates and saves files posted to an ASP.NET page, can resize images and stamp them with a
 * text or picture watermark, and lists or reads files under the web application root. Callers
 * first set the allowed types, size limit, upload folder and watermark options through the
 * write-only properties, then call FileUpload or AddSealTextImages. Both of those run
 * CheckUploadTypeSize, which fixes the saved name and extension in fields that the save step and
 * the read-only properties then use. ShowDirectoryAndFile and ShowFileContent confine the
 * requested path to the site root through GetPathInsideSite before touching the disk. Public
 * operations report their outcome as text in one shared message field.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Web;
using System.Data;
namespace melranor.article.twotipclass
{
    internal sealed class FileDoClass:iFileDoClass
    {
        /// <summary>
        /// These three path fields are static, so a value set through any instance applies to every
        /// instance in the process.
        /// </summary>
        private static  string _articletemppath="";
        private static  string _siteweburl="";
        private static  string _fileuploadpath="";

        private StringClass tempstringclass=new StringClass();
        /// <summary>
        /// Comma-separated extensions without dots, e.g. "txt,doc"; CheckUploadTypeSize splits it
        /// on commas for general uploads, and CheckFileType splits it the same way to pick listing
        /// icons.
        /// </summary>
        private string _allowfileuploadtype="";
        /// <summary>
        /// Upload limit in bytes, compared with ContentLength; at its default of 0 any non-empty
        /// file is rejected as too large.
        /// </summary>
        private int _allowfileuploadsize=0;
        /// <summary>
        /// Outcome text of the last operation; GetUploadFileMessage and GetDirectoryAndFileMessage
        /// both return this same field.
        /// </summary>
        private string _uploadfilemessage="";
        private string _imagesealtext="";
        private float _textLocationX=1;//字体显示的X坐标
        private float _textLocationY=1;//字体显示的y坐标
        private string  _imagesealpic="";
        private Font _imagesealfont=new Font("Arial",10,System.Drawing.FontStyle.Regular,System.Drawing.GraphicsUnit.Pixel);
        private StringFormatFlags _imagesealfontformatflags;
        private Color _settextcolor;
        /// <summary>
        /// Lower-case extension with its leading dot, e.g. ".jpg", set by CheckUploadTypeSize from
        /// the matched type and used both in the saved name and to choose the image save format.
        /// </summary>
        private string _uploadimagetype="";
        private int _getuploadsize=0;
        /// <summary>
        /// Final saved name (base name plus extension) built by CheckUploadTypeSize;
        /// _setuploadfilename holds only the caller's base name, without extension.
        /// </summary>
        private string _uploadfilename="";
        private string _setuploadfilename="";
        /// <summary>
        /// 上传图片高宽度
        /// </summary>
        private int _width=160;
        /// <summary>
        /// Target size for resized images; AddSealTextImages overwrites _width and _height with the
        /// size it actually produced, so a later call on the same instance starts from those
        /// values.
        /// </summary>
        private int _height=120;
        /// <summary>
        /// 缩略图缩放比例
        /// </summary>
        private double _zoomRate=1.0;
        private string _filepassword="";
        
        
        
        


        #region 属性
        /// <summary>
        /// 只允许这些类型的文件上传,格式为txt|doc
        /// </summary>
        public string SetAllowFileUpLoadType
        {
            set
            {
                _allowfileuploadtype=value;
            }
        }
        /// <summary>
        /// 允许上传文件大小
        /// </summary>
        public int SetAllowFileUpLoadSize
        {
            set
            {
                _allowfileuploadsize=value;
            }
        }
        /// <summary>
        /// 设定文章采集占时存取目录：如：c:/www/article/
        /// </summary>
        public string SetFileDoTempPath
        {
            set
            {
                _articletemppath=value;
            }
        }
        /// <summary>
        /// 设置网站名称：协议://网站地址/
        /// </summary>
        public string SetWebSiteUrl
        {
            set
            {
                _siteweburl=value;
            }
        }
        /// <summary>
        /// 设置上传文件存放位置：如：c:/www/article/
        /// </summary>
        public string SetFileUpLoadPath
        {
            set
            {
                _fileuploadpath=value;
            }
        }
        /// <summary>
        /// 返回文件操作信息
        /// </summary>
        public string GetUploadFileMessage
        {
            get
            {
                return _uploadfilemessage;
            }
        }
        /// <summary>
        /// 返回文件目录列表信息
        /// </summary>
        public string GetDirectoryAndFileMessage
        {
            get
            {
                return _uploadfilemessage;
            }
        }


        /// <summary>
        /// 添加图片水印的字符串
        /// </summary>
        public string SetImageSealText
        {
            set
            {
                _imagesealtext=value;
            }
        }


        /// <summary>
        /// 字体显示的X坐标,该坐标一样是水印左上角的水平距离
        /// </summary>
        public float SetImageSealTextLocationX
        {
            set
            {
                _textLocationX=value;
            }
        }


        /// <summary>
        /// 字体显示的Y坐标,该坐标一样是水印左上角的垂直距离
        /// </summary>
        public float SetImageSealTextLocationY
        {
            set
            {
                _textLocationY=value;
            }
        }



        /// <summary>
        /// 添加图片水印的图片地址
        /// </summary>
        public string SetImageSealPic
        {
            set
            {
                // The extension is the text from the last dot onward, lower-cased: for "seal.PNG"
                // the length passed is 8 - 4 = 4, giving ".png".
                string _temp_fileextension=GetUploadFileType(value,value.Length-value.LastIndexOf("."));
                //检查图片格式类型
                if(_temp_fileextension==".gif"|| _temp_fileextension==".jpg" || _temp_fileextension==".jpeg" || _temp_fileextension==".png" ||   _temp_fileextension==".bmp")
                {
                    //检查图片是否存在
                    try
                    {
                        // Loading the file proves it exists and decodes as an image; it is
                        // disposed at once so the file is not held open, and only the path is
                        // kept.
                        Image _image_temp=Image.FromFile(value);
                        _image_temp.Dispose();
                        _imagesealpic=value;
                    }
                    catch
                    {
                        // A load failure, or an extension outside the list, clears the path, which
                        // turns the picture watermark off in AddSealTextImages.
                        _imagesealpic="";
                    }
                }
                else
                {
                    _imagesealpic="";
                }
            }
        }
        /// <summary>
        /// 添加图片水印的字符串格式
        /// </summary>
        public StringFormatFlags SetImageSealFontFormatFlags
        {
            set
            {
                _imagesealfontformatflags=value;
            }
        }
        /// <summary>
        /// 添加图片水印的字符串字体
        /// </summary>
        public  System.Drawing.Font SetImageSealFont
        {
            set
            {
                 _imagesealfont =value;
            }
        }


        /// <summary>
        /// 添加图片水印的字符串颜色
        /// </summary>
        public Color SetImageSealFontColor
        {
            set
            {
                // An empty Color falls back to blue; until this setter runs the field holds
                // default(Color).
                if(value.IsEmpty)
                {
                    _settextcolor=Color.Blue;
                }
                else
                {
                    _settextcolor =value;
                }
            }
        }
        /// <summary>
        /// 获得扩展名
        /// </summary>
        public string Getimagefiletype
        {
            get
            {
			return _uploadimagetype;
            }            
        }
        /// <summary>
        /// 获得文件大小
        /// </summary>
        public int GetUploadsize
        {
            get
            {
			return _getuploadsize;
            }            
        }
        /// <summary>
        /// 获得上传文件名
        /// </summary>
        public string GetUploadFileName
        {
            get
            {
			return _uploadfilename;
            }            
        }
        /// <summary>
        /// 设置上传文件名
        /// </summary>
        public string SetUploadFileName
        {
            set
            {
			_setuploadfilename=value;
            }            
        }

        /// <summary>
        /// 下载图片的宽度
        /// </summary>
        public int SetimageWidth
        {
            set
            {
                _width=value;
            }
        }
        



        /// <summary>
        /// 下载图片的高度
        /// </summary>
        public int SetimageHeight
        {
            set
            {
                _height=value;
            }
        }




        /// <summary>
        /// 缩略图比例
        /// </summary>
        public  double SetimageZoomRate
        {
            set
            {
                _zoomRate=value;
            }
        }
        /// <summary>
        /// 设置ZIP压缩密码
        /// </summary>
        public string Setfilepassword
        {
            set
            {
                // A blank password is replaced by the digest of a fixed built-in phrase; either
                // way only the first 8 of the 32 upper-case hex characters from md5_screat_string
                // are kept.
                if(value=="")
                    _filepassword=tempstringclass.md5_screat_string("!melranor!").Substring(0,8);
                else
                    _filepassword=tempstringclass.md5_screat_string(value).Substring(0,8);
            }
        }





        #endregion



        #region 方法
        /// <summary>
        /// 上传文件
        /// 返回文件是否上传到服务器成功的布尔型值
        /// </summary>
        /// <param name="_postedFile">上传文件</param>
        /// <returns>true:上传成功；false:上传失败</returns>
        public bool FileUpload(HttpPostedFile _postedFile)
        {
            // Passing "ALL" (any value other than "IMG") makes the check use the caller's
            // allowed-type list instead of the built-in image list.
            bool _file_upresult=false;
            //检查上传文件格式是否符合要求，如果否则返回失败
            if(CheckUploadTypeSize(_postedFile,"ALL"))
            {
                try
                {
                    // Folder and name are joined by plain concatenation, so the upload path must
                    // end with a separator; the name comes from the check just above, which must
                    // run first.
                    _postedFile.SaveAs(_fileuploadpath+_uploadfilename);
                    _file_upresult=true;
                    _uploadfilemessage="文件操作成功！";
                }
                catch
                {
                    _file_upresult=false;
                    _uploadfilemessage="文件操作时在保存到服务器上时产生错误，请检查您的权限！";          
                }
            }
            return _file_upresult;
        }
        /// <summary>
        /// 为图片添加滴水印，同时附带图片的大小操作，如不需要操作可以设置为false，图片添加水印类型string string 与图片水印位置类型int,int二选一。
        /// 返回图片上传是否成功的布尔型值
        /// </summary>
        /// <param name="_postedFile">上传图片路径</param>
        /// <param name="_boolresize">是否调整图片大小</param>
        /// <returns>true：成功；false：失败</returns>
        public bool AddSealTextImages(HttpPostedFile _postedFile,bool _boolresize,bool _booladdsealtext,bool _booladdsealpic)
        {
            // Only names ending in jpg, bmp, png, gif or jpeg pass here; the allowed-type list is
            // ignored, but the size limit still applies.
            bool _file_upresult=false;
            if(CheckUploadTypeSize(_postedFile,"IMG"))
            {
                Image _thumbimage;
                Image.GetThumbnailImageAbort _imageAbort=null;
                System.IO.Stream _filestream=_postedFile.InputStream;
                System.IntPtr ptrImageAbort=new IntPtr();
                Image _image;
                try{
                    // If decoding fails, the upload stream is closed and false returned before any
                    // image or Graphics object exists.
                    _image=Image.FromStream(_filestream);
                }
                catch
                {
                    _filestream.Close();
                    _uploadfilemessage="操作不能正常进行，请检查你的操作！";
                    return false;
                }
                if(_boolresize)
                {
                    //图片大小缩放
                    if(_zoomRate!=1)
                    {
                        // A zoom rate other than 1 replaces the configured size with the source
                        // size scaled and truncated: 800x600 at 0.5 gives 400x300; at rate 1 the
                        // fixed _width and _height are used, so the aspect ratio is not kept.
                        _width=(int)(_image.Width*_zoomRate);
                        _height=(int)(_image.Height*_zoomRate);
                    }
                    // Null and a zero IntPtr fill the abort-callback arguments that
                    // GetThumbnailImage requires.
                    _thumbimage=_image.GetThumbnailImage(_width,_height,_imageAbort,ptrImageAbort);
                    
                }
                else
                {
                    // Without resizing, the image is copied into a new Bitmap at its own size, and
                    // _width and _height take that size so the picture watermark below can find
                    // the bottom edge.
                    _thumbimage=new Bitmap(_image);
                    _width=_thumbimage.Width;
                    _height=_thumbimage.Height;

                }

                
                // One Graphics draws both watermarks onto the output image, not onto the decoded
                // source.
                Graphics _graphics =Graphics.FromImage(_thumbimage);
                if(_booladdsealtext)
                {
                    // Text takes priority: when the text watermark is drawn, the picture watermark
                    // is switched off for this call even if it was requested.
                    _booladdsealpic=false;
                    SolidBrush _brush = new SolidBrush(_settextcolor);
                    StringFormat _StringFormat=new StringFormat();
                    _StringFormat.FormatFlags=_imagesealfontformatflags;
                    // Text is drawn with its top-left at (_textLocationX, _textLocationY), default
                    // (1,1), using the configured font, colour and format flags.
                    _graphics.DrawString(_imagesealtext,_imagesealfont,_brush,_textLocationX,_textLocationY,_StringFormat);
                    _brush.Dispose();
                    _StringFormat.Dispose();
                }
                // The picture watermark needs both the flag and a path that SetImageSealPic
                // accepted.
                if(_booladdsealpic && _imagesealpic!="")
                {
                    //为图片添加水印图片

                    //加载水印图片文件
                    Image _imageSeal = Image.FromFile(_imagesealpic);
                    float _sealImgWidth=_imageSeal.Width;
                    float _sealImgHeight=_imageSeal.Height;

                    //定义记录水印图片位置的 3 个顶点
                    PointF _topleft= new PointF(0,_height-_sealImgHeight);
                    // DrawImage maps the seal's top-left, top-right and bottom-left corners to
                    // these points, placing it unscaled in the image's bottom-left corner: with
                    // _height 120 and a 40x20 seal the points are (0,100), (40,100) and (0,120).
                    PointF _topright =new PointF(0+_sealImgWidth,_height-_sealImgHeight);
                    PointF _bottomLeft=new PointF(0,_height);
                    PointF[] _sealpoints ={_topleft,_topright,_bottomLeft};

                    _graphics.DrawImage(_imageSeal,_sealpoints);// 绘制图片
                    _imageSeal.Dispose();
                }
                try
                {
                    // Saved under the name chosen by the check, in the format its extension maps
                    // to through FileTypeToImageFormat.
                    _thumbimage.Save(_fileuploadpath+_uploadfilename,FileTypeToImageFormat(_uploadimagetype));
                    _file_upresult=true;
                    _uploadfilemessage="文件操作成功！";
                }
                catch
                {
                    _file_upresult=false;
                    _uploadfilemessage="文件操作时在保存到服务器上时产生错误，请检查您的权限！";          
                }
                // The upload stream, both images and the Graphics are released whether or not the
                // save succeeded.
                _filestream.Close();

                _image.Dispose();
                _thumbimage.Dispose();
                _graphics.Dispose();
            }
            return _file_upresult;
        }
        /// <summary>
        /// 用来返回站点/_webmanagefilepath目录(_webmanagefilepath为形参，并不真正是这个名字)下的所有目录和文件内容。
        /// 返回DataView对象，包括所有的目录和文件名。如果出错，返回空的DataView对象，错误信息存放在操作信息中。
        /// </summary>
        /// <param name="_webmanagefilepath">路径字符串（相对于站点的路径）</param>
        /// <returns>DataView</returns>
        public  DataView ShowDirectoryAndFile(string _webmanagefilepath)
        {
            //查询服务器排序所有目录和文件的名字。
            DataTable _directoryandfileDataTable=new DataTable();
            // Every column holds strings, size and date included, so callers get display-ready
            // text; each refusal below returns this empty table's view.
            _directoryandfileDataTable.TableName="ShowDirectoryAndFile";
            DataColumn _filetype=new DataColumn("FileType", Type.GetType("System.String"));
            DataColumn _imagetype=new DataColumn("TypeImage", Type.GetType("System.String"));
            DataColumn _filename=new DataColumn("FileName", Type.GetType("System.String"));
            DataColumn _filesize=new DataColumn("FileSize", Type.GetType("System.String"));
            DataColumn _fileupdatedata=new DataColumn("LastModifiedTime", Type.GetType("System.String"));
            _directoryandfileDataTable.Columns.Add(_filetype);
            _directoryandfileDataTable.Columns.Add(_imagetype);
            _directoryandfileDataTable.Columns.Add(_filename);
            _directoryandfileDataTable.Columns.Add(_filesize);
            _directoryandfileDataTable.Columns.Add(_fileupdatedata);

            // A blank path would resolve to the site root itself, so it is refused before
            // resolution.
            if(_webmanagefilepath.Trim()=="")
            {
                _uploadfilemessage="出错：您所指定的是站点目录，这对于系统来说是不安全的，系统拒绝你的请求！注意，目录必须要位于站点目录之下！";
                return _directoryandfileDataTable.DefaultView;
            }

            // GetPathInsideSite returns null for a path that resolves outside the site root, such
            // as "..\other", or that cannot be parsed.
            string _temp_fullpath=GetPathInsideSite(_webmanagefilepath);
            if(_temp_fullpath==null)
            {
                _uploadfilemessage="出错：您所指定的是站点目录，这对于系统来说是不安全的，系统拒绝你的请求！注意，目录必须要位于站点目录之下！";
                return _directoryandfileDataTable.DefaultView;
            }

            // CheckDirectoryPathExist creates the folder when it is missing, leaving a message,
            // and returns a DirectoryInfo after the attempt.
            System.IO.DirectoryInfo _temp_serverinfo=CheckDirectoryPathExist(_temp_fullpath);
            if(_temp_serverinfo==null)
            {
                return _directoryandfileDataTable.DefaultView;
            }
                //生成获得目录列表集合对象
                System.IO.DirectoryInfo[] _adirectory =_temp_serverinfo.GetDirectories();
                int i=0;
                DataRow _directoryDataRow;
                foreach(System.IO.DirectoryInfo _directory in _adirectory)
                {
                    _directoryDataRow=_directoryandfileDataTable.NewRow();
                    _directoryDataRow["FileType"]="Directory";
                    _directoryDataRow["TypeImage"]="images\\folder.gif";
                    // Folder names are shown upper-cased, with no size and a day-precision
                    // yyyy-MM-dd date.
                    _directoryDataRow["FileName"]=_directory.Name.ToString().ToUpper();
                    _directoryDataRow["FileSize"]="";
                    _directoryDataRow["LastModifiedTime"]=tempstringclass.day2string(_directory.LastWriteTime);
                    _directoryandfileDataTable.Rows.Add(_directoryDataRow);
                    i=i+1;
                }
                //生成获得文件列表集合对象
                System.IO.FileInfo[] _afiles =_temp_serverinfo.GetFiles();
                DataRow _fileDataRow;
                foreach(System.IO.FileInfo _file in _afiles)
                {
                       // A file named web.config, in any letter case, is left out of the listing.
                       if(_file.Name.ToString().ToLower()!="web.config")
                    {
                        _fileDataRow=_directoryandfileDataTable.NewRow();
                        //显示文件类型时不能显示点（.）
                        string _replace_string=_file.Extension.ToString().Replace(".","");
                        // The type column is upper-cased, but the icon test passes the extension
                        // in its original case to CheckFileType, whose comparison is exact:
                        // "Report.Doc" shows "DOC" and gets images\Doc.gif only if "Doc" is in the
                        // allowed list, otherwise images\file.gif.
                        _fileDataRow["FileType"]=_replace_string.ToUpper();
                        //检查图片类型与显示
                        if(CheckFileType(_replace_string))
                            _fileDataRow["TypeImage"]="images\\"+_replace_string+".gif";
                        else
                            _fileDataRow["TypeImage"]="images\\file.gif";
                        _fileDataRow["FileName"]=_file.Name.ToString();
                        long _temp_filesize=_file.Length;
                        string _temp_filesizestring="";
                        // Sizes use decimal units, truncating integer division and strict
                        // thresholds: 2,500,000 bytes shows "2 M", 1,500 shows "1 KB", and exactly
                        // 1,000 shows "1000 B".
                        if(_temp_filesize>1000000)
                            _temp_filesizestring=_temp_filesize/1000000+" M";
                        else if(_temp_filesize>1000)
                            _temp_filesizestring=_temp_filesize/1000+" KB";
                        else
                             _temp_filesizestring=_temp_filesize+" B";
                        _fileDataRow["FileSize"]=_temp_filesizestring;
                        _fileDataRow["LastModifiedTime"]=tempstringclass.day2string(_file.LastWriteTime);
                        _directoryandfileDataTable.Rows.Add(_fileDataRow);
                    }
                    i=i+1;
                }
                // Dates are fixed-width yyyy-MM-dd text, so this descending text sort puts the
                // newest day first, with folders and files sorted together.
                _directoryandfileDataTable.DefaultView.Sort="LastModifiedTime DESC";
                _uploadfilemessage="成功获得站点目录/"+_webmanagefilepath+"下的所有文件！";
                return _directoryandfileDataTable.DefaultView;
        }
        /// <summary>
        /// 用来返回站点/_webshowfilepath(_webshowfilepath为形参，并不真正是这个名字)指定文件内容。
        /// 返回StringBuilder对象。如果出错，返回空的StringBuilder对象，错误信息存放在操作信息中。
        /// </summary>
        /// <param name="_webshowfilepath">文件路径字符串</param>
        /// <returns>StringBuilder</returns>
        public System.Text.StringBuilder ShowFileContent(string _webshowfilepath)
        {
            System.Text.StringBuilder _show_content=new System.Text.StringBuilder();
            // Blank and outside-site paths are refused as in ShowDirectoryAndFile, and an empty
            // builder is returned.
            if(_webshowfilepath.Trim()=="")
            {
                _uploadfilemessage="出错：您所指定的并非是站点下的文件，这对于系统来说是不安全的，系统拒绝你的请求！注意，文件必须要位于站点或站点目录之下！";
                return _show_content.Append("");
            }
            string _temp_fullfilepath=GetPathInsideSite(_webshowfilepath);
            if(_temp_fullfilepath==null)
            {
                _uploadfilemessage="出错：您所指定的并非是站点下的文件，这对于系统来说是不安全的，系统拒绝你的请求！注意，文件必须要位于站点或站点目录之下！";
                return _show_content.Append("");
            }
            //读取指定文件，如果出错，则跳到 Catch进行代码，最后返回错误。
            try
            {
                    // The file is read with Encoding.Default, the system ANSI code page, not
                    // UTF-8; any failure, a missing file included, is caught and the full
                    // exception text goes into the message.
                    System.IO.FileStream _regfiles=new System.IO.FileStream(_temp_fullfilepath,System.IO.FileMode.Open,System.IO.FileAccess.Read);
                    System.IO.StreamReader _regstreamreader=new System.IO.StreamReader(_regfiles,System.Text.Encoding.Default);
                    _show_content.Append(_regstreamreader.ReadToEnd().ToString());
                    _regstreamreader.Close();
                    _uploadfilemessage="成功获得站点站点下"+_webshowfilepath+"的文件内容！";
            }
            catch(Exception e)
            {
                _uploadfilemessage="出错："+e.ToString();
                return _show_content.Append("");
            }
            return _show_content;
        }

        #endregion



        #region 私有方法
        /// <summary>
        /// 获得位于站点目录之下的完整路径，不在站点目录之下时返回null
        /// </summary>
        private string GetPathInsideSite(string _temp_path)
        {
            try
            {
                // When the runtime reports no application root, the input is resolved against the
                // current directory with no containment check.
                string _siteroot=HttpRuntime.AppDomainAppPath;
                if(_siteroot==null||_siteroot=="")
                    return System.IO.Path.GetFullPath(_temp_path);
                _siteroot=System.IO.Path.GetFullPath(_siteroot);
                string _separator=System.IO.Path.DirectorySeparatorChar.ToString();
                // The trailing separator stops a sibling such as C:\www2 from passing the prefix
                // test for root C:\www\.
                if(!_siteroot.EndsWith(_separator))
                    _siteroot=_siteroot+_separator;
                // GetFullPath collapses ".." segments before the test, so root C:\www\ with input
                // ..\other\a.txt gives C:\other\a.txt and is refused; a rooted input replaces the
                // root in Combine and is tested as given.
                string _fullpath=System.IO.Path.GetFullPath(System.IO.Path.Combine(_siteroot,_temp_path));
                if(_fullpath.StartsWith(_siteroot,StringComparison.OrdinalIgnoreCase))
                    return _fullpath;
            }
            catch
            {
            }
            // Any exception from path parsing, e.g. illegal characters, also yields null.
            return null;
        }
        private ImageFormat FileTypeToImageFormat(string _temp_imagetype)
        {
            // Expects the dotted lower-case form stored in _uploadimagetype; any value not
            // matched, ".jpeg" included, is saved as JPEG.
            switch(_temp_imagetype.ToLower())
            {
                case ".jpg":
                    return ImageFormat.Jpeg;
                case "jpge":
                    return ImageFormat.Jpeg;
                case ".bmp":
                    return ImageFormat.Bmp;
                case ".gif":
                    return ImageFormat.Gif;
                case ".png":
                    return ImageFormat.Png;
            }
            return ImageFormat.Jpeg;
        }
        /// <summary>
        /// 得到上传文件尾缀字符串
        /// </summary>
        /// <param name="_temp_filename">文件名称</param>
        /// <param name="_temp_length">获得尾缀字符串长度</param>
        /// <returns>小写字符串</returns>
        private string GetUploadFileType(string _temp_filename,int _temp_length)
        {
            // Returns the last _temp_length characters, lower-cased; the caller passes the
            // distance from the last dot to the end, so the dot is included.
            string _temp_filelengthstring=_temp_filename.Substring(_temp_filename.Length-_temp_length).ToLower();
            return _temp_filelengthstring;
        }
        private bool CheckFileType(string _tempfiletype)
        {
            // True only when the value equals one entry of the comma-split list exactly, case and
            // spaces included: "gif" matches "jpg,gif" but not "jpg, gif".
            bool _IsCheckType=false;
            char[] _str_types={','};
            string[] _arr_types=_allowfileuploadtype.Split(_str_types);
            for(int j=0;j<_arr_types.Length;j++)
            {
                if(_tempfiletype==_arr_types[j])
                    _IsCheckType=true;
            }
            return _IsCheckType;
        }
        /// <summary>
        /// 检查上传文件的类型名称与设定大小
        /// </summary>
        private bool CheckUploadTypeSize(HttpPostedFile _postedFile,string _dofiletype)
        {
            //检查图片类型是否符合要求
            bool _temp_checkresult=false;
            string[] _str_types;
            char[] _str_complexs={','};
            // "IMG" selects a fixed image list; any other value selects the configured allowed
            // list.
            if(_dofiletype=="IMG")
            {
                string _imgtype="jpg,bmp,png,gif,jpeg";
                _str_types=_imgtype.Split(_str_complexs);
            }
            else
            {
                _str_types=_allowfileuploadtype.Split(_str_complexs);
            }
            string _filenamestring=_postedFile.FileName;

            for(int i=0;i<_str_types.Length;i++)
            {
                // The test is a case-insensitive suffix match on the client file name, and the
                // first matching entry wins: "a.JPEG" matches the "jpeg" entry and records
                // ".jpeg".
                if(_filenamestring.ToLower().EndsWith("."+_str_types[i].ToLower()))
                    {
                         _temp_checkresult=true;
                        _uploadimagetype="."+_str_types[i].ToLower();

                        break;
                    }
            }
            if(_temp_checkresult)
            {
                //检查图片大小是否符合要求
                if(_postedFile.ContentLength>_allowfileuploadsize)
                {
                    _temp_checkresult=false;
                    _uploadfilemessage="上传文件超过系统规定的大小！";
                }
                else
                {
                    _temp_checkresult=true;
                    _getuploadsize=_postedFile.ContentLength;
                    // The name is the caller's base name or, when unset, a generated one, followed
                    // by the matched extension: "photo" with ".png" gives "photo.png".
                    _uploadfilename=_setuploadfilename;
                    if(_uploadfilename==""||_uploadfilename==null)
                    {
                        // RandomFileName(1000) gives a 14-digit local timestamp followed by a
                        // random number from 0 to 999.
                        _uploadfilename=tempstringclass.RandomFileName(1000);
                    }
                    _uploadfilename=_uploadfilename+_uploadimagetype;
                }
            }
            else
            {
                _uploadfilemessage="上传文件并非是系统规定的类型！";
            }
            return _temp_checkresult;

        }
        /// <summary>
        /// 检查指定的文件路径,如果不存在则创建病反回一个DirectoryInfo对象
        /// </summary>
        /// <param name="_temp_filepath">指定的文件路径</param>
        /// <returns>DirectoryInfo对象</returns>
        private  System.IO.DirectoryInfo CheckDirectoryPathExist(string _temp_filepath)
        {
            // An existing folder is returned at once; a missing one is created and an error-style
            // message left, and exceptions become messages. The same DirectoryInfo is returned on
            // every other path too.
            System.IO.DirectoryInfo dinfo=new System.IO.DirectoryInfo(_temp_filepath);
            try
            {
                if(dinfo.Exists)
                {
                    return dinfo;
                }
                else
                {
                    dinfo.Create();
                    _uploadfilemessage="出错："+_temp_filepath+"目录并不存在，请检查！注意，此目录必须要位于站点目录之下";
                }
            }
            catch(System.IO.DirectoryNotFoundException e)
            {
                _uploadfilemessage="出错："+e.ToString();
            }
            catch(System.Security.SecurityException e)
            {
                _uploadfilemessage="出错："+e.ToString();
            }
            catch(System.ArgumentException e1)
            {
                _uploadfilemessage="出错："+e1.ToString();
            }
            catch(Exception e)
            {
                _uploadfilemessage="出错："+e.ToString();
            }
            return dinfo;
        }

        #endregion
    }
}
