' Stand-in for the maker's common libraries pelnodexModCommon, pelnodexCalculateStructure and
' pelnodexVarSetup: only the members that sybeRix calls, doing their work against MariaDB.

Namespace pelnodexModCommon
    Public Module modCommon
        Public myCon As MySqlConnection
        Public WSREC As wsRecord
        Public WKSREC(4) As wksRecord

        Public Structure wsRecord
            Dim DBDir As String
            Dim MisDir As String
            Dim JinryoDir As String
        End Structure

        Public Structure wksRecord
            Dim Yoyangno As String
            Dim kSetup11 As String
        End Structure

        ''' <summary>
        ''' Reads sybeRix.xml beside the program into WSREC and WKSREC, opens myCon and keeps the
        ''' jr_jumin key in the session variable @jrkey for Decryptsql.
        ''' </summary>
        Public Sub SetupRead()
            Dim xS = XElement.Load(Path.Combine(AppContext.BaseDirectory, "sybeRix.xml"))
            WSREC.DBDir = xS.@DBDir
            WSREC.MisDir = xS.@MisDir
            WSREC.JinryoDir = xS.@JinryoDir
            For Each xK In xS.<saup>
                WKSREC(xK.@no).Yoyangno = xK.@Yoyangno
                WKSREC(xK.@no).kSetup11 = xK.@kSetup11
            Next

            myCon = New MySqlConnection(xS.@connection)
            myCon.Open()
            Dim cmd As New MySqlCommand("SET @jrkey = @key", myCon)
            cmd.Parameters.AddWithValue("@key", xS.@key)
            cmd.ExecuteNonQuery()
        End Sub

        Public Function My_SELECT(ByVal con As MySqlConnection, ByVal SQL As String, ByVal dbName As String) As DataTable
            con.ChangeDatabase(dbName)
            My_SELECT = New DataTable
            Call New MySqlDataAdapter(SQL, con).Fill(My_SELECT)
        End Function

        Public Sub My_EXECUTE(ByVal con As MySqlConnection, ByVal SQL As String, ByVal dbName As String)
            con.ChangeDatabase(dbName)
            Call New MySqlCommand(SQL, con).ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' True when table tblName2 exists in database dbName.
        ''' </summary>
        Public Function TableExist(ByVal con As MySqlConnection, ByVal tblName As String, ByVal dbName As String, ByVal tblName2 As String) As Boolean
            Dim cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = @db AND table_name = @tbl", con)
            cmd.Parameters.AddWithValue("@db", dbName)
            cmd.Parameters.AddWithValue("@tbl", tblName2)
            Return cmd.ExecuteScalar() > 0
        End Function

        ''' <summary>
        ''' Creates each missing table of tblNames in dbName from its schema, the file of its name
        ''' with .sql beside the program.
        ''' </summary>
        Public Sub TableCreate(ByVal con As MySqlConnection, ByVal tblName As String, ByVal dbName As String, ByVal tblNames() As String)
            For Each tbl In tblNames
                If Not TableExist(con, tblName, dbName, tbl) Then
                    Call My_EXECUTE(con, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, tbl & ".sql")), dbName)
                End If
            Next
        End Sub

        Public Function Decryptsql(ByVal column As String, ByVal asName As String) As String
            Return " CAST(AES_DECRYPT(" & column & ", @jrkey) AS CHAR) AS " & asName & " "
        End Function

        ''' <summary>
        ''' Loads dllName from the program's folder and returns a new instance of its class
        ''' className.
        ''' </summary>
        Public Function DllReflection(ByVal dllName As String, ByVal className As String) As Object
            Dim asm = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, dllName))
            Return Activator.CreateInstance(asm.GetTypes().First(Function(t) t.Name = className))
        End Function
    End Module
End Namespace

Namespace pelnodexCalculateStructure
    Public Class clsCalculateStructure
        Public Structure jrRecord
            Dim Auto As Double
            Dim Saup As String
            Dim Chart As String
            Dim Ymd As String
            Dim Time As String
            Dim Yuhyung As String
            Dim bohunGubun As String
            Dim DC As String
            Dim Suname As String
            Dim Jumin As String
            Dim skKwamok As String
            Dim skCode As String
            Dim Weibgu As String
        End Structure
    End Class
End Namespace

Namespace pelnodexVarSetup
    Public Class clsVarSetup
        Public Class userRecord
        End Class
    End Class
End Namespace
