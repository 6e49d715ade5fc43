' For one date, this module finds every site whose Saup value is 1 to 4 and that has a doctor
' active that day. It reads that site's monthly visit table and mirrors the qualifying visits into
' hcslist, plus its child tables hcsjinryolist and hcsoutlist. Control flows from hclDataSend to
' jinryoDataRead, then to jinryoDeletedCheck or to jinryoCalculate, stringToType, the line parsers
' and hclTableInsert. Header rows are matched on jr auto, Saup, chart and date, so a rerun of the
' same day rewrites a visit's children rather than adding a second copy. The ReadFromRs functions
' map stored rows back into the structures, whose child arrays leave slot 0 unused.
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon
Imports pelnodexCalculateStructure

Module modBohunDataSampling
    Friend musrR As pelnodexVarSetup.clsVarSetup.userRecord

    Private Function SqlText(ByVal Value As String) As String
        ' Appending "" turns Nothing into an empty string before escaping; every string value put
        ' into SQL here goes through this, while numbers are concatenated as they are.
        Return MySqlHelper.EscapeString(Value & "")
    End Function

    Public Sub baseTableCreate()
        ' Requests the three target tables that the rest of the module reads and writes.
        Call TableCreate(myCon, "", WSREC.DBDir, {"hcslist", "hcsjinryolist", "hcsoutlist"})
    End Sub

    ''' <summary>
    ''' Returns True only when at least one site's jinryoDataRead found rows; a date with no active
    ''' doctor, or no month table for any site, returns False.
    ''' </summary>
    Public Function hclDataSend(ByVal Ymd As String) As Boolean
        Dim SQL As String = " SELECT DISTINCT doctor_saup FROM doctor "
        ' A doctor counts as active when they have no jungji and started on or before Ymd, or when
        ' Ymd falls between doctor_ymd and doctor_jungji inclusive; these are string comparisons,
        ' so Ymd must have the same fixed-width form as the columns.
        SQL &= " WHERE (( doctor_jungji = '' AND doctor_ymd <= '" & SqlText(Ymd) & "' ) "
        SQL &= " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & SqlText(Ymd) & "' AND doctor_jungji >= '" & SqlText(Ymd) & "' )) "
        SQL &= " ORDER BY doctor_saup ASC "
        Dim iRs = My_SELECT(myCon, SQL, WSREC.DBDir)
        If iRs.Rows.Count < 1 Then
            iRs.Dispose()
            iRs = Nothing
            Return False
        End If

        Dim Saup As String
        Dim chkDataExist As Boolean = False
        For Each iR As DataRow In iRs.Rows
            Saup = Trim(iR("doctor_saup") & "")
            ' Val of a blank or non-numeric Saup is 0, so such rows are skipped, as are 5 and
            ' above.
            If Val(Saup) < 1 Or Val(Saup) > 4 Then Continue For
            Dim tblName As String
            Dim hbFlag As Boolean
            Dim jrDir As String

            ' A "Y" setting, in any letter case, switches to the MisDir prefix and sets the flag
            ' that is passed on as Hanbang; otherwise the JinryoDir prefix is used, with Saup
            ' appended in both cases.
            If UCase(WKSREC(Saup).kSetup11) = "Y" Then
                hbFlag = True
                tblName = "hjinryo"
                jrDir = WSREC.MisDir & Saup
            Else
                hbFlag = False
                tblName = "jinryo"
                jrDir = WSREC.JinryoDir & Saup
            End If

            ' The visit table is named "jr" plus the first six characters of Ymd.
            Dim tblName2 As String = "jr" & Left(Ymd, 6)
            ' A site whose month table is missing is skipped without changing the result.
            If Not TableExist(myCon, tblName, jrDir, tblName2) Then Continue For
            If jinryoDataRead(jrDir, tblName2, Saup, Ymd, hbFlag) = True Then chkDataExist = True
        Next
        iRs.Dispose()
        iRs = Nothing

        Return chkDataExist
    End Function

    ''' <summary>
    ''' Returns True as soon as any row matches the query, even if no row has a handled bohun code
    ''' and even if every per-row step stores nothing.
    ''' </summary>
    Public Function jinryoDataRead(ByVal jinryoDbName As String, ByVal jrTbl As String, ByVal Saup As String,
                             ByVal Ymd As String, ByVal Hanbang As Boolean) As Boolean
        Dim SQL As String = " SELECT *, " & Decryptsql("jr_jumin", "jrjumin") & " FROM " & jrTbl & " "
        SQL &= " WHERE jr_saup = '" & SqlText(Saup) & "' "
        ' Only yuhyung 04 and 05 are read, which is why hlLineToType's inner cases cover only
        ' those two values.
        SQL &= " AND jr_yuhyung IN ( '04', '05' ) "
        SQL &= " AND jr_ymd = '" & SqlText(Ymd) & "' "
        SQL &= " AND jr_bohungubun <> '' "

        Dim iRs = My_SELECT(myCon, SQL, jinryoDbName)
        If iRs.Rows.Count < 1 Then
            iRs.Dispose()
            iRs = Nothing
            Return False
        End If

        ' The class is loaded by reflection and called late-bound; jrReadFromDr turns each DataRow
        ' into a jrRecord.
        Dim iClass = DllReflection("pelnodexCalculate.dll", "clsCalculate")
        Dim jrR As clsCalculateStructure.jrRecord
        For Each iR As DataRow In iRs.Rows
            jrR = iClass.jrReadFromDr(iR)
            Select Case Trim(jrR.bohunGubun)
                ' Only bohun codes 10, 11, 20, 21 and 30 are processed; any other code passes
                ' through the empty Case Else untouched.
                Case "10", "11", "20", "21", "30"
                    ' A DC of "1" takes the removal path instead of recalculating the visit.
                    If Trim(jrR.DC) = "1" Then
                        Call jinryoDeletedCheck(jrR, Hanbang)
                    Else
                        Call jinryoCalculate(jrR, Hanbang)
                    End If
                Case Else
            End Select
        Next

        iRs.Dispose()
        iRs = Nothing

        Return True
    End Function

    ''' <summary>
    ''' When no header exists for the visit there is nothing to undo, and it returns False;
    ''' otherwise the children are deleted and the header is kept but marked with hl_dc = '1'.
    ''' </summary>
    Private Function jinryoDeletedCheck(ByVal jrR As clsCalculateStructure.jrRecord,
                                        Optional ByVal Hanbang As Boolean = False) As Boolean
        Dim Auto As Double = hlAutoSeek(jrR.Auto, jrR.Saup, jrR.Chart, jrR.Ymd)
        If Auto = 0 Then Return False

        Dim SQL As String = " DELETE FROM hcsjinryolist "
        SQL &= " WHERE hjl_hlauto = " & Auto & " "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)

        SQL = " DELETE FROM hcsoutlist "
        SQL &= " WHERE hol_hlauto = " & Auto & " "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)

        SQL = " UPDATE hcslist SET "
        SQL &= " hl_dc = '1' "
        SQL &= " WHERE hl_auto = " & Auto & " "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)

        Return True
    End Function

    ''' <summary>
    ''' clsCalculate gives the visit's header line and code lines, and stringToType stores them on
    ''' a fresh header. Returns False and stores nothing when the lines cannot be parsed.
    ''' </summary>
    Private Function jinryoCalculate(ByVal jrR As clsCalculateStructure.jrRecord,
                                     Optional ByVal Hanbang As Boolean = False) As Boolean
        Dim iClass = DllReflection("pelnodexCalculate.dll", "clsCalculate")
        Dim hlLine As String = ""
        Dim hjLine As String = ""
        Call iClass.jrCalculate(jrR, Hanbang, hlLine, hjLine)

        Dim hlR As New hcsListRecord
        hlR.Initialize()
        Return stringToType(hlR, jrR, hlLine, hjLine)
    End Function

    ''' <summary>
    ''' The header is written only after both lines parse, so a parse failure leaves the tables
    ''' unchanged.
    ''' </summary>
    Private Function stringToType(ByRef hlR As hcsListRecord,
                          ByVal jrR As clsCalculateStructure.jrRecord,
                          ByVal hlLine As String,
                          ByVal hjLine As String) As Boolean
        If Not hlLineToType(hlR, jrR, hlLine, hjLine) Then Return False
        Call hclTableInsert(hlR)
        Return True
    End Function

    ''' <summary>
    ''' The match uses all four fields and returns 0 when nothing matches; callers treat 0 as "not
    ''' stored yet", and if several rows match, the first one the server returns is used.
    ''' </summary>
    Private Function hlAutoSeek(ByVal jrAuto As Double,
                                ByVal Saup As String,
                                ByVal acpNo As String,
                                ByVal medFromDate As String) As Double
        Dim SQL As String = " SELECT hl_auto FROM hcslist "
        SQL &= " WHERE hl_jrauto = " & jrAuto & " "
        SQL &= " AND hl_saup = '" & SqlText(Saup) & "' "
        SQL &= " AND hl_acpno = '" & SqlText(acpNo) & "' "
        SQL &= " AND hl_medfromdate = '" & SqlText(medFromDate) & "' "

        Dim iRs = My_SELECT(myCon, SQL, WSREC.DBDir)
        If iRs.Rows.Count < 1 Then
            hlAutoSeek = 0
        Else
            hlAutoSeek = iRs.Rows(0)("hl_auto")
        End If
        iRs.Dispose()
        iRs = Nothing
    End Function

    ''' <summary>
    ''' An existing header has its children deleted first so that the rewritten set fully replaces
    ''' the old one; a new header has no children to clear.
    ''' </summary>
    Private Sub hclTableInsert(ByRef hlR As hcsListRecord)
        hlR.Auto = hlAutoSeek(hlR.jrAuto, hlR.Saup, hlR.acpNo, hlR.medFromDate)
        Dim SQL As String
        If hlR.Auto <> 0 Then
            SQL = " DELETE FROM hcsjinryolist "
            SQL &= " WHERE hjl_hlauto = " & hlR.Auto & " "
            Call My_EXECUTE(myCon, SQL, WSREC.DBDir)

            SQL = " DELETE FROM hcsoutlist "
            SQL &= " WHERE hol_hlauto = " & hlR.Auto & " "
            Call My_EXECUTE(myCon, SQL, WSREC.DBDir)
        End If

        ' hl_dc is not in the column list, so MySQL's REPLACE over a row previously marked '1'
        ' leaves the column default instead of the old mark.
        SQL = " REPLACE INTO hcslist "
        SQL &= "  ( hl_auto, hl_jrauto, hl_saup, hl_insorgmrk, hl_acpno, hl_ptssno, hl_ptname, hl_inscatcls, hl_rdscls, hl_deptcd, hl_medcls, hl_discd, hl_medfromdate, hl_medtime, hl_medtotaldate, hl_medtotaldays ) "
        SQL &= " VALUES ( "
        SQL &= " " & hlR.Auto & ", " & hlR.jrAuto & ", '" & SqlText(hlR.Saup) & "', '" & SqlText(hlR.insOrgMrk) & "', '" & SqlText(hlR.acpNo) & "', '" & SqlText(hlR.ptSsNo) & "', '" & SqlText(hlR.ptName) & "', '" & SqlText(hlR.insCatCls) & "', '" & SqlText(hlR.rdsCls) & "', '" & SqlText(hlR.deptCd) & "', '" & SqlText(hlR.medCls) & "', "
        SQL &= " '" & SqlText(hlR.disCd) & "', '" & SqlText(hlR.medFromDate) & "', '" & SqlText(hlR.medTime) & "', '" & SqlText(hlR.medTotalDate) & "', " & hlR.medTotalDays & " ) "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)
        ' For a new visit the header was written with Auto 0, so the key is read back with the
        ' same four-field match, and the children are linked to whatever hl_auto the stored row
        ' carries.
        If hlR.Auto = 0 Then hlR.Auto = hlAutoSeek(hlR.jrAuto, hlR.Saup, hlR.acpNo, hlR.medFromDate)

        ' Both loops start at 1 because slot 0 is the placeholder made by ReDim(0); a visit with
        ' no parsed lines writes no children.
        For i As Long = 1 To UBound(hlR.hjlR)
            Call hjlTableInsert(hlR.hjlR(i), hlR.Auto)
        Next i

        For i As Long = 1 To UBound(hlR.holR)
            Call holTableInsert(hlR.holR(i), hlR.Auto)
        Next i
    End Sub

    ''' <summary>
    ''' hjlR is a structure passed ByVal, so setting hlAuto changes only this copy, and the caller's
    ''' array keeps 0.
    ''' </summary>
    Private Sub hjlTableInsert(ByVal hjlR As hcsJinryoListRecord, ByVal hlAuto As Double)
        hjlR.hlAuto = hlAuto
        Dim SQL As String = " REPLACE INTO hcsjinryolist "
        SQL &= " ( hjl_hlauto, hjl_medno, hjl_insorgmrk, hjl_acpno, hjl_orderdate, hjl_itmcd, hjl_sitmcd, hjl_addcls, hjl_medccd, hjl_medcname, hjl_ddmqtyfreq, hjl_ddexecfreq, hjl_mdcnexecfreq, hjl_medcprc, "
        SQL &= " hjl_ssmbdtl ) "
        SQL &= " VALUES ( "
        SQL &= " " & hjlR.hlAuto & ", " & hjlR.medNo & ", '" & SqlText(hjlR.insOrgMrk) & "', '" & SqlText(hjlR.acpNo) & "', '" & SqlText(hjlR.orderDate) & "', '" & SqlText(hjlR.itmCd) & "', '" & SqlText(hjlR.sitmCd) & "', '" & SqlText(hjlR.addCls) & "', '" & SqlText(hjlR.medcCd) & "', '" & SqlText(hjlR.medcName) & "', "
        SQL &= " " & hjlR.ddMqtyFreq & ", " & hjlR.ddExecFreq & ", " & hjlR.mdcnExecFreq & ", " & hjlR.medcPrc & ", '" & SqlText(hjlR.ssmbDtl) & "' ) "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)
    End Sub

    ''' <summary>
    ''' Like hjlTableInsert, but for out-list lines; docNo is written as a string and medNo as a
    ''' number.
    ''' </summary>
    Private Sub holTableInsert(ByVal holR As hcsOutListRecord, ByVal hlAuto As Double)
        holR.hlAuto = hlAuto
        Dim SQL As String = " REPLACE INTO hcsoutlist "
        SQL &= "( hol_hlauto, hol_docno, hol_medno, hol_insorgmrk, hol_acpno, hol_orderdate, hol_medccd, hol_medcname, hol_ddmqtyfreq, hol_ddexecfreq, hol_mdcnexecfreq, hol_medcprc ) "
        SQL &= " VALUES ( "
        SQL &= " " & holR.hlAuto & ", '" & SqlText(holR.docNo) & "', " & holR.medNo & ", '" & SqlText(holR.insOrgMrk) & "', '" & SqlText(holR.acpNo) & "', '" & SqlText(holR.orderDate) & "', '" & SqlText(holR.medcCd) & "', '" & SqlText(holR.medcName) & "', " & holR.ddMqtyFreq & ", "
        SQL &= " " & holR.ddExecFreq & ", " & holR.mdcnExecFreq & ", " & holR.medcPrc & " ) "
        Call My_EXECUTE(myCon, SQL, WSREC.DBDir)
    End Sub

    ''' <summary>
    ''' hlLine is tab-separated with at least four fields: disease code, department, total date and
    ''' total days. A blank disease code or department falls back to the visit's own value. Fewer
    ''' than four fields returns False before hlR is touched; an empty hjLine returns False with hlR
    ''' already partly filled.
    ''' </summary>
    Private Function hlLineToType(ByRef hlR As hcsListRecord,
                          ByVal jrR As clsCalculateStructure.jrRecord,
                          ByVal hlLine As String,
                          ByVal hjLine As String) As Boolean
        If Trim(hlLine) = "" Then Return False
        Dim hlArray() As String = Split(hlLine, vbTab)
        ' UBound below 3 means fewer than four fields.
        If UBound(hlArray) < 3 Then Return False

        hlR.jrAuto = jrR.Auto
        hlR.insOrgMrk = WKSREC(jrR.Saup).Yoyangno
        hlR.Saup = jrR.Saup
        hlR.acpNo = jrR.Chart
        hlR.ptSsNo = jrR.Jumin
        hlR.ptName = jrR.Suname
        ' Codes 20 and 21 always give insCatCls "7"; the other codes take "4" or "5" from Yuhyung
        ' 04 or 05. For example, bohun "30" with yuhyung "05" gives insCatCls "5" and rdsCls "1",
        ' and rdsCls is "1" only for code 30.
        Select Case Trim(jrR.bohunGubun)
            Case "10", "11"
                Select Case Trim(jrR.Yuhyung)
                    Case "04"
                        hlR.insCatCls = "4"
                        hlR.rdsCls = "0"
                    Case "05"
                        hlR.insCatCls = "5"
                        hlR.rdsCls = "0"
                End Select
            Case "20", "21"
                hlR.insCatCls = "7"
                hlR.rdsCls = "0"
            Case "30"
                Select Case Trim(jrR.Yuhyung)
                    Case "04"
                        hlR.insCatCls = "4"
                        hlR.rdsCls = "1"
                    Case "05"
                        hlR.insCatCls = "5"
                        hlR.rdsCls = "1"
                End Select
        End Select

        ' Field 1 is the department and field 0 the disease code; a blank field falls back to the
        ' visit's skKwamok or skCode.
        hlR.deptCd = hlArray(1)
        If Trim(hlR.deptCd) = "" Then hlR.deptCd = jrR.skKwamok
        ' A Weibgu of "1" gives medCls "01"; any other value, blank included, gives "02".
        If Trim(jrR.Weibgu) = "1" Then
            hlR.medCls = "01"
        Else
            hlR.medCls = "02"
        End If

        hlR.disCd = hlArray(0)
        If Trim(hlR.disCd) = "" Then hlR.disCd = jrR.skCode
        hlR.medFromDate = jrR.Ymd
        ' Two characters "01" are appended to the visit time, so a Time of "0930" becomes
        ' "093001".
        hlR.medTime = jrR.Time & "01"

        ' The total date from field 2 is kept only for medCls "01"; otherwise it is stored empty.
        ' The total days in field 3 become 0 when the text is not numeric.
        hlR.medTotalDate = ""
        If Trim(hlR.medCls) = "01" Then hlR.medTotalDate = hlArray(2)
        hlR.medTotalDays = Val(hlArray(3))
        If Not hjLineToType(hlR, hjLine) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' hjLine holds one line per vbCrLf, and each line needs at least 16 tab-separated fields
    ''' (index 0 to 15), or hjLineToTypeSub throws. An empty hjLine returns False and leaves the
    ''' line arrays as they were.
    ''' </summary>
    Private Function hjLineToType(ByRef hlR As hcsListRecord, ByVal hjLine As String) As Boolean
        If Trim(hjLine) = "" Then Return False
        ' Both arrays are reset to the single unused slot before filling, so earlier lines on the
        ' same record never pile up.
        ReDim hlR.hjlR(0)
        ReDim hlR.holR(0)

        Dim hjLArray() As String = Split(hjLine, vbCrLf)
        Dim cR As codeListRecord
        For i As Long = 0 To UBound(hjLArray)
            cR = hjLineToTypeSub(hjLArray(i))
            ' An outMed of "1" sends the line to the out list, and any other value, blank
            ' included, sends it to the jinryo list.
            Select Case Trim(cR.outMed)
                Case "1"
                    Call holTypeInsert(hlR, cR)
                Case Else
                    Call hjlTypeInsert(hlR, cR)
            End Select
        Next

        Return True
    End Function

    ''' <summary>
    ''' Field 0 is not read and Seq is always 0; the numeric fields go through Val, so non-numeric
    ''' text becomes 0.
    ''' </summary>
    Private Function hjLineToTypeSub(ByVal subLine As String) As codeListRecord
        Dim subArray() As String = Split(subLine, vbTab)
        hjLineToTypeSub = New codeListRecord
        With hjLineToTypeSub
            .Initialize()

            .Seq = 0
            .ysCode = subArray(1)
            .yCode = subArray(2)
            .ysMyung = subArray(3)
            .hCode = subArray(4)
            .mCode = subArray(5)
            .Gasan = subArray(6)
            .Ilto = Val(subArray(7))
            .Haesu = Val(subArray(8))
            .Chongto = Val(subArray(9))
            .hToyak = Val(subArray(10))
            .Danga = Val(subArray(11))
            .Kumak = Val(subArray(12))
            .outMed = subArray(13)
            .Chamgo = subArray(14)
            .Gyobu = Val(subArray(15))
        End With

        Return hjLineToTypeSub
    End Function

    ''' <summary>
    ''' Appending at UBound + 1 puts the first entry at index 1, and medNo takes that same index, so
    ''' medNo runs 1, 2, 3 within a visit.
    ''' </summary>
    Private Sub holTypeInsert(ByRef hlR As hcsListRecord, ByVal clR As codeListRecord)
        Dim seq As Long = UBound(hlR.holR) + 1
        ReDim Preserve hlR.holR(seq)

        With hlR.holR(seq)
            .Initialize()
            .hlAuto = 0
            .orderDate = hlR.medFromDate
            ' docNo is the order date followed by Gyobu padded to five digits, so a Gyobu of 42
            ' adds "00042"; values above 99999 add more digits.
            .docNo = .orderDate & Format(clR.Gyobu, "00000")
            .medNo = seq
            .insOrgMrk = hlR.insOrgMrk
            .acpNo = hlR.acpNo
            .medcCd = clR.yCode
            .medcName = clR.ysMyung
            .ddMqtyFreq = clR.hToyak
            .ddExecFreq = clR.Haesu
            .mdcnExecFreq = clR.Chongto
            ' Unlike the jinryo list, the price here comes from the yakga table rather than from
            ' the line's Danga.
            .medcPrc = yakDangaSeek(.medcCd, .orderDate)
        End With
    End Sub

    ''' <summary>
    ''' Returns the ya_danga of the most recent yakga row for this code dated on or before Ymd, or 0
    ''' when there is none.
    ''' </summary>
    Private Function yakDangaSeek(ByVal yCode As String, ByVal Ymd As String) As Double
        Dim SQL As String = " SELECT ya_danga FROM yakga "
        SQL &= " WHERE ya_code = '" & SqlText(yCode) & "' "
        SQL &= " AND ya_ymd <= '" & SqlText(Ymd) & "' "
        SQL &= " ORDER BY ya_ymd DESC "

        Dim iRs = My_SELECT(myCon, SQL, WSREC.DBDir)
        If iRs.Rows.Count < 1 Then
            yakDangaSeek = 0
        Else
            yakDangaSeek = iRs.Rows(0)("ya_danga")
        End If
        iRs.Dispose()
        iRs = Nothing
    End Function

    ''' <summary>
    ''' Uses the same append and numbering scheme as holTypeInsert, but it also keeps the item,
    ''' sub-item, Gasan and Chamgo values and takes the price straight from the line's Danga.
    ''' </summary>
    Private Sub hjlTypeInsert(ByRef hlR As hcsListRecord, ByVal clR As codeListRecord)
        Dim seq As Long = UBound(hlR.hjlR) + 1
        ReDim Preserve hlR.hjlR(seq)

        With hlR.hjlR(seq)
            .Initialize()
            .hlAuto = 0
            .medNo = seq
            .insOrgMrk = hlR.insOrgMrk
            .acpNo = hlR.acpNo
            .orderDate = hlR.medFromDate
            .itmCd = clR.hCode
            .sitmCd = clR.mCode
            .addCls = clR.Gasan
            .medcCd = clR.yCode
            .medcName = clR.ysMyung
            .ddMqtyFreq = clR.hToyak
            .ddExecFreq = clR.Haesu
            .mdcnExecFreq = clR.Chongto
            .medcPrc = clR.Danga
            .ssmbDtl = clR.Chamgo
        End With
    End Sub

    ''' <summary>
    ''' String columns go through Trim(x &amp; ""), so a DBNull becomes ""; numeric columns are
    ''' assigned directly and must not be null. The child arrays stay at slot 0 only, so children
    ''' have to be read separately with hjlReadFromRs and holReadFromRs.
    ''' </summary>
    Public Function hlReadFromRs(ByVal dR As DataRow) As hcsListRecord
        hlReadFromRs = New hcsListRecord
        With hlReadFromRs
            .Initialize()

            .Auto = dR("hl_auto")
            .jrAuto = dR("hl_jrauto")
            .Saup = Trim(dR("hl_saup") & "")
            .insOrgMrk = Trim(dR("hl_insorgmrk") & "")
            .acpNo = Trim(dR("hl_acpno") & "")
            .ptSsNo = Trim(dR("hl_ptssno") & "")
            .ptName = Trim(dR("hl_ptname") & "")
            .insCatCls = Trim(dR("hl_inscatcls") & "")
            .rdsCls = Trim(dR("hl_rdscls") & "")
            .deptCd = Trim(dR("hl_deptcd") & "")
            .medCls = Trim(dR("hl_medcls") & "")
            .disCd = Trim(dR("hl_discd") & "")
            .medFromDate = Trim(dR("hl_medfromdate") & "")
            .medTime = Trim(dR("hl_medtime") & "")
            .medTotalDate = Trim(dR("hl_medtotaldate") & "")
            .medTotalDays = dR("hl_medtotaldays")
            .Dc = Trim(dR("hl_dc") & "")
        End With
    End Function

    ''' <summary>
    ''' Rebuilds one hcsjinryolist row, with hlAuto taken from the stored row rather than left at 0
    ''' as in the parse path.
    ''' </summary>
    Public Function hjlReadFromRs(ByVal dR As DataRow) As hcsJinryoListRecord
        hjlReadFromRs = New hcsJinryoListRecord
        With hjlReadFromRs
            .Initialize()

            .hlAuto = dR("hjl_hlauto")
            .medNo = dR("hjl_medno")
            .insOrgMrk = Trim(dR("hjl_insorgmrk") & "")
            .acpNo = Trim(dR("hjl_acpno") & "")
            .orderDate = Trim(dR("hjl_orderdate") & "")
            .itmCd = Trim(dR("hjl_itmcd") & "")
            .sitmCd = Trim(dR("hjl_sitmcd") & "")
            .addCls = Trim(dR("hjl_addcls") & "")
            .medcCd = Trim(dR("hjl_medccd") & "")
            .medcName = Trim(dR("hjl_medcname") & "")
            .ddMqtyFreq = dR("hjl_ddmqtyfreq")
            .ddExecFreq = dR("hjl_ddexecfreq")
            .mdcnExecFreq = dR("hjl_mdcnexecfreq")
            .medcPrc = dR("hjl_medcprc")
            .ssmbDtl = Trim(dR("hjl_ssmbdtl") & "")
        End With
    End Function

    ''' <summary>
    ''' Rebuilds one hcsoutlist row; docNo comes back as the stored string, so its date and Gyobu
    ''' parts are not split apart.
    ''' </summary>
    Public Function holReadFromRs(ByVal dR As DataRow) As hcsOutListRecord
        holReadFromRs = New hcsOutListRecord
        With holReadFromRs
            .Initialize()

            .hlAuto = dR("hol_hlauto")
            .docNo = Trim(dR("hol_docno") & "")
            .medNo = dR("hol_medno")
            .insOrgMrk = Trim(dR("hol_insorgmrk") & "")
            .acpNo = Trim(dR("hol_acpno") & "")
            .orderDate = Trim(dR("hol_orderdate") & "")
            .medcCd = Trim(dR("hol_medccd") & "")
            .medcName = Trim(dR("hol_medcname") & "")
            .ddMqtyFreq = dR("hol_ddmqtyfreq")
            .ddExecFreq = dR("hol_ddexecfreq")
            .mdcnExecFreq = dR("hol_mdcnexecfreq")
            .medcPrc = dR("hol_medcprc")
        End With
    End Function

    ''' <summary>
    ''' Holds one hcsjinryolist row; medNo is the line's index within its visit, starting at 1.
    ''' </summary>
    Public Structure hcsJinryoListRecord
        Dim hlAuto As Double
        Dim medNo As Long
        Dim insOrgMrk As String
        Dim acpNo As String
        Dim orderDate As String
        Dim itmCd As String
        Dim sitmCd As String
        Dim addCls As String
        Dim medcCd As String
        Dim medcName As String
        Dim ddMqtyFreq As Double
        Dim ddExecFreq As Double
        Dim mdcnExecFreq As Long
        Dim medcPrc As Double
        Dim ssmbDtl As String

        ''' <summary>
        ''' Sets every field to 0 or ""; hjlTypeInsert calls this before filling each new slot.
        ''' </summary>
        Public Sub Initialize()
            hlAuto = 0
            medNo = 0
            insOrgMrk = ""
            acpNo = ""
            orderDate = ""
            itmCd = ""
            sitmCd = ""
            addCls = ""
            medcCd = ""
            medcName = ""
            ddMqtyFreq = 0
            ddExecFreq = 0
            mdcnExecFreq = 0
            medcPrc = 0
            ssmbDtl = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Holds one hcsoutlist row; docNo is built by holTypeInsert, and medcPrc comes from
    ''' yakDangaSeek.
    ''' </summary>
    Public Structure hcsOutListRecord
        Dim hlAuto As Double
        Dim docNo As String
        Dim medNo As Long
        Dim insOrgMrk As String
        Dim acpNo As String
        Dim orderDate As String
        Dim medcCd As String
        Dim medcName As String
        Dim ddMqtyFreq As Double
        Dim ddExecFreq As Double
        Dim mdcnExecFreq As Long
        Dim medcPrc As Double

        Public Sub Initialize()
            hlAuto = 0
            docNo = ""
            medNo = 0
            insOrgMrk = ""
            acpNo = ""
            orderDate = ""
            medcCd = ""
            medcName = ""
            ddMqtyFreq = 0
            ddExecFreq = 0
            mdcnExecFreq = 0
            medcPrc = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Holds one hcslist row and its child lines; Dc is only read back, because the write path
    ''' never sets it and only jinryoDeletedCheck changes the stored column.
    ''' </summary>
    Public Structure hcsListRecord
        Dim Auto As Double
        Dim jrAuto As Double
        Dim Saup As String
        Dim insOrgMrk As String
        Dim acpNo As String
        Dim ptSsNo As String
        Dim ptName As String
        Dim insCatCls As String
        Dim rdsCls As String
        Dim deptCd As String
        Dim medCls As String
        Dim disCd As String
        Dim medFromDate As String
        Dim medTime As String
        Dim medTotalDate As String
        Dim medTotalDays As Long
        Dim Dc As String

        Dim hjlR() As hcsJinryoListRecord
        Dim holR() As hcsOutListRecord

        ''' <summary>
        ''' Initialize must run before the arrays are used, since it allocates them with the unused
        ''' slot 0 that UBound and the 1-based loops depend on.
        ''' </summary>
        Public Sub Initialize()
            Auto = 0
            jrAuto = 0
            Saup = ""
            insOrgMrk = ""
            acpNo = ""
            ptSsNo = ""
            ptName = ""
            insCatCls = ""
            rdsCls = ""
            deptCd = ""
            medCls = ""
            disCd = ""
            medFromDate = ""
            medTime = ""
            medTotalDate = ""
            medTotalDays = 0
            Dc = ""

            ReDim hjlR(0)
            ReDim holR(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds one parsed tab-separated calculation line before it is copied into a jinryo or
    ''' out-list entry.
    ''' </summary>
    Private Structure codeListRecord
        Dim Seq As Long
        Dim ysCode As String
        Dim yCode As String
        Dim ysMyung As String
        Dim hCode As String
        Dim mCode As String
        Dim Gasan As String
        Dim Ilto As Double
        Dim Haesu As Long
        Dim Chongto As Long
        Dim hToyak As Double
        Dim Danga As Double
        Dim Kumak As Double
        Dim outMed As String
        Dim Chamgo As String
        Dim Gyobu As Long

        Public Sub Initialize()
            Seq = 0
            ysCode = ""
            yCode = ""
            ysMyung = ""
            hCode = ""
            mCode = ""
            Gasan = ""
            Ilto = 0
            Haesu = 0
            Chongto = 0
            hToyak = 0
            Danga = 0
            Kumak = 0
            outMed = ""
            Chamgo = ""
            Gyobu = 0
        End Sub
    End Structure

End Module
