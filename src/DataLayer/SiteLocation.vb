Namespace Passwordstate

    Public Class SiteLocation

        ' All remote site locations when IDs is {""}, else those with the IDs.
        Public Shared Function QuerySiteLocations(ByVal IDs As String()) As DataTable
            Return Common.Query("SELECT SiteID, SiteLocation FROM SiteLocations WHERE @p0 = '' OR " & Common.InIDs("SiteID", "@p0") & " ORDER BY SiteLocation", String.Join(",", IDs))
        End Function

    End Class

End Namespace
