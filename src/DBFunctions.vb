Imports System.Data.Odbc
Imports System.Data.SqlClient

Module DBFunctions
    ''' <summary>
    ''' Set by Para2Var from the CTYPE and CSTR tags: the provider type and its connection string.
    ''' </summary>
    Public dsnCompType, dsnCompStr As String

    ''' <summary>
    ''' Fills a table from the query. Type "ODBC" goes through System.Data.Odbc, any other type
    ''' through System.Data.SqlClient. Errors are raised to the caller.
    ''' </summary>
    Public Function getdata(ByVal m_type, ByVal m_connstr, ByVal m_query) As DataTable
        Dim mTable As New DataTable
        If m_type = "ODBC" Then
            Using mConn As New OdbcConnection(m_connstr), mAdapter As New OdbcDataAdapter(m_query, mConn)
                mAdapter.Fill(mTable)
            End Using
        Else
            Using mConn As New SqlConnection(m_connstr), mAdapter As New SqlDataAdapter(m_query, mConn)
                mAdapter.Fill(mTable)
            End Using
        End If
        Return mTable
    End Function

    ''' <summary>
    ''' The first column of the first row as text, or "" when there is no row or the value is null.
    ''' </summary>
    Public Function getitem(ByVal m_type, ByVal m_connstr, ByVal m_query) As String
        Dim mTable As DataTable = getdata(m_type, m_connstr, m_query)
        If mTable.Rows.Count < 1 OrElse IsDBNull(mTable.Rows(0).Item(0)) Then Return ""
        Return mTable.Rows(0).Item(0).ToString()
    End Function
End Module
