' Shared helpers for the site: license level, host fingerprinting, resource extraction, message
' popups and file size formatting. Registration data lives in the RegData table, and GetVersion
' compares its Hash2 with a SHA1 of the serial plus GetHostHash, which itself hashes a disk
' PNPDeviceID read through WMI and the bin path. Both results are cached in HttpRuntime.Cache with
' a one-day sliding window, so UpdateRegData drops the cached level to force the next GetVersion
' to recheck. GetTitle and GetVersion may redirect the current request to register.aspx when
' registration is missing or does not match.
Imports System.Net.Sockets
Imports System.IO
Imports System.Reflection
Imports System.Data
Imports System.Web
Imports System.Web.Caching
Imports SytaZo.Net

Public Class AppHelper
    Public Shared Function GetTitle()
        Dim ClientLanguage As String = AppHelper.GetString("")
        Dim CurrentContext As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim LanguageCookies As System.Web.HttpCookie = CurrentContext.Request.Cookies("DefaultLanguage")
        ' At the enterprise level the title is read from a text file in App_Data, with the zh-tw
        ' file chosen by the DefaultLanguage cookie, while the personal level returns a fixed
        ' string whatever the cookie says. Any other level redirects with endResponse True, which
        ' ends the request, so the empty return is not reached in a normal request.
        If GetVersion() = mfVersion.Enterprise Then
            Select Case LanguageCookies.Value.ToLower
                Case "zh-tw"
                    Return IO.File.ReadAllText(String.Format("{0}\App_Data\tw.Title.txt", System.Web.HttpRuntime.AppDomainAppPath), System.Text.Encoding.Default)

                Case Else
                    Return IO.File.ReadAllText(String.Format("{0}\App_Data\Title.txt", System.Web.HttpRuntime.AppDomainAppPath), System.Text.Encoding.Default)
            End Select
        ElseIf GetVersion() = mfVersion.OnePersonal Then
            Select Case LanguageCookies.Value.ToLower
                Case "zh-tw"
                    Return "Hyperweb FTP Portal 2.0 "

                Case Else
                    Return "Hyperweb FTP Portal 2.0 "
            End Select
        Else
            CurrentContext.Response.Redirect("register.aspx", True)
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Makes sure a file exists by writing it out from the WebFtp assembly's embedded resources
    ''' when it is absent, while an existing file is left untouched and reported as True. The
    ''' resource name is the file name prefixed with "WebFtp._", so C:\site\App_Data\Info.dat looks
    ''' for WebFtp._Info.dat, and False means no such resource exists.
    ''' </summary>
    Public Shared Function CreateResourceFile(ByVal fullpath As String) As Boolean
        Dim finfo As New System.IO.FileInfo(fullpath)
        If finfo.Exists = False Then
            Dim resAssembly As Assembly
            resAssembly = Assembly.Load("WebFtp")
            Dim resStream As IO.Stream = resAssembly.GetManifestResourceStream(String.Format("WebFtp._{0}", finfo.Name))
            If Not resStream Is Nothing Then
                Dim bytes(resStream.Length - 1) As Byte
                resStream.Read(bytes, 0, bytes.Length)
                resStream.Close()
                Dim newstream As Stream = System.IO.File.Create(fullpath)
                newstream.Write(bytes, 0, bytes.Length)
                newstream.Close()
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Rechecks the stored registration. For one fixed serial the local Hash1 must equal the
    ''' current host hash, or the RegData rows are deleted. Any other serial asks the remote portal
    ''' service for Hash2 and stores it when it differs, and errors from that call are swallowed,
    ''' leaving RegData as it was.
    ''' </summary>
    Public Shared Sub RemoteHash()
        Dim mydal As New MyDAL()
        Dim regdt As DataTable = mydal.ExecuteGetTable("Select * from RegData")
        If regdt.Rows.Count > 0 Then
            Dim vServerial As String = regdt.Rows(0).Item("SerialNo")
            If vServerial = "00000-00000-00000-00000-00000" Then
                Dim hostHash2 As String = GetHostHash()
                If hostHash2 <> regdt.Rows(0).Item("Hash1") Then
                    mydal.ExecuteNonQuery("Delete RegData ")
                End If
            Else
                Try
                    Dim portal As New valnetec.FtpPortal()
                    Dim hashString As String = portal.FtpPortalGetHash2(vServerial)
                    If hashString <> regdt.Rows(0).Item("Hash2") Then
                        Dim params As New ArrayList
                        params.Add(New Object() {"@Hash2", hashString})
                        mydal.ExecuteNonQuery("Update RegData set Hash2=@Hash2", params, 1, Nothing)
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    Public Shared Function UpdateRegData(ByVal sn As String, ByVal Hash1 As String, ByVal Hash2 As String) As Integer
        Dim mydal As New MyDAL()
        Dim regdt As DataTable = mydal.ExecuteGetTable("Select * from RegData")
        Dim params As New ArrayList
        params.Add(New Object() {"@sn", sn})
        params.Add(New Object() {"@Hash1", Hash1})
        params.Add(New Object() {"@Hash2", Hash2})
        If regdt.Rows.Count > 0 Then
            mydal.ExecuteNonQuery("Update RegData set SerialNo=@sn,Hash1=@Hash1,Hash2=@Hash2", params, 1, Nothing)
            Msgbox("重新註冊成功!!")
        Else
            mydal.ExecuteNonQuery("Insert into RegData(SerialNo,Hash1,Hash2) values(@sn,@Hash1,@Hash2)", params, 1, Nothing)
            Msgbox("註冊成功!!")
        End If
        ' Removing the cached level forces the next GetVersion to reread RegData instead of
        ' waiting out the one-day cache.
        System.Web.HttpRuntime.Cache.Remove("mfVersion")
    End Function
    ''' <summary>
    ''' On any failure, including the remote call, this returns a two-element array of empty
    ''' strings, so callers can index both slots without a null check.
    ''' </summary>
    Public Shared Function RegisterServer(ByVal sn As String) As String()
        Dim strs As String()
        Try
            Dim host1 As String = GetHostHash()
            Dim portal As New valnetec.FtpPortal()
            strs = portal.FtpPortalRegisterServer(sn, host1)
        Catch ex As Exception
            strs = New String() {"", ""}
        End Try
        Return strs
    End Function

    Public Shared Function GetHostHash() As String
        Dim hashvalue As String = System.Web.HttpRuntime.Cache("GetHostHash")
        If hashvalue Is Nothing Then
            ' The host fingerprint is the uppercase hex SHA1 of the lowercased disk PNPDeviceID,
            ' the lowercased bin directory and the text FtpPortal, so moving the site to another
            ' folder or disk changes it.
            Dim HddNo = GetHddNo().ToLower
            Dim Path = HttpRuntime.BinDirectory.ToLower
            hashvalue = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile( _
            String.Format("{0}{1}{2}", HddNo, Path, "FtpPortal"), "SHA1")
            ' The sliding one-day expiry with NotRemovable priority keeps the value until a full
            ' day passes without any read.
            HttpRuntime.Cache.Add("GetHostHash", hashvalue, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(1, 0, 0, 0), Caching.CacheItemPriority.NotRemovable, Nothing)
        End If
        Return hashvalue
    End Function


    Public Enum mfVersion
        NoRegister = 0
        OnePersonal = 1
        Enterprise = 2
    End Enum
    Public Shared Function GetVersion() As mfVersion
        ' A cached level skips the database read and any redirect.
        If System.Web.HttpRuntime.Cache("mfVersion") Is Nothing = False Then
            Return CType(System.Web.HttpRuntime.Cache("mfVersion"), mfVersion)
        End If
        ' Casting the empty cache entry yields NoRegister (0), which stays the result when a
        ' matching serial starts with neither 00 nor WF.
        Dim mfVsersion As mfVersion = CType(System.Web.HttpRuntime.Cache("mfVersion"), mfVersion)
        Dim mydal As New MyDAL
        Dim regdt As DataTable = mydal.ExecuteGetTable("Select * from RegData")
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        ' Only exactly one RegData row counts as registered, and zero rows or several give
        ' NoRegister.
        If regdt.Rows.Count = 1 Then
            Dim Hash2 As String = _
            System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile( _
            String.Format("{0}{1}{2}", regdt.Rows(0).Item("SerialNo"), GetHostHash, "FtpPortal"), "SHA1")
            If String.Format("{0}", regdt.Rows(0).Item("Hash2")) <> Hash2 Then
                Dim cp As String = ""
                ' Strips the application path so the check sees a site-relative URL. With
                ' ApplicationPath /webftp and RawUrl /WebFtp/Register.aspx?x=1, the lowercased URL
                ' minus 7 characters is /register.aspx?x=1, which skips the redirect and avoids a
                ' redirect loop on the register page itself.
                If context.Request.ApplicationPath = "/" Then
                    cp = context.Request.RawUrl.ToLower
                Else
                    cp = context.Request.RawUrl.ToLower.Substring(context.Request.ApplicationPath.Length)
                End If
                If cp.StartsWith("/register.aspx") = False Then
                    ' Redirect with True ends the request, so the NoRegister assignment and the
                    ' caching below run only when the request is already for register.aspx.
                    System.Web.HttpContext.Current.Response.Redirect("register.aspx", True)
                End If
                mfVsersion = mfVersion.NoRegister
            Else
                Dim LeftStr As String = Left(regdt.Rows(0).Item("SerialNo"), 2)
                Select Case LeftStr
                    Case "00"
                        mfVsersion = _
                        mfVersion.OnePersonal
                    Case "WF"
                        mfVsersion = _
                        mfVersion.Enterprise
                End Select
            End If
        Else
            mfVsersion = mfVersion.NoRegister
        End If
        HttpRuntime.Cache.Add("mfVersion", mfVsersion, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(1, 0, 0, 0), Caching.CacheItemPriority.NotRemovable, Nothing)
        Return mfVsersion
    End Function
    Public Shared Function GetHddNo() As String
        Return GetHostValue("CIM_DiskDrive", "PNPDeviceID")
    End Function

    ''' <summary>
    ''' Returns the named property from the first WMI object that has it. With no objects it returns
    ''' an empty string, and any exception's message is returned as the value instead.
    ''' </summary>
    Private Shared Function GetHostValue(ByVal className As String, ByVal propertyName As String) As String
        Dim selectQuery As New System.Management.SelectQuery(className)
        Dim search As New System.Management.ManagementObjectSearcher(selectQuery)
        Try
            Dim count As Integer = 0
            Dim info As System.Management.ManagementObject
            For Each info In search.Get()
                Dim cdt1 As System.Management.PropertyData
                For Each cdt1 In info.Properties
                    If cdt1.Name = propertyName Then
                        Return Convert.ToString(cdt1.Value)
                    End If
                Next
            Next
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

  
    ''' <summary>
    ''' Cache entries using this dependency drop whenever App_Data\Info.dat changes.
    ''' </summary>
    Public Shared Function CD() As Caching.CacheDependency
        ' BuildPath lets the join work whether or not AppDomainAppPath ends in a backslash.
        Return New Caching.CacheDependency(BuildPath(HttpRuntime.AppDomainAppPath) & "App_Data\Info.dat")
    End Function

    Public Shared Function BuildPath(ByVal spath As String) As String
        If Not spath.EndsWith("\") Then
            spath &= "\"
        End If
        Return spath
    End Function

    Public Shared Function GetString(ByVal key As String) As String
        Return SytaZo.Net.AppHelper.GetString(key)
    End Function

    ''' <summary>
    ''' Builds a positioned, closable popup as HTML, CSS and script and stores it in the request's
    ''' Items under msg, replacing any earlier message in the same request, and does nothing outside
    ''' a request. Both a literal \n and CRLF in msg become line breaks, and with autoclose the box
    ''' hides after 5000 ms.
    ''' </summary>
    Public Shared Sub Msgbox(ByVal msg As String, Optional ByVal autoclose As Boolean = True)
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        If context Is Nothing Then
            Exit Sub
        End If
        Dim strValue As New Text.StringBuilder
        strValue.Append("<style>" & vbCrLf)
        strValue.Append(".box-11 { " & vbCrLf)
        strValue.Append(" border: black 1px solid; overflow: auto; padding: 5px ;" & vbCrLf)
        strValue.Append(" text-align: left; vertical-align: middle; position: absolute; border: 1px solid black; background-color: #FF9; opacity: 0.92; filter: alpha( opacity=92 ); -moz-opacity: 0.92 ;" & vbCrLf)
        strValue.Append("}" & vbCrLf)
        strValue.Append("</style>" & vbCrLf)
        strValue.AppendFormat("<div id='systemMsg' class='box-11'>&nbsp;{0} <img src='images/icon_closed.gif' title='關閉' alt='關閉' onclick='HiddenMessage();'> &nbsp;</div>" & vbCrLf, msg.Replace("\n", "<br />").Replace(vbCrLf, "<br />"))
        strValue.Append("<script>" & vbCrLf)
        strValue.Append("    var left,top,systemMsg;" & vbCrLf)
        strValue.Append("    systemMsg=document.getElementById('systemMsg');" & vbCrLf)
        strValue.Append("    left=(window.screen.availWidth/2-systemMsg.clientWidth/2);" & vbCrLf)
        strValue.Append("    top=(window.screen.availHeight/2-systemMsg.clientHeight/2);" & vbCrLf)
        strValue.Append("    if(left<30)left=30;" & vbCrLf)
        strValue.Append("    if(top<30)top=30;" & vbCrLf)
        strValue.Append("    systemMsg.style.left = left+'px';" & vbCrLf)
        strValue.Append("    systemMsg.style.top = top+'px';" & vbCrLf)
        strValue.Append("    systemMsg.style.display='block';" & vbCrLf)
        If autoclose Then
            strValue.Append("    setTimeout('HiddenMessage()',5000)" & vbCrLf)
        End If
        strValue.Append("function HiddenMessage(){" & vbCrLf)
        strValue.Append("    systemMsg.style.display='none';" & vbCrLf)
        strValue.Append("}" & vbCrLf)
        strValue.Append("</script>" & vbCrLf)
        context.Items("msg") = strValue.ToString
    End Sub

    ''' <summary>
    ''' Picks the largest unit the length strictly exceeds, so exactly 1024 shows as 1024 bytes
    ''' while 1536 shows as 1.5 KB. Results keep up to two decimals and end with a space.
    ''' </summary>
    Public Shared Function DisplayFileSize(ByVal fLength As Long) As String
        Dim strValue As String = "" '顯示文字大小
        Select Case fLength
            Case Is > 1099511627776 '1024*1024*1024*1024   
                strValue = String.Format("{0:0.##} TB ", fLength / 1099511627776)
            Case Is > 1073741824 '1024*1024*1024 
                strValue = String.Format("{0:0.##} GB ", fLength / 1073741824)
            Case Is > 1048576 '1024*1024 
                strValue = String.Format("{0:0.##} MB ", fLength / 1048576)
            Case Is > 1024  '1024 
                strValue = String.Format("{0:0.##} KB ", fLength / 1024)
            Case Else
                strValue = String.Format("{0:0.##} bytes ", fLength)
        End Select
        Return strValue
    End Function
End Class
