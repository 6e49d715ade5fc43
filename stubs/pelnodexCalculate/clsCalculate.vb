' Stand-in for the maker's pelnodexCalculate.dll. sybeRix loads it by file name through
' DllReflection and calls clsCalculate late-bound.

Public Class clsCalculate
    ''' <summary>
    ''' A visit from a row of a month visit table, text trimmed; Jumin comes from the decrypted
    ''' alias jrjumin.
    ''' </summary>
    Public Function jrReadFromDr(ByVal dR As DataRow) As clsCalculateStructure.jrRecord
        jrReadFromDr = New clsCalculateStructure.jrRecord
        With jrReadFromDr
            .Auto = dR("jr_auto")
            .Saup = Trim(dR("jr_saup") & "")
            .Chart = Trim(dR("jr_chart") & "")
            .Ymd = Trim(dR("jr_ymd") & "")
            .Time = Trim(dR("jr_time") & "")
            .Yuhyung = Trim(dR("jr_yuhyung") & "")
            .bohunGubun = Trim(dR("jr_bohungubun") & "")
            .DC = Trim(dR("jr_dc") & "")
            .Suname = Trim(dR("jr_suname") & "")
            .Jumin = Trim(dR("jrjumin") & "")
            .skKwamok = Trim(dR("jr_skkwamok") & "")
            .skCode = Trim(dR("jr_skcode") & "")
            .Weibgu = Trim(dR("jr_weibgu") & "")
        End With
    End Function

    ''' <summary>
    ''' From the visit's order rows (table jc plus its month, in the branch database under MisDir
    ''' for Hanbang, else JinryoDir), hlLine gets the tab-separated header: disease code,
    ''' department, visit date and the largest Chongto as total days. hjLine gets one line per
    ''' order row: jc_seq, ysCode, yCode, ysMyung, hCode, mCode, Gasan, Ilto, Haesu, Chongto,
    ''' hToyak, Danga, Kumak, outMed, Chamgo and Gyobu, lines joined by vbCrLf. Both stay empty for
    ''' a visit with no order rows.
    ''' </summary>
    Public Sub jrCalculate(ByVal jrR As clsCalculateStructure.jrRecord, ByVal Hanbang As Boolean,
                           ByRef hlLine As String, ByRef hjLine As String)
        Dim dbName As String = If(Hanbang, WSREC.MisDir, WSREC.JinryoDir) & jrR.Saup
        Dim cmd As New MySqlCommand(" SELECT * FROM `" & dbName & "`.jc" & Left(jrR.Ymd, 6) & " WHERE jc_jrauto = @auto ORDER BY jc_seq ", myCon)
        cmd.Parameters.AddWithValue("@auto", jrR.Auto)
        Dim dT As New DataTable
        Call New MySqlDataAdapter(cmd).Fill(dT)

        Dim Lines As New List(Of String)
        Dim Chongto As Long = 0
        For Each dR As DataRow In dT.Rows
            Dim Ilto As Double = dR("jc_htoyak") * dR("jc_haesu")
            If dR("jc_chongto") > Chongto Then Chongto = dR("jc_chongto")
            Lines.Add(String.Join(vbTab, dR("jc_seq"), dR("jc_yscode"), dR("jc_ycode"), dR("jc_ysmyung"), dR("jc_hcode"), dR("jc_mcode"),
                                  dR("jc_gasan"), Ilto, dR("jc_haesu"), dR("jc_chongto"), dR("jc_htoyak"), dR("jc_danga"),
                                  dR("jc_danga") * Ilto * dR("jc_chongto"), dR("jc_outmed"), dR("jc_chamgo"), dR("jc_gyobu")))
        Next

        hlLine = ""
        hjLine = String.Join(vbCrLf, Lines)
        If Lines.Count > 0 Then hlLine = String.Join(vbTab, jrR.skCode, jrR.skKwamok, jrR.Ymd, Chongto)
    End Sub
End Class
