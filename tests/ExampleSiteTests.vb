Imports System.Net
Imports System.Text
Imports Xunit

' Through HTTP to the example site that example/start serves.
Public Class ExampleSiteTests
    ''' <summary>
    ''' Each helper appends only query parameters, so the address ends in ?.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8089/default.aspx?"

    ''' <summary>
    ''' Posts table T, whose second Note is DBNull, as DataSet XML to the export job, returning the
    ''' body and, through headers, the response headers.
    ''' </summary>
    Private Shared Function Export(ByVal type As String, ByRef headers As WebHeaderCollection) As Byte()
        Dim ds As New DataSet
        Dim t As DataTable = ds.Tables.Add("T")
        t.Columns.Add("Name")
        t.Columns.Add("Note")
        t.Rows.Add("张三", "备注")
        t.Rows.Add("李四", DBNull.Value)
        Using client As New WebClient
            Dim body As Byte() = client.UploadData(Site & "job=export&tb=T&type=" & type, Encoding.UTF8.GetBytes(ds.GetXml))
            headers = client.ResponseHeaders
            Return body
        End Using
    End Function

    <Fact>
    Public Sub ExportType1GivesTabSeparatedSheetInGB2312()
        Dim headers As WebHeaderCollection = Nothing
        Dim sheet As String = Encoding.GetEncoding("GB2312").GetString(Export("1", headers))
        ' The DBNull note becomes nothing between the last tab and the line feed, and each row
        ' ends in a bare vbLf rather than CR LF.
        Assert.Equal("Name" & vbTab & "Note" & vbLf & "张三" & vbTab & "备注" & vbLf & "李四" & vbTab & vbLf, sheet)
        Assert.Equal("attachment;filename=export.xls", headers("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub ExportType2GivesTheDataSetsXml()
        ' Passing Nothing to the ByRef headers argument makes VB bind a discarded temporary, so
        ' the headers are simply thrown away.
        Dim xml As String = Encoding.GetEncoding("GB2312").GetString(Export("2", Nothing))
        Dim ds As New DataSet
        ds.ReadXml(New IO.StringReader(xml))
        Assert.Equal("备注", ds.Tables("T").Rows(0)("Note"))
        Assert.Equal(2, ds.Tables("T").Rows.Count)
    End Sub

    Private Shared Function Login(ByVal cookname As String, ByVal qx As String, ByVal userbh As String) As String
        Using client As New WebClient
            client.Headers.Add("Cookie", "cookname=" & cookname)
            Return client.DownloadString(Site & "job=login&qx=" & qx & "&userbh=" & userbh)
        End Using
    End Function

    <Fact>
    Public Sub CheckPermissionGivesTheUsersFeatureCode()
        ' The page writes the feature code, a space and the permission string, so zhangsan gets
        ' the same answer for both report and statistics.
        Assert.Equal("TZM001 *report*statistics*", Login("zhangsan", "report", "u001"))
        Assert.Equal("TZM001 *report*statistics*", Login("zhangsan", "statistics", "u001"))
        Assert.Equal("TZM002 *all*", Login("lisi", "anything", "u002"))
    End Sub

    <Fact>
    Public Sub CheckPermissionTransfersRefusedUsersToErrSfyzAndClosesItsConnection()
        ' A separate session counts connections to kygl before and after a refused login; an
        ' unchanged count shows the refused login left no connection open.
        Using kygl As New Odbc.OdbcConnection("Driver={PostgreSQL Unicode};Server=127.0.0.1;Database=kygl;Uid=kygl;Pwd=kyglpass")
            kygl.Open()
            Dim count As New Odbc.OdbcCommand("SELECT count(*) FROM pg_stat_activity WHERE datname = 'kygl'", kygl)
            Dim before As Object = count.ExecuteScalar()
            Assert.Contains("err_sfyz", Login("zhangsan", "admin", "u001"))
            Assert.Equal(before, count.ExecuteScalar())
        End Using
        ' An unknown user and an empty cookie must be refused too; they need no connection count.
        Assert.Contains("err_sfyz", Login("wangwu", "report", "u003"))
        Assert.Contains("err_sfyz", Login("", "report", "u001"))
    End Sub
End Class
