Imports System
Imports System.Data
Imports System.Data.oledb
Imports system.web
Imports system.web.httputility
Public Class tabletoexcel
    ''' <summary>
    ''' Streams a download to the browser. A typeid of "1" writes table tb as tab-separated text
    ''' with a caption header row, "2" writes the XML of the whole DataSet, and any other value
    ''' sends only the headers. The response is ended in every case.
    ''' </summary>
    Public Sub CreateExcel(ByVal pg As System.Web.UI.Page, ByVal ds As System.Data.DataSet, ByVal tb As String, ByVal typeid As String, ByVal FileName As String)
        Dim pgResp As HttpResponse = pg.Response
        Dim intLoop As Integer
        ' Text written below is encoded as GB2312, so characters outside that code page go through
        ' the encoder's fallback.
        pgResp.ContentEncoding = System.Text.Encoding.GetEncoding("GB2312")
        pgResp.AppendHeader("Content-Disposition", "attachment;filename=" & FileName)
        pgResp.ContentType = "application/ms-excel"
        Dim strresp As String = ""
        Dim strresprow As String = ""
        Dim strvalue As String
        ' The table is looked up by name. tb must name a table of ds that has at least one column,
        ' because the last column is read directly at index icolumn - 1.
        Dim dt As DataTable = ds.Tables(tb)
        Dim icolumn As Integer = dt.Columns.Count
        Dim irow As Integer = dt.Rows.Count

        If typeid = "1" Then
            ' Header row: every caption but the last is trimmed and followed by a tab, and the
            ' last ends the line. Columns A, B, C give "A<tab>B<tab>C<lf>".
            For intLoop = 0 To icolumn - 2
                strresp = strresp & dt.Columns(intLoop).Caption.Trim & vbTab
            Next
            strresp = strresp & dt.Columns(icolumn - 1).Caption & vbLf
            pgResp.Write(strresp)
            Dim i As Integer
            Dim j As Integer
            ' Each row becomes one line and is written as soon as it is built. DBNull becomes an
            ' empty field, and other values are converted to String and trimmed.
            For i = 0 To irow - 1
                For j = 0 To icolumn - 2
                    If IsDBNull(dt.Rows(i).Item(j)) Then
                        strvalue = ""
                    Else
                        strvalue = dt.Rows(i).Item(j)
                    End If
                    strresprow = strresprow & strvalue.Trim & vbTab
                Next
                If IsDBNull(dt.Rows(i).Item(icolumn - 1)) Then
                    strvalue = ""
                Else
                    strvalue = dt.Rows(i).Item(icolumn - 1)
                End If
                strresprow = strresprow & strvalue.Trim & vbLf
                pgResp.Write(strresprow)
                ' Reset so the next row starts empty.
                strresprow = ""
            Next

        Else
            If typeid = "2" Then
                ' GetXml serializes every table in ds, not only tb.
                pgResp.Write(ds.GetXml)
            End If
        End If
        ' Ends the response so no further page output follows the file content.
        pgResp.End()
    End Sub
End Class

''' <summary>
''' Holds a DataSet, a DataGrid, an OleDb adapter and an integer array for callers to pass around;
''' it adds no behavior of its own.
''' </summary>
Public Class myupdate
    Protected WithEvents _mydataset As System.Data.DataSet
    Protected WithEvents _mydatagrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents _myoleDataAdapter As System.Data.OleDb.OleDbDataAdapter
    Protected _myarray() As Integer
    Public Property mydataset() As System.Data.DataSet
        Set(ByVal Value As System.Data.DataSet)
            _mydataset = Value
        End Set
        Get
            Return _mydataset
        End Get
    End Property
    Public Property mydatagrid() As System.Web.UI.WebControls.DataGrid
        Set(ByVal Value As System.Web.UI.WebControls.DataGrid)
            _mydatagrid = Value
        End Set
        Get
            Return _mydatagrid
        End Get
    End Property
    Public Property myoleDataAdapter() As System.Data.OleDb.OleDbDataAdapter
        Set(ByVal Value As System.Data.OleDb.OleDbDataAdapter)
            _myoleDataAdapter = Value
        End Set
        Get
            Return _myoleDataAdapter
        End Get
    End Property
    ''' <summary>
    ''' Exposed as System.Array but stored as Integer(), so the assigned value must be an Integer
    ''' array or the conversion fails at run time.
    ''' </summary>
    Public Property myarray() As System.Array
        Set(ByVal Value As System.Array)
            _myarray = Value
        End Set
        Get
            Return _myarray
        End Get
    End Property

End Class
''' <summary>
''' Page subclass whose CheckPermission looks up a user row and, on a match, leaves its tzm and
''' quanxian values in FeatureCode and _quanxian.
''' </summary>
Public Class LoginVerifier
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created anew on each CheckPermission call and closed before it returns.
    ''' </summary>
    Protected sfyz_conn As OleDbConnection
    Protected sfyz_select As OleDbCommand
    Protected sfyz_read As OleDbDataReader
    Protected _featureCode As String
    Protected _permission As String
    Property FeatureCode() As String
        Get
            Return _featureCode
        End Get
        Set(ByVal Value As String)
            _featureCode = Value
        End Set
    End Property
    Property _quanxian() As String
        Get
            Return _permission
        End Get
        Set(ByVal Value As String)
            _permission = Value
        End Set
    End Property
    Public Sub CheckPermission(ByVal _cookname As String, ByVal _ip As String, ByVal _qx As String, ByVal _userbh As String)
        sfyz_conn = New OleDbConnection
        sfyz_select = New OleDbCommand
        Dim strCon As String
        Dim uid As String
        Dim pwd As String
        ' UID, PWD and DSN come from appSettings, and DSN supplies the Data Source of the
        ' connection.
        Dim reAppSet As New System.Configuration.AppSettingsReader
        uid = reAppSet.GetValue("UID", GetType(System.String))
        pwd = reAppSet.GetValue("PWD", GetType(System.String))
        strCon = reAppSet.GetValue("DSN", GetType(System.String))
        ' PWD is stored with symbols in place of digits, and each symbol is swapped back in turn;
        ' for example "@~!" becomes "012".
        pwd = pwd.Replace("@", "0")
        pwd = pwd.Replace("~", "1")
        pwd = pwd.Replace("!", "2")
        pwd = pwd.Replace("%", "3")
        pwd = pwd.Replace("^", "4")
        pwd = pwd.Replace("*", "5")
        pwd = pwd.Replace(")", "6")
        pwd = pwd.Replace("(", "7")
        pwd = pwd.Replace("#", "8")
        pwd = pwd.Replace("$", "9")
        sfyz_conn.ConnectionString = "User ID=" & uid & _
            ";Tag with column collation when possible=False;Data Source=" & strCon & _
                        ";Password=" & pwd & ";Initial Catalog=kygl;Use Procedure for Prepare=1" & _
                        ";Auto Translate=True;Persist Security Info=True;Provider=SQLOLEDB.1" & _
                        ";Workstation ID=67FDE7C9344142E;Use Encryption for Data=False" & _
                        ";Packet Size=4096"
        ' OLE DB parameters are positional, so the four Adds below must follow the order of the ?
        ' markers: cookname, ip, quanxian, userbh. A row whose quanxian contains "*all*" passes
        ' whatever _qx is.
        sfyz_select.CommandText = "SELECT id, userbh, name, mm, ip, tzm,cookname, quanxian, cooktimeout FROM ky_user WHERE (cookname = ?) and ((ip like ? ) and (quanxian like ? or quanxian like '%*all*%') and (userbh = ?)) "
        sfyz_select.Connection = sfyz_conn
        sfyz_select.Parameters.Add(New OleDbParameter("cookname", OleDbType.Char, 30, "cookname"))
        sfyz_select.Parameters.Add(New OleDbParameter("ip", OleDbType.Char, 17, "ip"))
        sfyz_select.Parameters.Add(New OleDbParameter("quanxian", OleDbType.Char, 255, "quanxian"))
        sfyz_select.Parameters.Add(New OleDbParameter("userbh", OleDbType.Char, 10, "userbh"))
        ' All four arguments must be non-Nothing, since Trim is called on each.
        _cookname = _cookname.Trim
        _ip = _ip.Trim
        _qx = _qx.Trim
        _userbh = _userbh.Trim
        ' Only cookname and ip are required. An empty _qx yields the pattern "%**%".
        If _cookname.Length = 0 OrElse _ip.Length = 0 Then
            Server.Transfer("err_sfyz.htm")
            Return
        End If
        sfyz_select.Parameters("cookname").Value = _cookname
        ' ip is matched as a substring with its wildcard characters escaped, so "10_1" gives
        ' "%10[_]1%". _qx is inserted between asterisks without escaping.
        sfyz_select.Parameters("ip").Value = "%" & EscapeLikeValue(_ip) & "%"
        sfyz_select.Parameters("quanxian").Value = "%*" & _qx & "*%"
        sfyz_select.Parameters("userbh").Value = _userbh
        sfyz_conn.Open()
        sfyz_read = sfyz_select.ExecuteReader()
        ' Only the first matching row is read.
        If sfyz_read.HasRows() Then
            sfyz_read.Read()
            _featureCode = sfyz_read("tzm")
            _permission = sfyz_read("quanxian")
        Else
            sfyz_conn.Close()
            Server.Transfer("err_sfyz.htm")
        End If
        sfyz_conn.Close()
    End Sub

    Private Shared Function EscapeLikeValue(ByVal value As String) As String
        ' Wraps LIKE wildcards in brackets. "[" is replaced first so that the brackets added for %
        ' and _ are not escaped again; "a%[" becomes "a[%][[]".
        Return value.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
    End Function
End Class
