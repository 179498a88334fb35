' The example site's one page, registered in web.config: ?job=export or ?job=login.
Public Class DefaultPage
    Inherits LoginVerifier

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Select Case Request.QueryString("job")
            Case "export"
                Dim ds As New DataSet
                ' The request body must be DataSet XML, such as DataSet.GetXml produces.
                ds.ReadXml(Request.InputStream)
                Dim export As New tabletoexcel
                export.CreateExcel(Me, ds, Request.QueryString("tb"), Request.QueryString("type"), "export.xls")
            Case "login"
                ' A missing cookie gives Nothing through ?., and appending an empty string turns
                ' that, like any absent query value, into an empty string.
                CheckPermission(Request.Cookies("cookname")?.Value & "", Request.UserHostAddress, Request.QueryString("qx") & "", Request.QueryString("userbh") & "")
                Response.Write(FeatureCode & " " & _quanxian)
        End Select
    End Sub
End Class
