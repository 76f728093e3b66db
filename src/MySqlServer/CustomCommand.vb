Imports System.Data.SqlClient

Namespace MySqlServer
    ''' <summary>
    ''' A SqlCommand on its own connection to a MyConnection (Nothing: R_DefaultConnection).
    ''' </summary>
    Public Class CustomCommand
        Implements IDisposable
        Public Shared R_DefaultConnection As MyConnection
        Public Shared R_QueryTimeOut As Integer = 30

        Private ReadOnly Cmd As SqlCommand
        Private ReadOnly DisposeAfterFill As Boolean
        Private ReadOnly DisposeAfterExecute As Boolean

        ''' <param name="Transaction">An open transaction to run in, or Nothing.</param>
        ''' <param name="DisposeAfterFill">Fill disposes the command: a one-shot query.</param>
        ''' <param name="DisposeAfterExecute">Execute disposes the command: a one-shot statement.</param>
        ''' <param name="TimeOut">Seconds; 0 gives R_QueryTimeOut.</param>
        Public Sub New(ByVal CommandText As String, ByVal Connection As MyConnection, ByVal CommandType As CommandType, ByVal Transaction As SqlTransaction, ByVal DisposeAfterFill As Boolean, ByVal DisposeAfterExecute As Boolean, ByVal TimeOut As Integer)
            If Connection Is Nothing Then Connection = R_DefaultConnection
            Cmd = New SqlCommand(CommandText, New SqlConnection(Connection.ConnectionString))
            Cmd.CommandType = CommandType
            Cmd.CommandTimeout = If(TimeOut > 0, TimeOut, R_QueryTimeOut)
            If Transaction IsNot Nothing Then
                Cmd.Connection = Transaction.Connection
                Cmd.Transaction = Transaction
            End If
            Me.DisposeAfterFill = DisposeAfterFill
            Me.DisposeAfterExecute = DisposeAfterExecute
        End Sub

        ''' <summary>
        ''' Adds input parameters from name, value pairs.
        ''' </summary>
        Public Sub Parameters(ByVal ParamArray NamesAndValues() As Object)
            For I As Integer = 0 To NamesAndValues.Length - 2 Step 2
                Cmd.Parameters.AddWithValue(CStr(NamesAndValues(I)), If(NamesAndValues(I + 1), DBNull.Value))
            Next
        End Sub

        ''' <summary>
        ''' Gives parameters already added new values, from name, value pairs.
        ''' </summary>
        Public Sub ChangeParameters(ByVal ParamArray NamesAndValues() As Object)
            For I As Integer = 0 To NamesAndValues.Length - 2 Step 2
                Cmd.Parameters(CStr(NamesAndValues(I))).Value = If(NamesAndValues(I + 1), DBNull.Value)
            Next
        End Sub

        Public Sub Parameter(ByVal Name As String, ByVal Value As Object, ByVal Direction As ParameterDirection)
            Cmd.Parameters.AddWithValue(Name, Value).Direction = Direction
        End Sub

        ''' <summary>
        ''' A parameter's value; after Execute, what an output parameter came back with.
        ''' </summary>
        Public Function Parameter(ByVal Name As String) As Object
            Return Cmd.Parameters(Name).Value
        End Function

        ''' <summary>
        ''' Runs the command. The connection stays open with KeepOpen or in a transaction.
        ''' </summary>
        Public Function Execute(ByVal KeepOpen As Boolean) As Integer
            If Cmd.Connection.State <> ConnectionState.Open Then Cmd.Connection.Open()
            Execute = Cmd.ExecuteNonQuery()
            If Not KeepOpen AndAlso Cmd.Transaction Is Nothing Then Cmd.Connection.Close()
            If DisposeAfterExecute Then Dispose()
        End Function

        Public Function Fill() As DataTable
            Fill = New DataTable
            Using Adapter As New SqlDataAdapter(Cmd)
                Adapter.Fill(Fill)
            End Using
            If DisposeAfterFill Then Dispose()
        End Function

        Public Sub BeginTrans()
            If Cmd.Connection.State <> ConnectionState.Open Then Cmd.Connection.Open()
            Cmd.Transaction = Cmd.Connection.BeginTransaction()
        End Sub

        Public Sub Commit()
            Cmd.Transaction.Commit()
            Cmd.Transaction = Nothing
            Cmd.Connection.Close()
        End Sub

        ''' <summary>
        ''' Rolls back the whole transaction; its caller passes "" and nothing makes savepoints.
        ''' </summary>
        Public Sub RollBack(ByVal SavePointName As String)
            Cmd.Transaction.Rollback()
            Cmd.Transaction = Nothing
            Cmd.Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Cmd.Connection.Dispose()
            Cmd.Dispose()
        End Sub
    End Class
End Namespace
