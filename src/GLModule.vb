''' <summary>
''' Builds SQL text for a general-ledger database and runs it through getdata, returning tables,
''' next voucher numbers or an account balance. Branch codes pass through BranchValueSql and
''' BranchListSql, and other text values have their quotes doubled before being placed in the SQL.
''' The glmast, dmmast, glcontrols and glaccts table names take the sYearTag suffix. GetCtrlAccounts
''' and GetGLBalance both overwrite the shared module field mQuery, while the voucher functions
''' declare their own local copy.
''' </summary>
Module GLModule
    Dim mQuery, mstrPass, mvochtype, mvochno As String

    ''' <summary>
    ''' Returns the next dmmast voucher number for one type, branch and month. Numbers are yyMM plus
    ''' a five-digit counter, so a March 2024 date whose highest match is "240300017" gives
    ''' 240300018. The "000000000" pad restores a leading zero that Val drops, so "050100003"
    ''' becomes "050100004".
    ''' </summary>
    Public Function ChckDMVno(ByVal mvochdate, ByVal mvochtype, ByVal mbrancode) As String
        Dim mTable As DataTable
        Dim mQuery As String
        mQuery = "select max(vochno) as MaxVochno "
        mQuery = mQuery & "from dmmast" & sYearTag & " "
        mQuery = mQuery & "where vochtype='" & Replace(mvochtype & "", "'", "''") & "' and brancode=" & BranchValueSql(mbrancode & "") & " "
        mQuery = mQuery & "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        mTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mTable.Rows.Count < 1 Then
            Return Format(mvochdate, "yyMM") & "00001"
        Else
            ' MAX over no matching rows yields NULL, so the first voucher of a month normally
            ' takes this path and gets "240300001".
            If IsDBNull(mTable.Rows(0).Item("MaxVochno")) Then
                Return Format(mvochdate, "yyMM") & "00001"
            Else
                Return Format(Val(mTable.Rows(0).Item("maxvochno")) + 1, "000000000")
            End If
        End If
    End Function

    ''' <summary>
    ''' Works the same way as ChckDMVno but counts vouchers in glmast.
    ''' </summary>
    Public Function ChckGLVno(ByVal mvochdate, ByVal mvochtype, ByVal mbrancode) As String
        Dim mTable As DataTable
        Dim mQuery As String
        mQuery = "select max(vochno) as MaxVochno "
        mQuery = mQuery & "from glmast" & sYearTag & " "
        mQuery = mQuery & "where vochtype='" & Replace(mvochtype & "", "'", "''") & "' and brancode=" & BranchValueSql(mbrancode & "") & " "
        mQuery = mQuery & "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        mTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mTable.Rows.Count < 1 Then
            Return Format(mvochdate, "yyMM") & "00001"
        Else
            If IsDBNull(mTable.Rows(0).Item("MaxVochno")) Then
                Return Format(mvochdate, "yyMM") & "00001"
            Else
                Return Format(Val(mTable.Rows(0).Item("maxvochno")) + 1, "000000000")
            End If
        End If
    End Function
   
    Public Function GetBranches() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select * from adbranches where (iscancel is null or iscancel<=0) order by brandesc")
    End Function

    Public Function GetAcctGroup() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select acctgroup from glacctgroup where (iscancel is null or iscancel<=0) order by acctgroup")
    End Function

    Public Function GetAcctType() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select AcctType from glAcctType where (iscancel is null or iscancel<=0) order by accttype")
    End Function

    Public Function GetCtrlAccounts(ByVal m_accttype) As DataTable
        ' A blank account type lists every active control account, and anything else filters on
        ' that type.
        If Len(Trim(m_accttype)) <= 0 Then
            mQuery = "select ctrldesc,ctrlcode from glcontrols" & sYearTag & " where (iscancel is null or iscancel<=0) order by ctrldesc"
        Else
            mQuery = "select ctrldesc,ctrlcode from glcontrols" & sYearTag & " where (iscancel is null or iscancel<=0) and accttype='" & Replace(m_accttype & "", "'", "''") & "' order by ctrldesc"
        End If
        Return getdata(dsnCompType, dsnCompStr, mQuery)
    End Function

    Public Function GetCustomers(ByVal MBranList As String) As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select * from glaccts" & sYearTag & " where (iscancel is null or iscancel<=0) and brancode in(" & BranchListSql(MBranList) & ") and accttype='CUSTOMERS' and ctrldetl=2 order by acctdesc")
    End Function

    ''' <summary>
    ''' Renders one branch code as an SQL literal. "'A''B'" has its outer quotes removed, its
    ''' doubled quote collapsed, then is re-escaped as 'A''B'. "007" parses as an integer and
    ''' becomes 7. Any other text, such as N1, is quoted as 'N1'.
    ''' </summary>
    Private Function BranchValueSql(ByVal mValue As String) As String
        Dim mNumber As Decimal
        mValue = Trim(mValue & "")
        If mValue.Length >= 2 AndAlso mValue.StartsWith("'") AndAlso mValue.EndsWith("'") Then
            Return "'" & Replace(Replace(Mid(mValue, 2, mValue.Length - 2), "''", "'"), "'", "''") & "'"
        ElseIf Decimal.TryParse(mValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, mNumber) Then
            Return mNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return "'" & Replace(mValue, "'", "''") & "'"
        End If
    End Function

    Private Function BranchListSql(ByVal mBranList As String) As String
        Dim mItems As New System.Collections.Generic.List(Of String)
        ' Blank entries such as those in "1,,2" are skipped, giving "1,2".
        For Each mItem As String In (mBranList & "").Split(","c)
            If Trim(mItem).Length > 0 Then
                mItems.Add(BranchValueSql(mItem))
            End If
        Next
        Return String.Join(",", mItems)
    End Function

    ''' <summary>
    ''' Returns an account's balance across the listed branches. It adds the opening amount, signed
    ''' gltran amounts, gltranlink debits and gltranlink credits negated. For example, opening 100,
    ''' gltran +50 and -20, a link debit of 30 and a link credit of 10 give 150.
    ''' </summary>
    Public Function GetGLBalance(ByVal MBranList As String, ByVal m_glcode As String) As Double
        Dim mTable As DataTable
        Dim mGLCodeText As String = Replace(m_glcode & "", "'", "''")
        MBranList = BranchListSql(MBranList)
        GetGLBalance = 0
        ' The outer SUM skips NULL parts, so a source with no matching rows adds nothing.
        mQuery = "select sum(dt.closamnt) as closamnt "
        mQuery = mQuery & "from ("

        'opening balance
        mQuery = mQuery & "select sum(isnull(a.openamnt,0)) as closamnt "
        mQuery = mQuery & "from glaccts" & sYearTag & " a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.brancode in(" & MBranList & ") and a.acctcode='" & mGLCodeText & "' "

        mQuery = mQuery & "union all "

        ' signed transactions
        mQuery = mQuery & "select sum(isnull(a.amount,0)*a.drcrsign) as closamnt "
        mQuery = mQuery & "from gltran a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.brancode in(" & MBranList & ") and a.acctcode='" & mGLCodeText & "' "

        mQuery = mQuery & "union all "

        ' dr
        mQuery = mQuery & "select sum(isnull(a.dramount,0)) as closamnt "
        mQuery = mQuery & "from gltranlink a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.brancode in(" & MBranList & ") and a.dracctcode='" & mGLCodeText & "' "

        mQuery = mQuery & "union all "

        'cr
        mQuery = mQuery & "select sum(isnull(a.cramount,0)*-1) as closamnt "
        mQuery = mQuery & "from gltranlink a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.brancode in(" & MBranList & ") and a.cracctcode='" & mGLCodeText & "' "

        mQuery = mQuery & ") dt "
        mTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mTable.Rows.Count < 1 Then

        Else
            ' If every part is NULL, the function keeps the 0 set earlier instead of failing on
            ' the DBNull.
            If IsDBNull(mTable.Rows(0).Item("closamnt")) Then

            Else
                GetGLBalance = Val(mTable.Rows(0).Item("closamnt"))
            End If
        End If
    End Function

End Module
