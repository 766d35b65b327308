' A plain stand-in for the Oracle client (Oracle.ManagedDataAccess, ODP.NET), which can't be had here.
' It holds only the members that SDKDatabase and SDKQBConnection call. No Oracle engine exists on this
' machine: opening a connection fails with a clear message, and so does running a command.

Namespace Oracle.ManagedDataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Public Const NoEngineMessage As String = "No Oracle engine exists here: this is a plain stand-in for the Oracle client (Oracle.ManagedDataAccess)."

        Public Property ConnectionString As String = ""
        Public ReadOnly Property State As ConnectionState = ConnectionState.Closed

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Throw New InvalidOperationException(NoEngineMessage)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Overloads Function Add(parameter As OracleParameter) As OracleParameter
            MyBase.Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, connection As OracleConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Private Sub Run()
            Throw New InvalidOperationException(OracleConnection.NoEngineMessage)
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Run()
            Return 0
        End Function

        Public Function ExecuteScalar() As Object
            Run()
            Return Nothing
        End Function

        Public Function ExecuteReader(Optional behavior As CommandBehavior = CommandBehavior.Default) As OracleDataReader
            Run()
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' No command runs, so no reader is ever made; the type is here for the declarations that name it.
    Public Class OracleDataReader
        Implements IDisposable

        Public Function Read() As Boolean
            Return False
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Throw New InvalidOperationException("No data exists for the row: " & OracleConnection.NoEngineMessage)
            End Get
        End Property

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
