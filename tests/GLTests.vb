''' <summary>
''' Checks voucher numbering, the lookup lists and GL balances against seeded rows. TestDb's
''' constructor empties the tables before each test. The constructor below gives the session only
''' the connection tags.
''' </summary>
Public Class GLTests
    Inherits TestDb

    Public Sub New()
        Para2Var(Params(""))
    End Sub

    <Fact>
    Public Sub VoucherNumbersCountPerTypeBranchAndMonth()
        For Each mTable In {"dmmast", "glmast"}
            Seed(mTable & " (vochtype, vochno, brancode)", {"J'V", "261200041", 1}, {"J'V", "270100099", 1},
                 {"J'V", "261200500", 2}, {"PV", "261200600", 1})
        Next
        For Each mCheck In New Func(Of Object, Object, Object, String)() {AddressOf ChckDMVno, AddressOf ChckGLVno}
            ' 261200041 is the highest J'V number for branch 1 in 2612, so 261200042 follows;
            ' counting branch 2's or the PV row would give 501 or 601.
            Assert.Equal("261200042", mCheck(#12/15/2026#, "J'V", 1))
            Assert.Equal("270100100", mCheck(#1/2/2027#, "J'V", "1"))
            ' There are no November rows, so numbering restarts at 00001 under 2611, as it does
            ' for the unused type JV.
            Assert.Equal("261100001", mCheck(#11/30/2026#, "J'V", 1))
            Assert.Equal("261200001", mCheck(#12/15/2026#, "JV", 1))
        Next
    End Sub

    <Fact>
    Public Sub LookupListsLeaveOutCancelledRows()
        Seed("adbranches (brancode, brandesc, iscancel)", {1, "Karachi", 0}, {2, "Lahore", Nothing}, {3, "Closed", 1})
        Seed("glacctgroup (acctgroup, iscancel)", {"B", 0}, {"A", Nothing}, {"X", 1})
        Seed("glaccttype (accttype, iscancel)", {"B", 0}, {"A", Nothing}, {"X", 1})
        Seed("glcontrols (ctrlcode, ctrldesc, accttype, iscancel)", {"1", "Cash", "ASSETS", 0},
             {"2", "Debtors", "CUSTOMERS", Nothing}, {"3", "Old", "CUSTOMERS", 1})
        Seed("glaccts (brancode, acctcode, acctdesc, accttype, ctrldetl, iscancel)", {1, "C1", "Zed", "CUSTOMERS", 2, 0},
             {2, "C2", "Alpha", "CUSTOMERS", 2, Nothing}, {1, "C3", "Gone", "CUSTOMERS", 2, 1},
             {3, "C4", "Elsewhere", "CUSTOMERS", 2, 0}, {1, "C5", "Bank", "ASSETS", 2, 0}, {1, "C6", "Head", "CUSTOMERS", 1, 0})
        Assert.Equal({"Karachi", "Lahore"}, Col(GetADBranches(0), "brandesc"))
        Assert.Equal({"Lahore"}, Col(GetADBranches(2), "brandesc"))
        Assert.Empty(Col(GetADBranches(3), "brandesc"))
        Assert.Equal({"Karachi", "Lahore"}, Col(GetBranches(), "brandesc"))
        Assert.Equal({"A", "B"}, Col(GetAcctGroup(), "acctgroup"))
        Assert.Equal({"A", "B"}, Col(GetAcctType(), "accttype"))
        Assert.Equal({"Cash", "Debtors"}, Col(GetCtrlAccounts(" "), "ctrldesc"))
        Assert.Equal({"2"}, Col(GetCtrlAccounts("CUSTOMERS"), "ctrlcode"))
        ' Only C1 and C2 come back, in description order: C3 is cancelled, C4 is in branch 3, C5
        ' is an ASSETS account and C6 sits under control 1.
        Assert.Equal({"Alpha", "Zed"}, Col(GetCustomers("1, ,'2',"), "acctdesc"))
    End Sub

    <Fact>
    Public Sub GLBalanceAddsOpeningTransactionsAndLinks()
        Seed("glaccts (brancode, acctcode, openamnt, iscancel)", {1, "G1", 100, 0}, {1, "G2", 30, Nothing}, {2, "G1", 1000, 0})
        Seed("gltran (brancode, acctcode, amount, drcrsign, iscancel)", {1, "G1", 5, 1, 0}, {1, "G1", 7, -1, 1})
        Seed("gltranlink (brancode, dracctcode, cracctcode, dramount, cramount, iscancel)",
             {1, "G1", "X", 30, 0, 0}, {1, "X", "G1", 0, 20, Nothing}, {1, "G1", "X", 500, 0, 1}, {1, "G2", "X", 30, 0, 0})
        ' 115 is opening 100, plus the live debit of 5, plus the 30 debit link, less the 20 credit
        ' link; cancelled rows are left out.
        Assert.Equal(115.0, GetGLBalance("1", "G1"))
        Assert.Equal(1115.0, GetGLBalance("1,'2'", "G1"))
        Assert.Equal(60.0, GetGLBalance("1", "G2"))
        Assert.Equal(0.0, GetGLBalance("1", "G3"))
        ' glaccts26 is not in TestDb.Tables, so it is made and dropped here; under YTAG 26 its
        ' opening 200 replaces 100, giving 215.
        Exec("drop table if exists glaccts26") : Exec("create table glaccts26 (like glaccts)")
        Seed("glaccts26 (brancode, acctcode, openamnt, iscancel)", {1, "G1", 200, 0})
        Para2Var(Params("<YTAG>26</YTAG>"))
        Assert.Equal(215.0, GetGLBalance("1", "G1"))
        Exec("drop table glaccts26")
    End Sub
End Class
