''' <summary>
''' Checks how Para2Var reads the tagged string into session variables and how the Init routines
''' fill the rest from seeded rows or from defaults.
''' </summary>
Public Class SessionTests
    Inherits TestDb

    <Fact>
    Public Sub Para2VarReadsEveryTagAndClearsLeftOutOnes()
        Para2Var("<CTYPE>ODBC</CTYPE><CSTR>x</CSTR><CID>C1</CID><BID>12abc</BID><UID>u1</UID><MDES>M</MDES><FNAM>F</FNAM>" &
                 "<FPAR>P</FPAR><YID>Y</YID><ACCESS>101</ACCESS><LINKDOC>D</LINKDOC><LINKBRANCH>7</LINKBRANCH><YTAG>25</YTAG>")
        Assert.Equal({"ODBC", "x", "C1", "u1", "M", "F", "P", "Y", "101", "D", "25"},
                     {dsnCompType, dsnCompStr, sCompCode, sUserId, sMenudesc, sFormname, sFormpara, sYearId, sAccess, sLinkDoc, sYearTag})
        ' The numeric sBranCode takes 12 from BID 12abc.
        Assert.Equal({12, 7}, {sBranCode, sLinkBranch})
        ' Each call resets the session: left-out tags go back to "" or 0, and UID without its end
        ' tag counts as missing because GetElement returns "".
        Para2Var("<CID>C2</CID><UID>u2")
        Assert.Equal({"", "", "C2", "", "", "", "", "", "", "", ""},
                     {dsnCompType, dsnCompStr, sCompCode, sUserId, sMenudesc, sFormname, sFormpara, sYearId, sAccess, sLinkDoc, sYearTag})
        Assert.Equal({0, 0}, {sBranCode, sLinkBranch})
    End Sub

    <Fact>
    Public Sub InitSetupListsTheBranchesTheUserTypeMayPick()
        Seed("adbranches (brancode, brandesc, iscancel)", {1, "Karachi", 0}, {2, "Lahore", Nothing}, {3, "Closed", 1})
        Seed("adusers (userid, usertype)", {"o1", "O"}, {"s1", "S"})
        Seed("aduserbrans (userid, brancode, iscancel)", {"o1", 2, 0}, {"o1", 1, 1}, {"s1", 1, 0})
        ' User type O sees only its live aduserbrans links, so branch 1, whose link is cancelled,
        ' drops out; type S sees every live branch.
        Para2Var(Params("<UID>o1</UID>")) : InitSetup()
        Assert.Equal({"Lahore"}, Col(dtbranches, "brandesc"))
        Para2Var(Params("<UID>s1</UID>")) : InitSetup()
        Assert.Equal({"Karachi", "Lahore"}, Col(dtbranches, "brandesc"))
        Assert.Equal(2, snoofbranches)
    End Sub

    <Fact>
    Public Sub InitUserLoadsRightsAndKeepsDefaults()
        Seed("adusers (userid, username, usertype, edtdatealow, reportlimitdays, restrictedaccts, defaultmodule)",
             {"o1", "One", "O", 5, 30, 1, "GL"}, {"a1", "Admin", "A", -1, 30, 1, Nothing})
        Seed("admenu (moduleid, formtype, menudesc)", {"GL", "M", "Ledger"}, {"GL", "F", "Form"})
        Para2Var(Params("<UID>o1</UID>")) : InitUser()
        ' A stored edtdatealow of 5 is expected as "1", and default module GL shows its formtype M
        ' menu description.
        Assert.Equal({"One", "O", "1", "30", "1", "Ledger"},
                     New String() {sUserName, sUserType, sEdtdateAlow, sReportLimitDays, srestrictedaccts, sDefaModuleDesc})
        Para2Var(Params("<UID>a1</UID>")) : InitUser()
        ' For type A the three rights come out as "0" whatever the row holds.
        Assert.Equal({"A", "0", "0", "0"}, New String() {sUserType, sEdtdateAlow, sReportLimitDays, srestrictedaccts})
        Para2Var(Params("<UID>nobody</UID>")) : InitUser()
        ' An unknown user keeps defaults: type O, date entry "1", empty name and module.
        Assert.Equal({"", "O", "0", "0", "1", ""}, New String() {sUserName, sUserType, sEdtdateAlow, srestrictedaccts, sBDateEntry, sDefaModuleDesc})
    End Sub

    <Fact>
    Public Sub InitStupReadsTheBranchSetupAndInitSetupFallsBackToTheComponentsFolder()
        Seed("adsetup (brancode, staxalow, qtyalow, inv_itembase, componentpath)", {1, 1, Nothing, " ", Nothing}, {2, 0, 1, "CENTER", Nothing})
        Para2Var(Params("<BID>1</BID>")) : InitSetup()
        ' Branch 1's null qtyalow and blank item base fall back to "0" and ITEMCODE, its null
        ' componentpath to a components folder.
        Assert.Equal({"1", "0", "ITEMCODE"}, New String() {sStaxAlow, sQtyAlow, Inv_Itembase})
        Assert.Equal(My.Computer.FileSystem.CurrentDirectory & "\components", sComponentPath)
        Assert.EndsWith("15:30", Format(#12/15/2026 3:30:00 PM#, sDtFmtSaveTm))
        Assert.Equal({"", ""}, {sSuperUserid, sSuperUserpwd})
        Para2Var(Params("<BID>2</BID>")) : InitStup()
        Assert.Equal({"0", "1", "CENTER"}, New String() {sStaxAlow, sQtyAlow, Inv_Itembase})
        ' Branch 9 has no setup row, so all three values take their defaults.
        Para2Var(Params("<BID>9</BID>")) : InitStup()
        Assert.Equal({"0", "0", "ITEMCODE"}, New String() {sStaxAlow, sQtyAlow, Inv_Itembase})
    End Sub

    <Fact>
    Public Sub InitBranchLoadsAFoundBranchOnlyAndInitPostingResets()
        Seed("adbranches (brancode, brandesc)", {4, " Quetta "})
        Para2Var(Params("<BID>4</BID>")) : InitBranch()
        ' sBranSetup flags a found branch and the description is trimmed; for missing branch 5 the
        ' code stays and the description is cleared.
        Assert.Equal({1, 4}, {sBranSetup, sBranCode})
        Assert.Equal("Quetta", sBranDesc)
        Para2Var(Params("<BID>5</BID>")) : InitBranch()
        Assert.Equal({0, 5}, {sBranSetup, sBranCode})
        Assert.Equal("", sBranDesc)
        sPostDate = "2026/12/15" : InitPosting()
        Assert.Equal("", sPostDate)
    End Sub
End Class
