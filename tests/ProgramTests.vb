''' <summary>
''' Covers part programs: the table that maps a logical name, extension and directory to a physical
''' file, selecting and running programs, DNC feeding, technology tables, hold, and single-block
''' runs. WriteProgram puts text straight into the folder the PROGRAM drive maps to, and the
''' controller then selects it by logical name or by drive path. WaitIdle polls Status until IDLE.
''' Line1 reads the first of the eight lines GetPartProgramLines_C returns, and BlockNumber reads
''' the main active block; the tests use these to follow where a program stands.
''' </summary>
Public Class ProgramTests
    ' writes a program's text through the PROGRAM drive's folder
    Private Shared Sub WriteProgram(ByVal s As Short, ByVal physical As String, ByVal text As String)
        Dim c As Integer, n As Integer, folder As String = Nothing
        Check(Cn.LogFSGetDrivePath_C(s, "PROGRAM", folder, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
        File.WriteAllText(Path.Combine(folder, physical), text)
    End Sub

    Private Shared Sub WaitIdle(ByVal s As Short, ByVal proc As Short)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Status(s, proc) <> Cndex.IDLE
            Assert.True(watch.ElapsedMilliseconds < 20000, "the run did not end")
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Line1(ByVal s As Short, ByVal proc As Short) As String
        Dim c As Integer, n As Integer, l(7) As String
        ' Only l(0) is used; the tests expect "(ROUGHING)" right after selection and the text of
        ' block 3 after Ese_C with 3.
        Check(Cn.GetPartProgramLines_C(s, proc, l(0), l(1), l(2), l(3), l(4), l(5), l(6), l(7), c, n), c, n)
        Return l(0)
    End Function

    Private Shared Function BlockNumber(ByVal s As Short, ByVal proc As Short) As Integer
        Dim c As Integer, n As Integer, blk As Cndex.GETBLKNUMDATA
        Check(Cn.GetBlkNum_C(s, proc, blk, c, n), c, n)
        Return blk.MainActBlk
    End Function

    ' a program of many X moves, long enough to watch it run
    Private Shared Function LongProgram(ByVal moves As Integer) As String
        ' LongProgram(3) gives "X1", "X2" and "X3" on separate lines, so a finished run leaves X
        ' equal to moves.
        Return String.Join(vbLf, Enumerable.Range(1, moves).Select(Function(i) "X" & i))
    End Function

    <Fact>
    Public Sub J11_PartProgramNames()
        Dim c As Integer, n As Integer, physical As String = Nothing, name As String = Nothing, ext As String = Nothing, dir As Short, deleted As Short
        Dim s As Short = Open()
        ' One logical name under two extensions maps to two physical files, and the lookups work
        ' in both directions.
        Check(Cn.PPInsertName_C(s, "J11A", "ISO", Cndex.PPDIR_USER, "J11A1", c, n), c, n)
        Check(Cn.PPInsertName_C(s, "J11A", "TXT", Cndex.PPDIR_USER, "J11A2", c, n), c, n)
        Check(Cn.PPGetPhysicalName_C(s, "J11A", "TXT", Cndex.PPDIR_USER, physical, c, n), c, n)
        Assert.Equal("J11A2", physical)
        Check(Cn.PPGetLogicalName_C(s, "J11A1", name, ext, c, n), c, n)
        Assert.Equal("J11A.ISO", name & "." & ext)
        Check(Cn.PPGetLogicalDir_C(s, "J11A", "ISO", dir, c, n), c, n)
        Assert.Equal(CShort(Cndex.PPDIR_USER), dir)
        Dim folder As String = Nothing
        Check(Cn.LogFSGetDrivePath_C(s, "USER", folder, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
        File.WriteAllText(Path.Combine(folder, "J11A1"), "X1")
        Check(Cn.SelectPartProgram_C(s, 2, "J11A.ISO", c, n), c, n)
        File.WriteAllText(Path.Combine(folder, "J11A1"), "X2")
        Check(Cn.PPUpdate_C(s, "J11A", "ISO", Cndex.PPDIR_USER, c, n), c, n)
        Assert.Equal("X2", Line1(s, 2))
        ' An empty extension removes both entries, so deleted is 2 and the later lookup fails with
        ' 4.
        Check(Cn.PPDeleteName_C(s, "J11A", "", Cndex.PPDIR_USER, deleted, c, n), c, n)
        Assert.Equal(2S, deleted)
        Check(Cn.PPGetLogicalDir_C(s, "J11A", "ISO", dir, c, n), c, n, 4)
    End Sub

    <Fact>
    Public Sub J12_PartProgramRun()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.PPInsertName_C(s, "J12", "ISO", Cndex.PPDIR_PROGRAM, "J12P", c, n), c, n)
        ' Blocks are numbered from 1: the comment, G1 Y0, the "START" marker, X1 to X50 as blocks
        ' 4 to 53, and then Y7 (DONE) as block 54.
        WriteProgram(s, "J12P", "(ROUGHING)" & vbLf & "G1 Y0" & vbLf & """START""" & vbLf & LongProgram(50) & vbLf & "Y7 (DONE)")
        Check(Cn.SelectPartProgram_C(s, 1, "J12", c, n), c, n)
        Dim level As Short, main As String = Nothing, subProgram As String = Nothing
        Check(Cn.GetActivePartProgram_C(s, 1, level, main, subProgram, c, n), c, n)
        Assert.Equal("J12.ISO", main)
        Assert.Equal("(ROUGHING)", Line1(s, 1))
        Check(Cn.Ese_C(s, 1, 3, c, n), c, n)
        Assert.Equal(3, BlockNumber(s, 1))
        Assert.Equal("""START""", Line1(s, 1))
        Check(Cn.SkipPProgBlock_C(s, 1, 3, 0, c, n), c, n)
        Check(Cn.SkipPProgBlock_C(s, 1, 1, 1, c, n), c, n)
        Assert.Equal("X2", Line1(s, 1))
        Check(Cn.Reset_C(s, 1, c, n), c, n)
        Check(Cn.SetProcessMode_C(s, 1, Cndex.AUTO, c, n), c, n)
        Check(Cn.Cycle_C(s, 1, 1, c, n), c, n)
        ' The status must still be CYCLE right after Cycle_C; the 50 moves make the run long
        ' enough to see that.
        Assert.Equal(CShort(Cndex.CYCLE), Status(s, 1))
        WaitIdle(s, 1)
        Assert.Equal(50.0, Position(s, 1, "X"c, Cndex.PROGPOS).position)
        Assert.Equal(7.0, Position(s, 1, "Y"c, Cndex.PROGPOS).position)
        Dim msg As String = Nothing
        Check(Cn.ReadPartProgramMsg_C(s, 1, msg, c, n), c, n)
        Assert.Equal("DONE", msg)
        Dim marker As Cndex.MARKER_INFO
        Check(Cn.GetMarkerInfo_C(s, 1, 0, marker, c, n), c, n)
        Assert.Equal(1S, marker.Number)
        Assert.Equal(3, marker.Linenum(0))
        Assert.Equal(51, marker.NumBlks(0))
        Assert.Equal("START", Encoding.ASCII.GetString(marker.MarkerName, 0, Cn.ByteArrayLen(marker.MarkerName, 40)))
        Assert.Equal("J12.ISO", Encoding.ASCII.GetString(marker.PPname, 0, Cn.ByteArrayLen(marker.PPname, 132)))
        Check(Cn.SelectPartProgramFromDrive_C(s, 1, "PROGRAM:\J12P", c, n), c, n)
        Check(Cn.GetActivePartProgram_C(s, 1, level, main, subProgram, c, n), c, n)
        Assert.Equal("PROGRAM:\J12P", main)
        WriteProgram(s, "J12BAD", "G1 X1" & vbLf & "G1 Q2 X3" & vbLf & "G1 W4")
        Dim errText As String = Nothing
        ' Checking the program that contains Q2 fails with 4 and hands back that block's text.
        Check(Cn.ManagePartProgram_C(s, 1, 0, "PROGRAM:\J12BAD", errText, c, n), c, n, 4)
        Assert.Equal("G1 Q2 X3", errText)
        Check(Cn.ManagePartProgram_C(s, 1, 1, "PROGRAM:\J12P", errText, c, n), c, n)
    End Sub

    <Fact>
    Public Sub J13_Dnc()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.DncInit_C(s, 2, "J13DNC", c, n), c, n)
        ' Data may arrive in several pieces; the program takes the name given to DncInit_C and
        ' runs only after DncEof_C.
        Check(Cn.DncData_C(s, 2, "G1 U1" & vbLf & "U2" & vbLf, c, n), c, n)
        Check(Cn.DncData_C(s, 2, "V3 (FROM DNC)" & vbLf, c, n), c, n)
        Check(Cn.DncEof_C(s, 2, c, n), c, n)
        Dim level As Short, main As String = Nothing, subProgram As String = Nothing, msg As String = Nothing
        Check(Cn.GetActivePartProgram_C(s, 2, level, main, subProgram, c, n), c, n)
        Assert.Equal("J13DNC", main)
        Check(Cn.SetProcessMode_C(s, 2, Cndex.AUTO, c, n), c, n)
        Check(Cn.SyncroCycle_C(s, 2, c, n), c, n)
        Assert.Equal(2.0, Position(s, 2, "U"c, Cndex.PROGPOS).position)
        Assert.Equal(3.0, Position(s, 2, "V"c, Cndex.PROGPOS).position)
        Check(Cn.ReadPartProgramMsg_C(s, 2, msg, c, n), c, n)
        Assert.Equal("FROM DNC", msg)
        ' DncStop_C ends the stream, so DncEof_C must then fail with 4.
        Check(Cn.DncInit_C(s, 2, "J13STOP", c, n), c, n)
        Check(Cn.DncData_C(s, 2, "U9", c, n), c, n)
        Check(Cn.DncStop_C(s, 2, c, n), c, n)
        Check(Cn.DncEof_C(s, 2, c, n), c, n, 4)
    End Sub

    <Fact>
    Public Sub J14_TechnologyTables()
        Dim c As Integer, n As Integer, sheets As Integer, lines As Integer, columns As Integer
        Dim s As Short = Open()
        ' With 1, LoadPTech_C writes the three values; with 0 it reads, and reading two from the
        ' second position gives 2.5 and 3.5.
        Check(Cn.LoadPTech_C(s, 1, "PROGRAM:\J14", 1, 2, 3, 1, 3, New Double() {1.5, 2.5, 3.5}, c, n), c, n)
        Check(Cn.GetPTechSizes_C(s, 1, sheets, lines, columns, c, n), c, n)
        Assert.Equal(New Integer() {2, 3, 3}, New Integer() {sheets, lines, columns})
        Dim back(1) As Double
        Check(Cn.LoadPTech_C(s, 1, "PROGRAM:\J14", 0, 2, 3, 2, 2, back, c, n), c, n)
        Assert.Equal(New Double() {2.5, 3.5}, back)
        ' Starting the read at 3 asks for two values from a line that holds three columns, so the
        ' call fails with 4.
        Check(Cn.LoadPTech_C(s, 1, "PROGRAM:\J14", 0, 2, 3, 3, 2, back, c, n), c, n, 4)
        ' A different table name fails with 4 and leaves no table loaded, so the sizes then read
        ' 0.
        Check(Cn.LoadPTech_C(s, 1, "PROGRAM:\OTHER", 0, 1, 1, 1, 0, back, c, n), c, n, 4)
        Check(Cn.GetPTechSizes_C(s, 1, sheets, lines, columns, c, n), c, n)
        Assert.Equal(New Integer() {0, 0, 0}, New Integer() {sheets, lines, columns})
    End Sub

    <Fact>
    Public Sub HoldFreezesARunAndResumes()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.DncInit_C(s, 1, "HOLD", c, n), c, n)
        Check(Cn.DncData_C(s, 1, LongProgram(50), c, n), c, n)
        Check(Cn.DncEof_C(s, 1, c, n), c, n)
        Check(Cn.SetProcessMode_C(s, 1, Cndex.AUTO, c, n), c, n)
        Check(Cn.Cycle_C(s, 1, 1, c, n), c, n)
        Check(Cn.Hold_C(s, 1, 1, c, n), c, n)
        Assert.Equal(CShort(Cndex.HOLDA), Status(s, 1))
        ' Under HOLDA the active block must not change over 100 ms; Hold_C with 0 resumes the run,
        ' which finishes at X 50.
        Dim held As Integer = BlockNumber(s, 1)
        Threading.Thread.Sleep(100)
        Assert.Equal(held, BlockNumber(s, 1))
        Check(Cn.Hold_C(s, 1, 0, c, n), c, n)
        WaitIdle(s, 1)
        Assert.Equal(50.0, Position(s, 1, "X"c, Cndex.PROGPOS).position)
    End Sub

    <Fact>
    Public Sub SemiRunsOneBlockPerCycle()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.DncInit_C(s, 2, "SEMI", c, n), c, n)
        Check(Cn.DncData_C(s, 2, "U5" & vbLf & "U6" & vbLf & "U7", c, n), c, n)
        Check(Cn.DncEof_C(s, 2, c, n), c, n)
        Check(Cn.SetProcessMode_C(s, 2, Cndex.SEMI, c, n), c, n)
        Check(Cn.Cycle_C(s, 2, 1, c, n), c, n)
        Assert.Equal(5.0, Position(s, 2, "U"c, Cndex.PROGPOS).position)
        Check(Cn.Cycle_C(s, 2, 1, c, n), c, n)
        Assert.Equal(6.0, Position(s, 2, "U"c, Cndex.PROGPOS).position)
        ' In SEMI each Cycle_C runs one block, U5 and then U6, and the block number is 3 after two
        ' cycles.
        Assert.Equal(3, BlockNumber(s, 2))
    End Sub

    <Fact>
    Public Sub NamesAndDncOutOfOrderFailWith4()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        ' Directory 4 is out of range, and a second entry for the same name, extension and
        ' directory is refused. DNC data and end-of-file on process 2 with no DncInit_C both fail
        ' with 4.
        Check(Cn.PPInsertName_C(s, "BADDIR", "ISO", 4, "BADDIR", c, n), c, n, 4)
        Check(Cn.PPInsertName_C(s, "TWICE", "ISO", Cndex.PPDIR_OEM, "TWICE1", c, n), c, n)
        Check(Cn.PPInsertName_C(s, "TWICE", "ISO", Cndex.PPDIR_OEM, "TWICE2", c, n), c, n, 4)
        Check(Cn.DncData_C(s, 2, "U1", c, n), c, n, 4)
        Check(Cn.DncEof_C(s, 2, c, n), c, n, 4)
    End Sub
End Class
