' Holds the process-wide session state: company, branch, user, year, setup flags and date formats.
' It also fills that state from a tagged parameter string and from the company database. Para2Var
' runs first and sets the connection values, company code, branch and user. InitSetup then reads
' the company, the user, the branch setup and the visible branches. It also reads the component
' folder that ExecDLL loads plug-ins from. Every query method writes its SQL into the one shared
' mQuery field, so the text there reflects only the most recent query.
Imports MODWMSTRANSTRIP.CommModule
Imports MODWMSTRANSTRIP.DBFunctions

Module DLLModule
    ''' <summary>
    ''' Defaults to "11111" in Para2Var, then takes the ACCESS tag's value.
    ''' </summary>
    Public sAccess As String
    Public sisDemo, sisValidity As Boolean
    Public sValidDate As Date
    Public sMenuid, sMenudesc, sModuleId, sFormname, sFormpara As String
    Public sMenuTag, sDLLName As String
    Public sCompSetup As Integer, sCompCode, sCompId, sCompName, sCompaddr, sCompcity As String
    Public sCompntnno, sCompgstno, sCompemailid, sComptelno, sCompfaxno As String
    Public sCompContPerson, sCompUrl, sCompCountry As String
    Public sCompLocked As Integer
    ''' <summary>
    ''' InitUser resets these to fixed defaults before reading the user row.
    ''' </summary>
    Public sEdtdateAlow As Integer = 0, sReportLimitDays As Integer = 0, sBDateEntry As Integer = 0
    Public sdashboardalow As Integer = 0, srestrictedaccts As Integer = 0
    Public sDBList As String = ""
    Public sDBLimitBranCode As Integer = 0, sDBLimitUserId As Integer = 0
    Public sBranCode As Integer = 0
    Public sBranId, sAddress, sCity, sNtnno, sGstno, sEmailid As String
    Public sTelno, sFaxno, sContPerson, sCountry, sBranDesc As String
    Public sBranSetup As Integer
    Public sTranCurr, sBaseCurr As String
    Public sDefaExrate As Double
    Public sMobileNo As String
    Public sPrntLogo, sDispBg As Integer
    Public sUserId, sUserpwd, sUserName As String
    Public sUserTag, sUserType, sDefaultModule, sSuperUserid, sSuperUserpwd As String
    Public sModSales, sModAccounts, sModFinancials, sModInventory, sModAdmin As Integer
    Public sEditInvRO, sEditPubRO As Integer
    Public sGLPosting As Integer
    Public sActReminder As Double
    Public sBranCons As Double
    Public sUserSetup, sEditPeriod, sEditVochdate, sUserstup As Integer
    Public sUserDesg, sUserDept, sUserDeptDesc, mUserTag As String
    Public sDefaModuleId, sDefaModuleDesc, sErrMessage As String
    Public sEmpCtrl As String
    Public sYearId As String, sYearFrom, sYearTo As Date, sYearTag As String
    Public sYearToExist As Integer
    Public sYearAudit, sYearPosted, sYearLocked As Integer
    Public sYearSetup As Integer, sYearStup As Integer
    Public sYearPerdExists As Integer
    Public sCashCode, sBankCode, sPetyCash As String
    Public sServChgs, sServIncm As String
    Public sOpenDate, sLastRelDate As Date
    Public sAgePerd1, sAgePerd2, sAgePerd3, sAgePerd4 As Integer
    Public sPnlCode As String
    Public sCommPct As Double
    Public sCommCode As String
    Public sStaxPct, sStaxAmnt As Double
    Public sMediaManager, sCustCtrl, sIncmCode, sNewspCtrl, sVendCtrl As String
    Public sMediaCost As String
    Public siTaxPct As Double
    Public siTaxcode, sAdlecode As String
    Public sPrntHeadA, sPrntHeadB As Integer
    Public sFindInvno, sPcshCode As String
    Public sEnaPnlExc As String
    Public sVextDays, sVisaDays As Double
    Public sTicktIncm As String
    Public sFundCode As String
    Public sIsFundActive As Integer
    Public sFundRate As Double
    Public sPrntSign As Integer
    Public sPostDate As String
    Public sAcctPwd As String
    Public sFindVochType, sFindVochNo As String
    Public sLinkDoc As String = ""
    Public sLinkBranch As Integer = 0
    Public sProjectId, sProjectName, sProjVersion, sRepoName, sRepoPara, sRepoTitle, sVochType, sVochDesc As String
    Public slastupDt As Date
    Public sCommParameters As String
    Public sSalesPers As Integer = 0, sSperCode As String = "", sInfno As String = "", sisROChanged As Boolean = False
    Public sLoginOk As Boolean = False
    Public sisCallObj As Boolean = False
    Public snoofbranches As Integer = 0
    Public sbranlist As String = ""
    Public sFindAutoRefr As Boolean = True, stopfindnumbers As String = "top 100"
    ''' <summary>
    ''' InitSetup fills this, and ExecDLL builds each plug-in path from it.
    ''' </summary>
    Public sComponentPath As String = ""
    Public sTodayDate, mdatefm, mdateto, mcalcdate, sLoginDate As Date
    Public SelectPickDate As Boolean = False
    Public sSystChck, mlinkvochno As String
    ''' <summary>
    ''' InitSetup sets all of these format strings.
    ''' </summary>
    Public sDtFormat, sDtFormatMMM, sDtFmtSaveTm, sDtFmtSave, sTimeFmt As String
    Public sDtMask, sDtEmpty, sDtBlank, sDtString, sDtQuery As String, sAuthPwd As Boolean
    Public sIsErrors As Double
    Public sErrMsg, sStartupPath, mstrPass As String
    ''' <summary>
    ''' The branches the current user may pick, as rows of brancode and brandesc.
    ''' </summary>
    Public dtbranches As DataTable
    'Initialising New Values
    Public sDTDefaultFMT, sdtqueryiso As String, sPickDate As String
    Public sSmtpAddress, semailfrom, spassword As String, scompnameprint As String
    Public Inv_Itembase As String = "" 'for labour guarantor using center or itemcode'
    Public sStaxAlow As Integer = 0
    Public sQtyAlow As Integer = 0
    Public sQtyCAlow As Integer = 0
    Public sQtyPAlow As Integer = 0

    ''' <summary>
    ''' Scratch buffer shared by every query method in this module. Each call overwrites it.
    ''' </summary>
    Dim mQuery As String = "", mErr As String = ""
    ''' <summary>
    ''' A branch code of 0 returns every branch that is not cancelled. Any other value adds a
    ''' filter, so 3 gives "... and brancode=3 order by brandesc".
    ''' </summary>
    Public Function GetADBranches(MBranCode) As DataTable
        mQuery = "select * from ADBranches where (iscancel is null or iscancel<=0) "
        If MBranCode <> 0 Then mQuery = mQuery & "and brancode=" & MBranCode & " "
        mQuery = mQuery & "order by brandesc "
        Return getdata(dsnCompType, dsnCompStr, mQuery)
    End Function

    ''' <summary>
    ''' Needs Para2Var first, because every query here uses dsnCompType, dsnCompStr, sCompCode,
    ''' sUserId and sBranCode. InitBranch is not part of this sequence.
    ''' </summary>
    Public Sub InitSetup()
        ' Builds a per-machine tag by removing spaces, hyphens, dots and commas from the machine
        ' name. For example, "PC-01.A" becomes "tmprepPC01A".
        sUserTag = "tmprep" & My.Computer.Name
        sUserTag = Replace(sUserTag, " ", "")
        sUserTag = Replace(sUserTag, "-", "") : sUserTag = Replace(sUserTag, ".", "")
        sUserTag = Replace(sUserTag, ",", "")
        sUserTag = Trim(sUserTag)
        sDtFormat = "dd/MM/yyyy" : sDtFormatMMM = "dd/MMM/yyyy"
        sDtFmtSaveTm = "yyyy/MM/dd HH:mm" : sTimeFmt = "HH:mm" : sDtFmtSave = "yyyy/MM/dd"
        sDtMask = "##/##/####" : sDtEmpty = "__/__/____" : sDtBlank = "  /  /    "
        sDtQuery = "yyyy/MM/dd" : sDtString = "YYYYMMDD"
        sDTDefaultFMT = "dd/MMM/yyyy" : sdtqueryiso = "yyyyMMdd"
        ' Concatenating "" turns a missing app setting (Nothing) into an empty string.
        sSuperUserid = ConfigurationManager.AppSettings("SuperUserId") & "" : sSuperUserpwd = ConfigurationManager.AppSettings("SuperUserPwd") & ""
        mdatefm = Now : mdateto = Now : mcalcdate = Now : sTodayDate = Now
        sStartupPath = Trim(My.Computer.FileSystem.CurrentDirectory)
        ' InitComp runs before the print name is copied, so scompnameprint holds the name just
        ' read, or "" when no company row matches.
        InitComp()
        InitUser()
        InitStup()
        scompnameprint = sCompName
        ' Lists only branches linked to this user in aduserbrans. Because the WHERE clause
        ' requires b.userid to match, a branch with no link row for the user is dropped despite
        ' the left join.
        mQuery = "select a.brancode,a.brandesc from (adbranches a left join aduserbrans b on b.brancode=a.brancode) "
        mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and b.userid='" & Replace(sUserId, "'", "''") & "' order by a.brandesc "
        ' User types "S" and "A" replace that query and see every branch that is not cancelled.
        If sUserType = "S" Or sUserType = "A" Then
            mQuery = "select brancode,brandesc from adbranches where (iscancel is null or iscancel<=0) order by brandesc "
        End If
        dtbranches = getdata(dsnCompType, dsnCompStr, mQuery)
        snoofbranches = dtbranches.Rows.Count
        ' An empty component path in adsetup falls back to the startup folder plus "\components".
        sComponentPath = getitem(dsnCompType, dsnCompStr, "select isnull(componentpath,'') as componentpath from adsetup")
        If Len(Trim(sComponentPath)) <= 0 Then
            sComponentPath = sStartupPath & "\components"
        End If
    End Sub

    ''' <summary>
    ''' Defaults are set first so that a user with no adusers row keeps type "O", sBDateEntry 1 and
    ''' zero limits.
    ''' </summary>
    Public Sub InitUser()
        Dim dttran As DataTable
        sUserName = "" : sDefaModuleId = "" : sEdtdateAlow = 0 : sReportLimitDays = 0 : sBDateEntry = 1
        sdashboardalow = 0 : srestrictedaccts = 0 : sUserType = "O" : sSalesPers = 0 : sSperCode = ""
        sDBLimitBranCode = 0 : sDBLimitUserId = 0
        ' Any error while reading the row skips that statement and moves on, so a missing column
        ' leaves its earlier default in place.
        On Error Resume Next
        dttran = getdata(dsnCompType, dsnCompStr, "Select * from adusers where userid='" & Replace(sUserId, "'", "''") & "' ")
        If dttran.Rows.Count > 0 Then
            sUserSetup = 1
            sUserName = IIf(IsDBNull(dttran.Rows(0).Item("username")), "", dttran.Rows(0).Item("username"))
            If IsDBNull(dttran.Rows(0).Item("usertype")) Then
            Else
                sUserType = Trim(dttran.Rows(0).Item("usertype"))
            End If
            If IsDBNull(dttran.Rows(0).Item("SalesPers")) Then
            Else
                sSalesPers = Val(dttran.Rows(0).Item("SalesPers"))
            End If
            If IsDBNull(dttran.Rows(0).Item("spercode")) Then
            Else
                sSperCode = Trim(dttran.Rows(0).Item("spercode"))
            End If
            sDefaModuleId = IIf(IsDBNull(dttran.Rows(0).Item("DefaultModule")), "", dttran.Rows(0).Item("DefaultModule"))
            If IsDBNull(dttran.Rows(0).Item("edtdatealow")) Then
            Else
                ' Reduces the stored value to a 0/1 flag: 5 becomes 1, and 0 or -2 become 0.
                If Val(dttran.Rows(0).Item("edtdatealow")) <= 0 Then
                    sEdtdateAlow = 0
                Else
                    sEdtdateAlow = 1
                End If
            End If
            If IsDBNull(dttran.Rows(0).Item("reportLimitDays")) Then
            Else
                sReportLimitDays = IIf(IsDBNull(dttran.Rows(0).Item("reportLimitDays")), 0, Val(dttran.Rows(0).Item("reportLimitDays")))
            End If
            If IsDBNull(dttran.Rows(0).Item("dashboardalow")) Then
            Else
                sdashboardalow = Val(dttran.Rows(0).Item("dashboardalow"))
            End If
            If IsDBNull(dttran.Rows(0).Item("restrictedaccts")) Then
            Else
                srestrictedaccts = Val(dttran.Rows(0).Item("restrictedaccts"))
            End If
            If IsDBNull(dttran.Rows(0).Item("DBLimitBranCode")) Then
            Else
                sDBLimitBranCode = Val(dttran.Rows(0).Item("DBLimitBranCode"))
            End If
            If IsDBNull(dttran.Rows(0).Item("DBLimitUserId")) Then
            Else
                sDBLimitUserId = Val(dttran.Rows(0).Item("DBLimitUserId"))
            End If
        End If
        On Error GoTo 0
        ' Types "S" and "A" always lose account restrictions and report day limits, whatever their
        ' row holds.
        If sUserType = "S" Or sUserType = "A" Then
            srestrictedaccts = 0 : sReportLimitDays = 0
        End If
        ' Looks up the description of the default module among admenu rows of form type 'M'.
        sDefaModuleDesc = getitem(dsnCompType, dsnCompStr, "select menudesc from admenu where formtype='M' and moduleid='" & Replace(sDefaModuleId, "'", "''") & "'")
    End Sub
    ''' <summary>
    ''' Sets sCompSetup to 1 only when a company row matches. Address, tax and contact fields are
    ''' cleared but not refilled here. sCompCode is replaced with the code as stored in the row.
    ''' </summary>
    Public Sub InitComp()
        Dim dttran As DataTable
        sCompId = "" : sCompName = "" : sCompSetup = 0
        sCompaddr = "" : sCompntnno = "" : sCompgstno = "" : sCompemailid = ""
        sComptelno = "" : sCompfaxno = "" : sCompcity = ""
        mQuery = "Select * from adcompany where compcode='" & Replace(sCompCode, "'", "''") & "' "
        dttran = getdata(dsnCompType, dsnCompStr, mQuery)
        If dttran.Rows.Count > 0 Then
            sCompSetup = 1
            sCompId = IIf(IsDBNull(dttran.Rows(0).Item("compid")), "", dttran.Rows(0).Item("compid"))
            sCompCode = IIf(IsDBNull(dttran.Rows(0).Item("compcode")), "", dttran.Rows(0).Item("compcode"))
            sCompName = Trim(IIf(IsDBNull(dttran.Rows(0).Item("compname")), "", dttran.Rows(0).Item("compname")))
        End If
    End Sub
    ''' <summary>
    ''' Clears the branch fields, then refills the code and description from the row of the current
    ''' sBranCode. sBranSetup shows whether a row matched.
    ''' </summary>
    Public Sub InitBranch()
        Dim dttran As DataTable
        sBranId = "" : sBranDesc = "" : sAddress = "" : sCity = "" : sNtnno = ""
        sGstno = "" : sEmailid = "" : sTelno = "" : sFaxno = "" : sCountry = "" : sBranSetup = 0
        mQuery = "Select * from adbranches where brancode='" & sBranCode & "' "
        dttran = getdata(dsnCompType, dsnCompStr, mQuery)
        If dttran.Rows.Count > 0 Then
            sBranSetup = 1
            sBranCode = Trim(IIf(IsDBNull(dttran.Rows(0).Item("BranCode")), "", dttran.Rows(0).Item("BranCode")))
            sBranDesc = Trim(IIf(IsDBNull(dttran.Rows(0).Item("brandesc")), "", dttran.Rows(0).Item("brandesc")))
        End If
    End Sub
    ''' <summary>
    ''' Reads the setup row for the current branch. Each flag keeps its 0 default when its column is
    ''' null or when no row exists.
    ''' </summary>
    Public Sub InitStup()
        Dim dttran As DataTable
        Inv_Itembase = "ITEMCODE"
        sStaxAlow = 0
        sQtyAlow = 0
        sQtyCAlow = 0
        sQtyPAlow = 0
        mQuery = "Select * from adsetup where brancode='" & sBranCode & "' "
        dttran = getdata(dsnCompType, dsnCompStr, mQuery)
        If dttran.Rows.Count > 0 Then
            If IsDBNull(dttran.Rows(0).Item("StaxAlow")) Then Else sStaxAlow = Val(dttran.Rows(0).Item("StaxAlow"))
            If IsDBNull(dttran.Rows(0).Item("QtyAlow")) Then Else sQtyAlow = Val(dttran.Rows(0).Item("QtyAlow"))
            If IsDBNull(dttran.Rows(0).Item("QtyCAlow")) Then Else sQtyCAlow = Val(dttran.Rows(0).Item("QtyCAlow"))
            If IsDBNull(dttran.Rows(0).Item("QtyPAlow")) Then Else sQtyPAlow = Val(dttran.Rows(0).Item("QtyPAlow"))
            If IsDBNull(dttran.Rows(0).Item("Inv_Itembase")) Then Else Inv_Itembase = dttran.Rows(0).Item("Inv_Itembase")
            ' A blank stored item base falls back to "ITEMCODE", the same value used when no setup
            ' row is found.
            If Len(Trim(Inv_Itembase)) <= 0 Then Inv_Itembase = "ITEMCODE"
        End If
    End Sub
    ''' <summary>
    ''' Only clears the posting date.
    ''' </summary>
    Public Sub InitPosting()
        sPostDate = ""
    End Sub

    ''' <summary>
    ''' Clears the session keys, then takes each one from between its tag pair in s_formtag. Numeric
    ''' tags go through Val, so "&lt;BID&gt;12&lt;/BID&gt;" gives 12 and non-numeric text gives 0.
    ''' </summary>
    Public Sub Para2Var(ByVal s_formtag)
        dsnCompType = "" : dsnCompStr = ""
        sCompCode = "" : sBranCode = 0 : sUserId = ""
        sMenudesc = "" : sFormname = "" : sFormpara = ""
        sYearId = ""
        'FOR MDI FORM TO ADD AS MODULE
        sAccess = "11111"
        sLinkDoc = ""
        sLinkBranch = 0
        ' The connection type and string come from the same tag string, so every later database
        ' call depends on these two tags.
        dsnCompType = GetElement(s_formtag, "<CTYPE>", "</CTYPE>")
        dsnCompStr = GetElement(s_formtag, "<CSTR>", "</CSTR>")
        sCompCode = GetElement(s_formtag, "<CID>", "</CID>")
        sBranCode = Val(GetElement(s_formtag, "<BID>", "</BID>"))
        sUserId = GetElement(s_formtag, "<UID>", "</UID>") : sMenudesc = GetElement(s_formtag, "<MDES>", "</MDES>")
        sFormname = GetElement(s_formtag, "<FNAM>", "</FNAM>") : sFormpara = GetElement(s_formtag, "<FPAR>", "</FPAR>")
        sYearId = GetElement(s_formtag, "<YID>", "</YID>")
        'FOR MDI FORM TO ADD AS MODULE
        sAccess = GetElement(s_formtag, "<ACCESS>", "</ACCESS>")
        sLinkDoc = GetElement(s_formtag, "<LINKDOC>", "</LINKDOC>")
        sLinkBranch = Val(GetElement(s_formtag, "<LINKBRANCH>", "</LINKBRANCH>"))
        sYearTag = ""
        ' The year tag is cleared first and then read like the other tags.
        sYearTag = GetElement(s_formtag, "<YTAG>", "</YTAG>")
    End Sub

End Module
