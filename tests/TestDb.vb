Imports System.Data.Odbc

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the local PostgreSQL through ODBC, seeds rows with parameterized commands and empties
''' the tables again.
''' </summary>
Public Class TestDb
    Implements IDisposable

    Public Const ConnStr As String = "Driver={PostgreSQL Unicode};Server=localhost;Port=5432;Database=erptest;Uid=erp;Pwd=erp"
    Public Shared ReadOnly Tables As String() = {"adcompany", "adbranches", "aduserbrans", "adusers", "admenu", "adsetup",
        "dmmast", "glmast", "glacctgroup", "glaccttype", "glcontrols", "glaccts", "gltran", "gltranlink"}

    Public Sub New()
        Clean()
    End Sub

    Public Shared Sub Exec(ByVal m_sql As String, ParamArray m_values As Object())
        Using mConn As New OdbcConnection(ConnStr), mCmd As New OdbcCommand(m_sql, mConn)
            For Each mValue In m_values
                mCmd.Parameters.AddWithValue("p" & mCmd.Parameters.Count, If(mValue, DBNull.Value))
            Next
            mConn.Open()
            mCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Inserts each row, given as its values, into the table named with its columns.</summary>
    Public Shared Sub Seed(ByVal m_table As String, ParamArray m_rows As Object()())
        For Each mRow In m_rows
            Exec("insert into " & m_table & " values (" & String.Join(",", mRow.Select(Function(x) "?")) & ")", mRow)
        Next
    End Sub

    ''' <summary>One column of a table, as text.</summary>
    Public Shared Function Col(ByVal m_table As DataTable, ByVal m_column As String) As String()
        Return m_table.Rows.Cast(Of DataRow).Select(Function(r) r(m_column).ToString()).ToArray()
    End Function

    Public Shared Sub Clean()
        For Each mTable In Tables
            Exec("delete from " & mTable)
        Next
    End Sub

    Public Shared Function Params(ByVal m_more As String) As String
        Return "<CTYPE>ODBC</CTYPE><CSTR>" & ConnStr & "</CSTR>" & m_more
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub
End Class
