<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of modBohunDataSampling and the start, run against the tests' own databases that
''' tests/sybeRix.xml names, made anew for each test.
''' </summary>
Public Class BohunDataSamplingTests
    ''' <summary>
    ''' A December 2026 date, so sampling reads the jr202612 and jc202612 month tables that Visit
    ''' creates.
    ''' </summary>
    Private Const Ymd As String = "20261215"

    Public Sub New()
        ' myCon is a shared module field, so SetupRead runs once per test process and later
        ' instances reuse its connection and @jrkey.
        If myCon Is Nothing Then SetupRead()
        ' Recreating every database gives each test empty tables, and each branch database name is
        ' a directory prefix plus the branch number, as jrCalculate builds it.
        For Each db In {"sybetest", "sybetestjr1", "sybetestjr5", "sybetestmis2"}
            Exec("DROP DATABASE IF EXISTS " & db & "; CREATE DATABASE " & db)
        Next
        ' Only the two reference tables are made here, and each test fills doctor and yakga as it
        ' needs.
        Exec("CREATE TABLE sybetest.doctor (doctor_saup VARCHAR(2), doctor_ymd VARCHAR(8), doctor_jungji VARCHAR(8));" &
             "CREATE TABLE sybetest.yakga (ya_code VARCHAR(20), ya_ymd VARCHAR(8), ya_danga DOUBLE)")
    End Sub

    Private Sub Exec(ByVal SQL As String, ParamArray Values() As Object)
        Dim cmd As New MySqlCommand(SQL, myCon)
        For i As Integer = 0 To Values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, Values(i))
        Next
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' A visit on Ymd in branch database db, with a treatment order row and an outside order row
    ''' of code A100.
    ''' </summary>
    Private Sub Visit(ByVal db As String, ByVal Auto As Integer, ByVal Saup As String, ByVal bohunGubun As String,
                      Optional ByVal Yuhyung As String = "04", Optional ByVal Weibgu As String = "0")
        ' IF NOT EXISTS lets a second visit in the same branch add rows to the month tables the
        ' first one made.
        Exec("CREATE TABLE IF NOT EXISTS " & db & ".jr202612 (jr_auto BIGINT, jr_saup VARCHAR(2), jr_chart VARCHAR(10), jr_ymd VARCHAR(8), jr_time VARCHAR(4), jr_yuhyung VARCHAR(2)," &
             " jr_bohungubun VARCHAR(2), jr_dc VARCHAR(1), jr_suname VARCHAR(40), jr_jumin BLOB, jr_skkwamok VARCHAR(4), jr_skcode VARCHAR(10), jr_weibgu VARCHAR(1));" &
             "CREATE TABLE IF NOT EXISTS " & db & ".jc202612 (jc_jrauto BIGINT, jc_seq INT, jc_yscode VARCHAR(20), jc_ycode VARCHAR(20), jc_ysmyung VARCHAR(100), jc_hcode VARCHAR(20)," &
             " jc_mcode VARCHAR(20), jc_gasan VARCHAR(2), jc_htoyak DOUBLE, jc_haesu INT, jc_chongto INT, jc_danga DOUBLE, jc_outmed VARCHAR(1), jc_chamgo VARCHAR(100), jc_gyobu INT)")
        ' @p0 fills the visit, its chart C plus Auto, and both order rows. The resident number is
        ' encrypted with the session key, so the decrypting read gets it back. Order 1, with
        ' jc_outmed 0, becomes the treatment line, and order 2, with jc_outmed 1, becomes the
        ' outside line.
        Exec("INSERT INTO " & db & ".jr202612 VALUES (@p0, @p1, CONCAT('C', @p0), '20261215', '0930', @p2, @p3, '0', 'Kim', AES_ENCRYPT('4801011234567', @jrkey), '01', 'J00', @p4);" &
             "INSERT INTO " & db & ".jc202612 VALUES (@p0, 1, 'AA154', 'AA154', 'visit', 'H01', 'M01', '1', 1, 1, 1, 11500, '0', 'note', 0)," &
             " (@p0, 2, 'A100', 'A100', 'tablets', '', '', '', 2, 3, 5, 999, '1', '', 12)", Auto, Saup, Yuhyung, bohunGubun, Weibgu)
    End Sub

    ''' <summary>
    ''' Mirrors Main: the tables are created first because each test starts with emptied databases.
    ''' </summary>
    Private Function Sample() As Boolean
        Call baseTableCreate()
        Return hclDataSend(Ymd)
    End Function

    Private Function Rows(ByVal tblName As String) As DataRow()
        Return My_SELECT(myCon, " SELECT * FROM " & tblName & " ORDER BY 1 ", "sybetest").Select()
    End Function

    <Fact>
    Public Sub baseTableCreate_MakesTheClaimTables_AndASecondCallKeepsTheirRows()
        Call baseTableCreate()
        ' A row stored between the two calls must survive, so the second call must create nothing
        ' that already exists.
        Exec("INSERT INTO sybetest.hcslist (hl_jrauto) VALUES (7)")
        Call baseTableCreate()
        For Each tblName In {"hcslist", "hcsjinryolist", "hcsoutlist"}
            Assert.True(TableExist(myCon, "", "sybetest", tblName))
        Next
        Assert.Single(Rows("hcslist"))
    End Sub

    <Fact>
    Public Sub hclDataSend_StoresAVisitAsHeaderTreatmentLineAndOutsideLinePricedFromYakga()
        Exec("INSERT INTO sybetest.doctor VALUES ('1', '20200101', '')")
        ' Of the three A100 prices, 130 from 20261201 is the latest starting on or before Ymd, and
        ' the outside line expects it rather than the order's jc_danga of 999.
        Exec("INSERT INTO sybetest.yakga VALUES ('A100', '20250101', 120), ('A100', '20261201', 130), ('A100', '20270101', 150)")
        Visit("sybetestjr1", 101, "1", "10", Weibgu:="1")

        Assert.True(Sample())
        Dim hlR = hlReadFromRs(Assert.Single(Rows("hcslist")))
        ' medTotalDays is 5, the larger jc_chongto of the two orders, and with Weibgu 1 the header
        ' expects medCls 01 and the visit date as medTotalDate.
        Assert.Equal("101|1|11111111|C101|4801011234567|Kim|4|0|01|01|J00|20261215|093001|20261215|5|",
                     String.Join("|", hlR.jrAuto, hlR.Saup, hlR.insOrgMrk, hlR.acpNo, hlR.ptSsNo, hlR.ptName, hlR.insCatCls, hlR.rdsCls, hlR.deptCd,
                                 hlR.medCls, hlR.disCd, hlR.medFromDate, hlR.medTime, hlR.medTotalDate, hlR.medTotalDays, hlR.Dc))
        Dim hjlR = hjlReadFromRs(Assert.Single(Rows("hcsjinryolist")))
        Assert.Equal(hlR.Auto & "|1|11111111|C101|20261215|H01|M01|1|AA154|visit|1|1|1|11500|note",
                     String.Join("|", hjlR.hlAuto, hjlR.medNo, hjlR.insOrgMrk, hjlR.acpNo, hjlR.orderDate, hjlR.itmCd, hjlR.sitmCd, hjlR.addCls,
                                 hjlR.medcCd, hjlR.medcName, hjlR.ddMqtyFreq, hjlR.ddExecFreq, hjlR.mdcnExecFreq, hjlR.medcPrc, hjlR.ssmbDtl))
        Dim holR = holReadFromRs(Assert.Single(Rows("hcsoutlist")))
        ' The outside line keeps htoyak 2, haesu 3 and chongto 5 as its quantities and is numbered
        ' 1 though it was order 2. Its docNo is Ymd followed by 00012, which matches the row's
        ' jc_gyobu of 12.
        Assert.Equal(hlR.Auto & "|2026121500012|1|A100|tablets|2|3|5|130",
                     String.Join("|", holR.hlAuto, holR.docNo, holR.medNo, holR.medcCd, holR.medcName, holR.ddMqtyFreq, holR.ddExecFreq,
                                 holR.mdcnExecFreq, holR.medcPrc))
    End Sub

    <Fact>
    Public Sub ReadFromRs_TrimsTextAndReadsNullAsEmpty()
        Call baseTableCreate()
        ' Padded text and NULLs show the readers' trimming and their empty-string reads, while
        ' each Auto of 1 comes from the database.
        Exec("INSERT INTO sybetest.hcslist (hl_jrauto, hl_acpno, hl_ptname, hl_medtotaldays, hl_dc) VALUES (7, ' C7 ', NULL, 3, '1');" &
             "INSERT INTO sybetest.hcsjinryolist (hjl_hlauto, hjl_medno, hjl_medccd, hjl_medcprc, hjl_ssmbdtl) VALUES (1, 2, ' AA154 ', 11500, NULL);" &
             "INSERT INTO sybetest.hcsoutlist (hol_hlauto, hol_medno, hol_docno, hol_medcprc) VALUES (1, 1, '2026121500012 ', 130.5)")

        Dim hlR = hlReadFromRs(Assert.Single(Rows("hcslist")))
        Assert.Equal("1|7|C7||3|1", String.Join("|", hlR.Auto, hlR.jrAuto, hlR.acpNo, hlR.ptName, hlR.medTotalDays, hlR.Dc))
        Dim hjlR = hjlReadFromRs(Assert.Single(Rows("hcsjinryolist")))
        Assert.Equal("1|2|AA154|11500|", String.Join("|", hjlR.hlAuto, hjlR.medNo, hjlR.medcCd, hjlR.medcPrc, hjlR.ssmbDtl))
        Dim holR = holReadFromRs(Assert.Single(Rows("hcsoutlist")))
        Assert.Equal("1|1|2026121500012|130.5", String.Join("|", holR.hlAuto, holR.medNo, holR.docNo, holR.medcPrc))
    End Sub

    <Fact>
    Public Sub Main_ListsTheClaimsOfTheDay_AndPrintsUsageOnAMalformedDate()
        Exec("INSERT INTO sybetest.doctor VALUES ('1', '20200101', '')")
        Visit("sybetestjr1", 101, "1", "10")
        Dim Out As New StringWriter
        ' Output is captured so that both runs of Main, valid and malformed, can be checked line
        ' by line.
        Console.SetOut(Out)

        modMain.Main({Ymd})
        modMain.Main({"2026-12-15"})
        Dim Lines = Out.ToString().Split(Environment.NewLine)
        Assert.StartsWith("1" & vbTab & "1" & vbTab & "11111111" & vbTab & "C101" & vbTab & "Kim", Lines(0))
        Assert.StartsWith(vbTab & "J" & vbTab & "1" & vbTab & "H01", Lines(1))
        Assert.StartsWith(vbTab & "O" & vbTab & "1" & vbTab & "2026121500012", Lines(2))
        Assert.Equal("usage: sybeRix yyyyMMdd", Lines(3))
        Assert.Equal(1, Environment.ExitCode)
        Environment.ExitCode = 0
    End Sub

    <Fact>
    Public Sub hclDataSend_SkipsOtherBranches_OffDutyDoctors_OtherBohunCodes_AndVisitsWithoutOrders()
        ' Branch 5 is outside 1 to 4, branch 3 has no month table, branch 1's doctor stopped the
        ' day before.
        Exec("INSERT INTO sybetest.doctor VALUES ('5', '20200101', ''), ('3', '20200101', ''), ('1', '20200101', '20261214')")
        Visit("sybetestjr5", 501, "5", "10")
        Visit("sybetestjr1", 101, "1", "40")
        Visit("sybetestjr1", 102, "1", "10")
        Exec("DELETE FROM sybetestjr1.jc202612 WHERE jc_jrauto = 102")
        ' False here means no branch passed the checks, so no visit was read at all.
        Assert.False(Sample())

        ' On duty through Ymd, branch 1 is read, but neither of its visits is stored.
        Exec("UPDATE sybetest.doctor SET doctor_jungji = '20261215' WHERE doctor_saup = '1'")
        ' True now only says branch 1 was read: bohun code 40 keeps visit 101 out, and missing
        ' orders keep visit 102 out.
        Assert.True(Sample())
        Assert.Empty(Rows("hcslist"))
    End Sub

    ''' <summary>
    ''' Each row pairs a bohun code and visit type with the expected insCatCls and rdsCls. With
    ''' Weibgu at 0, each case expects medCls 02 and an empty medTotalDate.
    ''' </summary>
    <Theory>
    <InlineData("10", "04", "4", "0")>
    <InlineData("11", "05", "5", "0")>
    <InlineData("21", "04", "7", "0")>
    <InlineData("30", "05", "5", "1")>
    Public Sub hclDataSend_SetsInsCatClsAndRdsClsByBohunCodeAndVisitType(ByVal bohunGubun As String, ByVal Yuhyung As String,
                                                                        ByVal insCatCls As String, ByVal rdsCls As String)
        Exec("INSERT INTO sybetest.doctor VALUES ('1', '20200101', '')")
        Visit("sybetestjr1", 101, "1", bohunGubun, Yuhyung)
        Call Sample()
        Dim hlR = hlReadFromRs(Assert.Single(Rows("hcslist")))
        Assert.Equal(insCatCls & rdsCls & "|02|", hlR.insCatCls & hlR.rdsCls & "|" & hlR.medCls & "|" & hlR.medTotalDate)
    End Sub

    <Fact>
    Public Sub hclDataSend_CancelledVisit_LosesItsLinesAndFlagsItsHeader_AndStoresNothingWhenNeverStored()
        Exec("INSERT INTO sybetest.doctor VALUES ('1', '20200101', '')")
        Visit("sybetestjr1", 101, "1", "10")
        Call Sample()
        Visit("sybetestjr1", 102, "1", "10")
        Exec("UPDATE sybetestjr1.jr202612 SET jr_dc = '1'")

        Assert.True(Sample())
        Dim hlR = hlReadFromRs(Assert.Single(Rows("hcslist")))
        ' Visit 101 was stored before both were cancelled, so its header stays with Dc 1 and its
        ' lines are deleted, while the never-stored 102 adds nothing.
        Assert.Equal("101|1", hlR.jrAuto & "|" & hlR.Dc)
        Assert.Empty(Rows("hcsjinryolist"))
        Assert.Empty(Rows("hcsoutlist"))
    End Sub

    <Fact>
    Public Sub hclDataSend_VisitStoredAgain_KeepsItsHeaderAndReplacesItsLines()
        Exec("INSERT INTO sybetest.doctor VALUES ('1', '20200101', '')")
        Visit("sybetestjr1", 101, "1", "10")
        Call Sample()
        Dim Auto = hlReadFromRs(Assert.Single(Rows("hcslist"))).Auto
        ' Dropping order 2 and repricing order 1 shows that a resample replaces a stored visit's
        ' lines instead of adding to them, and the header keeps its Auto.
        Exec("DELETE FROM sybetestjr1.jc202612 WHERE jc_seq = 2; UPDATE sybetestjr1.jc202612 SET jc_danga = 12000")

        Call Sample()
        Assert.Equal(Auto, hlReadFromRs(Assert.Single(Rows("hcslist"))).Auto)
        Assert.Equal(12000, hjlReadFromRs(Assert.Single(Rows("hcsjinryolist"))).medcPrc)
        Assert.Empty(Rows("hcsoutlist"))
    End Sub

    <Fact>
    Public Sub hclDataSend_ReadsAHanbangBranchUnderMisDir()
        Exec("INSERT INTO sybetest.doctor VALUES ('2', '20200101', '')")
        ' The visit exists only in sybetestmis2, so a stored header shows that sampling looked
        ' under MisDir for branch 2.
        Visit("sybetestmis2", 201, "2", "30", "05")

        Assert.True(Sample())
        Dim hlR = hlReadFromRs(Assert.Single(Rows("hcslist")))
        Assert.Equal("201|2|22222222", hlR.jrAuto & "|" & hlR.Saup & "|" & hlR.insOrgMrk)
        Assert.Single(Rows("hcsjinryolist"))
        Assert.Single(Rows("hcsoutlist"))
    End Sub
End Class
