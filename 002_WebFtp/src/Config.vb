Imports System.Data
Imports System.Web
Imports System.Web.Caching
Imports System.Web.Configuration
Imports AppHelper
Public Class Config
    Public Shared Function GetValue(ByVal key As String) As String
        ' Cached entries are keyed "Config-" plus the setting name, so a hit skips the database
        ' entirely until the entry expires or Modify or Delete removes it.
        If Not HttpRuntime.Cache("Config-" & key) Is Nothing Then Return HttpRuntime.Cache("Config-" & key)
        Dim RetVal As String
        Dim objDb As New MyDAL
        Dim lstParm As New ArrayList
        lstParm.Add(New Object(){"cKey", key})
        ' Formatting through "{0}" turns a missing row or a DBNull value into ""; a failed query
        ' throws, so nothing is cached.
        RetVal = String.Format("{0}", objDb.ExecuteScalar("Select cValue from Config Where cKey=@cKey", lstParm))
        ' A stored empty value is treated like a missing row, so an empty m_Port still yields
        ' "21", and unknown keys yield "".
        If RetVal = "" Then
            Select Case key
                Case "AllowAny"
                    RetVal = "True"
                Case "ShowIpAddr"
                    RetVal = "True"
                Case "m_Port"
                    RetVal = "21"
                Case "m_PASV"
                    RetVal = "True"
                Case "m_MsgLevel"
                    RetVal = "2"
                Case "MaxSize"
                    RetVal = "4096"
                Case "AllowEdit"
                    RetVal = "txt,htm,html"
                Case "Username"
                    RetVal = "admin"
                Case "Password"
                    RetVal = ""
                Case Else
                    RetVal = ""
            End Select
        End If
        ' The entry has a sliding one-day expiry (TimeSpan(1,0,0,0)) and no absolute expiry, so a
        ' key that is read often can stay cached indefinitely; Cache.Add leaves any entry that
        ' already exists in place.
        HttpRuntime.Cache.Add("Config-" & key, RetVal, CD(), Cache.NoAbsoluteExpiration, New TimeSpan(1, 0, 0, 0), System.Web.Caching.CacheItemPriority.High, Nothing)
        Return RetVal
    End Function

    Public Shared Sub Modify(ByVal key As String, ByVal value As String)
        Dim objDb As New MyDAL
        Dim lstParm As New ArrayList
        lstParm.Add(New Object(){"cKey", key})
        Dim existing As DataTable = objDb.ExecuteGetTable("Select * from Config Where cKey=@cKey", lstParm)
        Try
            If existing.Rows.Count > 0 Then
                ' OleDb binds parameters by position, not by name, so the value goes in front of
                ' cKey to match the order of the Update's placeholders.
                lstParm.Insert(0, New Object(){"value", value})
                objDb.ExecuteNonQuery("Update Config Set cValue=@cValue Where cKey=@cKey", lstParm, 1)
            Else
                ' Appending after cKey matches the Insert's column order (cKey, cValue).
                lstParm.Add(New Object(){"value", value})
                objDb.ExecuteNonQuery("Insert into Config(cKey,cValue) values(@cKey,@cValue)", lstParm, 1)
            End If
        Finally
            If Not existing Is Nothing Then existing.Dispose()
        End Try
        ' ExecuteNonQuery without a transaction swallows errors, so this eviction runs even when
        ' the write failed.
        HttpRuntime.Cache.Remove("Config-" & key)
    End Sub

    Public Shared Sub Delete(ByVal key As String)
        Dim objDb As New MyDAL
        Dim lstParm As New ArrayList
        lstParm.Add(New Object(){"cKey", key})
        objDb.ExecuteNonQuery("Delete from Config Where cKey=@cKey", lstParm, 1)
        HttpRuntime.Cache.Remove("Config-" & key)
    End Sub

    ''' <summary>
    ''' Returns True only when Save succeeds and otherwise returns the default False; the error
    ''' message is shown only when the requested length differs from the current one. It needs a
    ''' live HttpContext to find the application path.
    ''' </summary>
    Public Shared Function ModifyMaxRequestLength(ByVal length As Integer) As Boolean
        Dim webConfig As System.Configuration.Configuration
        webConfig = WebConfigurationManager.OpenWebConfiguration(HttpContext.Current.Request.ApplicationPath)
        Dim httpRuntime As HttpRuntimeSection
        httpRuntime = webConfig.GetSection("system.web/httpRuntime")
        Dim oldLength As Integer = httpRuntime.MaxRequestLength
        httpRuntime.MaxRequestLength = length
        Try
            webConfig.Save()
            ModifyMaxRequestLength = True
        Catch ex As Exception
            If length <> oldLength Then
                AppHelper.Msgbox(ex.Message, False)
            End If
        End Try
    End Function
End Class
