Imports System.Web
Imports System.Web.SessionState
Imports melranor.article
Public Class flashGlobal
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Runs once when the application starts. It first deletes the temp folder under "websitepath",
    ''' then loads site settings through GetWebSystemInfo. The path is joined by plain
    ''' concatenation, so "websitepath" must end with a backslash. For example, "D:\site\" gives
    ''' "D:\site\temp\".
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序启动时引发
        ' 用于初始化应用程序的代码
        If System.IO.Directory.Exists(System.Configuration.ConfigurationSettings.AppSettings("websitepath") & "temp\") Then
            ' The True argument deletes the folder together with all its files and subfolders.
            ' Without it, Delete throws if the folder is not empty.
            System.IO.Directory.Delete(System.Configuration.ConfigurationSettings.AppSettings("websitepath") & "temp\", True)
        End If
        Dim iss As twotipclass.iSystemClass
        ' Bound 13 gives fourteen slots, 0 to 13, so adding a key means raising this bound.
        ' Application_BeginRequest later reads "interipstar" and "interipend" from Application
        ' state, and both also appear in this list.
        Dim applicationKeys(13) As String
        applicationKeys(0) = "copyright"
        applicationKeys(1) = "WebTitle"
        applicationKeys(2) = "addreadme"
        applicationKeys(3) = "weburl"
        applicationKeys(4) = "htmlurl"
        applicationKeys(5) = "webmastermail"
        applicationKeys(6) = "EmailFlag"
        applicationKeys(7) = "SMTPServer"
        applicationKeys(8) = "opentime"
        applicationKeys(9) = "badword"
        applicationKeys(10) = "uploadFlag"
        applicationKeys(11) = "iflockip"
        applicationKeys(12) = "interipstar"
        applicationKeys(13) = "interipend"

        iss = twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The connection string is set on the instance before GetWebSystemInfo is called, which is
        ' the order both calls here need.
        iss.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnstringA")
        iss.GetWebSystemInfo(applicationKeys)

    End Sub
    ''' <summary>
    ''' This string flag holds "false" or "true". It is reset to "false" at session start and end,
    ''' and set to "true" after one count in Application_BeginRequest. As long as it reads "true",
    ''' no further count is added.
    ''' </summary>
    Public user_v_state As String
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话开始时引发
        Application.Lock()
        ' The Lock/UnLock pair makes the read, add and write one step, so two sessions starting
        ' together cannot both read the same value. CInt of a missing item gives 0, so the first
        ' session stores 1.
        Application.Item("ONLINENUMBER") = CInt(Application.Item("ONLINENUMBER")) + 1

        user_v_state = "false"

        Application.UnLock()
        ' The begin-request handler is called directly while the flag has just been set to
        ' "false", so the new session is counted at once.
        Application_BeginRequest(sender, e)
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在请求开始时引发
        Application.Item("StartTime") = Date.Now
        If user_v_state = "false" Then
            Dim ic As twotipclass.iCounterClass
            Dim ia As twotipclass.iAddressClass
            ic = twotipclass.HowToUsingMelranor.iCounterClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            ic.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnstringA")
            ia = twotipclass.HowToUsingMelranor.iAddressClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            ia.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnstringB")
            ' The client address and both bounds go through ChangeIpAdressToInt64 and are compared
            ' with strict > and <. A client whose value equals either bound takes the False
            ' branch, the same as one outside the range.
            If ia.ChangeIpAdressToInt64(Request.UserHostAddress) > ia.ChangeIpAdressToInt64(CStr(Application.Item("interipstar"))) And ia.ChangeIpAdressToInt64(Request.UserHostAddress) < ia.ChangeIpAdressToInt64(CStr(Application.Item("interipend"))) Then
                ic.AddWebCurrentCounter(True)
            Else
                ic.AddWebCurrentCounter(False)
            End If
            user_v_state = "true"
        End If
    End Sub

    Sub Application_EndRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在请求结束时引发
        Dim stime As Date
        Dim ltime As Date = CDate(Application.Item("StartTime"))
        stime = Date.Now
        Dim elapsed As System.TimeSpan = stime.Subtract(ltime)
        ' Only responses whose ContentType is exactly "text/html" get the footer, so images or
        ' file downloads with other types are left unchanged. The footer markup ends with its own
        ' closing body and html tags.
        If Response.ContentType = "text/html" Then
            Response.Write("<table width=" & Chr(34) & "100%" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " align=" & Chr(34) & "center" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & "><tr><td align='center' width='100%'><font color='Silver'>DOTNET新闻系统1.1B0811ACCESS版   MELRANOR  </font></td></tr></table></body></html>")
        End If

    End Sub
    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        '在请求的安全授权

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' 在错误发生时引发

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话结束时引发

        Application.Lock()
        ' This is the decrement that matches the increment in Session_Start, under the same lock.
        Application.Item("ONLINENUMBER") = CInt(Application.Item("ONLINENUMBER")) - 1
        Application.UnLock()

        user_v_state = "false"

        Session.Abandon()
    End Sub

    ''' <summary>
    ''' Resets the online count when the application ends.
    ''' </summary>
    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序结束时引发
        Application.Item("ONLINENUMBER") = 0

    End Sub

End Class
