' Stand-in for the System.Data.OleDb members that LoginVerifier calls, compiled in off Windows only:
' Mono does not implement OleDb and SQL Server can't be had here, so these hand on to System.Data.Odbc
' with the psqlODBC driver, and PostgreSQL stands in for SQL Server. The ? markers pass through as ODBC's.
Imports System.Data.Common
Imports System.Data.Odbc

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Odbc As New OdbcConnection
        Public Property ConnectionString As String

        Public Sub Open()
            Dim parts As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            ' Provider is ignored here, unlike OleDb, where it picks the data provider.
            Odbc.ConnectionString = "Driver={PostgreSQL Unicode};Server=" & parts("Data Source") & ";Database=" & parts("Initial Catalog") &
                ";Uid=" & parts("User ID") & ";Pwd=" & parts("Password")
            Odbc.Open()
        End Sub

        Public Sub Close()
            Odbc.Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ReadOnly ParameterName As String
        Public ReadOnly Size As Integer
        Public Property Value As Object

        ''' <summary>
        ''' type and sourceColumn are dropped here, unlike OleDb, which keeps both on the parameter.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As OleDbType, ByVal size As Integer, ByVal sourceColumn As String)
            ParameterName = name
            Me.Size = size
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits ObjectModel.KeyedCollection(Of String, OleDbParameter)

        Protected Overrides Function GetKeyForItem(ByVal item As OleDbParameter) As String
            Return item.ParameterName
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteReader() As OleDbDataReader
            Dim command As New OdbcCommand(CommandText, Connection.Odbc)
            For Each parameter As OleDbParameter In Parameters
                ' Every parameter binds as VarChar here, unlike OleDb, which uses its OleDbType.
                command.Parameters.Add(parameter.ParameterName, OdbcType.VarChar, parameter.Size).Value = parameter.Value
            Next
            Return New OleDbDataReader(command.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As OdbcDataReader

        Friend Sub New(ByVal reader As OdbcDataReader)
            Me.reader = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return reader.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return reader(name)
            End Get
        End Property
    End Class
End Namespace
