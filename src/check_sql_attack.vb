Imports System
Imports System.Data.oledb
Imports system.web
Imports system.web.httputility

Public Class check_sql_attack
    Protected strFilter As String
    Protected arrFilter As Array
    Protected blnFlag As Boolean
    Public Function myFilter(ByVal _sqlstr As String) As Boolean
        strFilter = "exec,xp_,sp_,declare,cmd,Union,//,..,or,',--,and,insert,select,delete,update,count,*,%,chrmid,master,trun,catech,declare,$,ox,;,href"
        arrFilter = Split(strFilter, ",")
        blnFlag = False
        Dim iCount As Integer
        For iCount = 0 To UBound(arrFilter)
            ' The lookbehind skips a hit whose first character is a letter directly after another
            ' letter, ignoring case. So "or" is not found in "for" but is found in "order". Symbol
            ' terms such as "'" or "--" match anywhere.
            If Regex.IsMatch(_sqlstr, "(?<![A-Z](?=[A-Z]))" & Regex.Escape(arrFilter(iCount)), RegexOptions.IgnoreCase) Then
                blnFlag = True
                Exit For
            End If
        Next
        ' True as soon as any term is found, False when none occur.
        Return blnFlag
    End Function
End Class
