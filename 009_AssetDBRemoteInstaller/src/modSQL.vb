Option Explicit On

Imports System.Data.SqlClient

Module modSQL

    ''' <summary>
    ''' Set by the form before any call.
    ''' </summary>
    Public Connectstring As String

    ''' <summary>
    ''' Returns a reader that owns its connection, so closing the reader closes the connection.
    ''' Returns Nothing when the command fails.
    ''' </summary>
    Function GetSQLDataReader(ByVal SQL As String) As SqlDataReader

        Dim Cn As New SqlConnection(Connectstring)

        Try
            Cn.Open()
            Return New SqlCommand(SQL, Cn).ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Cn.Dispose()
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True only for a reader that exists, is open and has at least one row.
    ''' </summary>
    Function SafeDataReader(ByVal DataReader As SqlDataReader) As Boolean

        If DataReader IsNot Nothing Then
            If DataReader.IsClosed = False Then
                If DataReader.HasRows = True Then
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The column as text; "" for a NULL or a missing column.
    ''' </summary>
    Public Function SafeDataItem(ByVal DR As SqlDataReader, ByVal ItemString As String) As String

        SafeDataItem = ""

        Try
            If (DR(ItemString) Is System.DBNull.Value) = False Then
                SafeDataItem = CType(DR(ItemString), String)
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Runs one non-query. Returns "" on success, or the error message.
    ''' </summary>
    Public Function SingleCommand(ByVal SQL As String) As String

        SingleCommand = ""

        Using CommandConn As New SqlConnection(Connectstring)
            Try
                CommandConn.Open()
                Using CommandCommand As New SqlCommand(SQL, CommandConn)
                    CommandCommand.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                SingleCommand = ex.Message
            End Try
        End Using

    End Function

End Module
