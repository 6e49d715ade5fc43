''' <summary>
''' Checks that the single argument is eight digits, opens the shared connection with SetupRead,
''' makes sure the claim tables exist, samples the day's visits into them and then prints what is
''' stored. Each hcslist header for that date, in hl_auto order, is printed with its hcsjinryolist
''' lines marked J and its hcsoutlist lines marked O, both found through the header's Auto.
''' claimRows and the sampling both use myCon and WSREC, so SetupRead must run first.
''' </summary>
Module modMain
    ''' <summary>
    ''' sybeRix yyyyMMdd: reads the settings, creates the claim tables, samples that day and lists
    ''' the claims stored for it, each header followed by its treatment (J) and outside (O) lines.
    ''' </summary>
    Sub Main(ByVal args() As String)
        ' Like with eight # signs checks only the shape: 2026-12-15 is rejected, while an
        ' impossible date such as 20261399 passes.
        If args.Length <> 1 OrElse Not args(0) Like "########" Then
            Console.WriteLine("usage: sybeRix yyyyMMdd")
            Environment.ExitCode = 1
            Return
        End If
        Dim Ymd As String = args(0)

        Call SetupRead()
        Call baseTableCreate()
        ' A False result only prints a notice, and the listing still runs, so headers stored
        ' earlier for that date are printed.
        If Not hclDataSend(Ymd) Then Console.WriteLine("no veterans' visits on " & Ymd)

        For Each hR As DataRow In claimRows(" SELECT * FROM hcslist WHERE hl_medfromdate = @key ORDER BY hl_auto ", Ymd)
            Dim hlR = hlReadFromRs(hR)
            Console.WriteLine(String.Join(vbTab, hlR.Auto, hlR.Saup, hlR.insOrgMrk, hlR.acpNo, hlR.ptName, hlR.ptSsNo, hlR.insCatCls, hlR.rdsCls,
                                          hlR.deptCd, hlR.medCls, hlR.disCd, hlR.medTime, hlR.medTotalDate, hlR.medTotalDays, hlR.Dc))
            For Each jR As DataRow In claimRows(" SELECT * FROM hcsjinryolist WHERE hjl_hlauto = @key ORDER BY hjl_medno ", hlR.Auto)
                Dim hjlR = hjlReadFromRs(jR)
                Console.WriteLine(String.Join(vbTab, "", "J", hjlR.medNo, hjlR.itmCd, hjlR.sitmCd, hjlR.addCls, hjlR.medcCd, hjlR.medcName,
                                              hjlR.ddMqtyFreq, hjlR.ddExecFreq, hjlR.mdcnExecFreq, hjlR.medcPrc, hjlR.ssmbDtl))
            Next
            For Each xR As DataRow In claimRows(" SELECT * FROM hcsoutlist WHERE hol_hlauto = @key ORDER BY hol_medno ", hlR.Auto)
                Dim holR = holReadFromRs(xR)
                Console.WriteLine(String.Join(vbTab, "", "O", holR.medNo, holR.docNo, holR.medcCd, holR.medcName,
                                              holR.ddMqtyFreq, holR.ddExecFreq, holR.mdcnExecFreq, holR.medcPrc))
            Next
        Next
    End Sub

    Private Function claimRows(ByVal SQL As String, ByVal Key As Object) As DataRowCollection
        ' My_SELECT and My_EXECUTE leave myCon on whatever database they were given, so each query
        ' first switches back to the claim database.
        myCon.ChangeDatabase(WSREC.DBDir)
        Dim cmd As New MySqlCommand(SQL, myCon)
        cmd.Parameters.AddWithValue("@key", Key)
        Dim dT As New DataTable
        Call New MySqlDataAdapter(cmd).Fill(dT)
        Return dT.Rows
    End Function
End Module
