''' <summary>
''' Checks getdata and getitem against seeded adcompany rows through ODBC.
''' </summary>
Public Class DBFunctionsTests
    Inherits TestDb

    <Fact>
    Public Sub GetdataAndGetitemReadSeededRows()
        Seed("adcompany (compid, compcode, compname)", {Nothing, "C1", "Acme"})
        Dim mTable = getdata("ODBC", ConnStr, "select compname from adcompany where compcode='C1'")
        Assert.Equal("Acme", mTable.Rows(0).Item("compname"))
        Assert.Equal("Acme", getitem("ODBC", ConnStr, "select compname from adcompany"))
        ' No row matches, so getitem returns "" from its row-count check.
        Assert.Equal("", getitem("ODBC", ConnStr, "select compname from adcompany where compcode='none'"))
        ' compid was seeded as null, so "" here comes from the IsDBNull check.
        Assert.Equal("", getitem("ODBC", ConnStr, "select compid from adcompany"))
    End Sub
End Class
