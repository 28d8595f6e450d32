Imports System.Collections
Imports System.Data
Imports System.Web
Imports System.Web.Caching

Public Class MySites
    ''' <summary>
    ''' Returns the shared cached Sites table and loads all rows only on a cache miss. The entry
    ''' uses AppHelper.CD() as its dependency, a one-day sliding expiration and High priority.
    ''' Cache.Add keeps an existing entry, so concurrent misses both query but do not overwrite each
    ''' other.
    ''' </summary>
    Public Shared Function GetSites() As DataTable
        Dim sites = CType(HttpRuntime.Cache("Sites"), DataTable)
        If Not sites Is Nothing Then Return sites
        Dim dal = New MyDAL()
        sites = dal.ExecuteGetTable("Select * from Sites")
        HttpRuntime.Cache.Add("Sites", sites, AppHelper.CD(), Cache.NoAbsoluteExpiration, New TimeSpan(1, 0, 0, 0), _
                Caching.CacheItemPriority.High, Nothing)
        Return sites
    End Function
    ''' <summary>
    ''' Reads the site by Num with a query parameter and builds a site object from the first row; it
    ''' returns Nothing when no row matches.
    ''' </summary>
    Public Shared Function GetSite(ByVal Num As Integer) As site
        Dim dal = New MyDAL()
        Dim sites As DataTable
        Dim al = New ArrayList
        al.Add(New Object(1) {"Num", Num})
        sites = dal.ExecuteGetTable("Select * from Sites Where Num=@Num", al)
        If sites.Rows.Count > 0 Then
            Return New site(CStr(sites.Rows(0).Item("Num")), CStr(sites.Rows(0).Item("Sitename")), CStr(sites.Rows(0).Item("SiteUrl")), CInt(sites.Rows(0).Item("SitePort")))
        End If
        Return Nothing
    End Function
End Class
