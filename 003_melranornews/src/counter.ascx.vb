Imports melranor.article.twotipclass
Imports System.Configuration

Public MustInherit Class counter
    Inherits System.Web.UI.UserControl
    Protected Label_counter As System.Web.UI.WebControls.Label

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the visitor statistics in one label. Most counts come from a single
    ''' GetWebCurrentCounter result, the online count comes from application state, and the
    ''' visitor's origin comes from a second lookup.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bullet As String = "<FONT color=#003366><FONT face=Wingdings>q</FONT></FONT>"
        Dim ThisIpAddress As String
        Dim changeinfo As CounterInfo
        Dim changedate As iStringClass
        Dim changeIp As iAddressClass
        Dim readclass As iCounterClass
        ThisIpAddress = Request.UserHostAddress
        ' Both helper objects are obtained through HowToUsingMelranor, using the assembly path
        ' from the AppSettings AssemblyFilePath entry.
        changedate = HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        readclass = HowToUsingMelranor.iCounterClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' Set before GetWebCurrentCounter is called, so the counter read uses ConnstringA.
        readclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        changeinfo = readclass.GetWebCurrentCounter()
        ' Every line starts with the same Wingdings bullet. ONLINENUMBER is read from application
        ' state rather than from changeinfo.
        Label_counter.Text = bullet & "  今天是：<B>" & changedate.day2string(changeinfo.TodayDateTime) & "</B><br>" & _
                            bullet & "  总访问人数：<B>" & changeinfo.TotalCount & "</B> 人<br>" & _
                            bullet & "  今日访问人数：<B>" & changeinfo.TodayCount & "</B> 人<BR>" & _
                            bullet & "  目前在线人数：<B>" & Application.Item("ONLINENUMBER") & "</B> 人<BR>" & _
                            bullet & "  今日内部访问：<B>" & changeinfo.InsideTodayCount & "</B> 人<BR>" & _
                            bullet & "  今日外部访问：<B>" & changeinfo.OutTodayCount & "</B> 人<BR>" & _
                            bullet & "  昨日访问：<B>" & changeinfo.YesterdayCount & "</B> 人<BR>" & _
                            bullet & "  本月访问人数：<B>" & changeinfo.ThisMonthCount & "</B> 人<BR>" & _
                            bullet & "  上月访问：<B>" & changeinfo.LastMonthCount & "</B> 人<BR>" & _
                            bullet & "  您的IP是：" & ThisIpAddress & "<BR>"
        changeIp = HowToUsingMelranor.iAddressClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The address lookup uses ConnstringB, a different setting from the counter's ConnstringA.
        changeIp.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        ' Appended after the statistics with &=, so the origin line always comes last and has no
        ' trailing <BR>.
        Label_counter.Text &= bullet & "  您来自：" & changeIp.IpAddressChangeToTrueAddress(ThisIpAddress)
    End Sub

End Class
