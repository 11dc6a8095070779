''' <summary>
''' Round-trip tests for the controller's record tables and backup files. Records are written, read
''' back and compared. Single fields are then addressed by table id, record and field number, and
''' their changes are checked to show up in the whole record. Two sessions opened side by side show
''' that a semaphore or lock taken by one blocks the other's writes until it is released.
''' Out-of-range records, wrong field kinds and unusable backup files must fail with code 4.
''' </summary>
Public Class TableTests
    ''' <summary>
    ''' Sizes every array up front (33-byte name, 10 Duser and Suser entries, 33 Descr entries) and
    ''' copies the ASCII name to the start of ToolName, leaving the rest zero. CopyTo throws if the
    ''' name is longer than 33 bytes.
    ''' </summary>
    Private Shared Function NewToolII(ByVal name As String) As Cndex.TOOL_TABLE_II
        Dim t As New Cndex.TOOL_TABLE_II
        t.ToolName = New Byte(32) {}
        Encoding.ASCII.GetBytes(name).CopyTo(t.ToolName, 0)
        t.Duser = New Double(9) {} : t.Suser = New Short(9) {} : t.Descr = New Short(32) {}
        Return t
    End Function

    <Fact>
    Public Sub J17_Tables()
        Dim c As Integer, n As Integer
        Dim s1 As Short = Open(), s2 As Short = Open()
        Dim tool As New Cndex.TOOL_TABLE With {.tcode = 105.5, .pocket = 7, .tstatus = &H13, .maxtime = 60, .tolfnr = 9}
        Check(Cn.SetToolTabRecord_C(s1, 5, tool, c, n), c, n)
        Dim toolBack As Cndex.TOOL_TABLE
        Check(Cn.GetToolTabRecord_C(s1, 5, toolBack, c, n), c, n)
        Assert.Equal(tool, toolBack)
        Dim axis As Cndex.AXIS_TABLE
        Check(Cn.GetAxisTabRecord_C(s1, 2, axis, c, n), c, n)
        Assert.Equal(New Short() {1, AscW("Y"c)}, New Short() {axis.ax_owner, axis.ax_name})
        axis.ax_orig = 12.5
        axis.orig10 = -3
        Check(Cn.SetAxisTabRecord_C(s1, 2, axis, c, n), c, n)
        Dim value As Double, shortValue As Short
        ' Field 18 of axis record 2 reads back the -3 just stored in orig10, so the whole-record
        ' write is visible field by field.
        Check(Cn.GetTabFieldDouble_C(s1, Cndex.AXIS_TABLE_ID, 2, 18, value, c, n), c, n)
        Assert.Equal(-3.0, value)
        Dim offset As New Cndex.OFFSET_TABLE With {.tdiameter = 8, .torient = 2}
        Check(Cn.SetOffsetTabRecord_C(s1, 3, offset, c, n), c, n)
        Dim offsetBack As Cndex.OFFSET_TABLE
        Check(Cn.GetOffsetTabRecord_C(s1, 3, offsetBack, c, n), c, n)
        Assert.Equal(offset, offsetBack)
        Dim user As New Cndex.USER_TABLE With {.user1 = 1, .user4 = 4}
        Check(Cn.SetUserTabRecord_C(s1, 4, user, c, n), c, n)
        Dim userBack As Cndex.USER_TABLE
        Check(Cn.GetUserTabRecord_C(s1, 4, userBack, c, n), c, n)
        Assert.Equal(user, userBack)
        ' Field 7 of tool record 5 returns maxtime (60), read as a double.
        Check(Cn.GetTabFieldDouble_C(s1, Cndex.TOOL_TABLE_ID, 5, 7, value, c, n), c, n)
        Assert.Equal(60.0, value)
        ' Writing 11 to field 2 changes pocket from 7 to 11 in the record read back next.
        Check(Cn.SetTabFieldShort_C(s1, Cndex.TOOL_TABLE_ID, 5, 2, 11, c, n), c, n)
        Check(Cn.GetToolTabRecord_C(s1, 5, toolBack, c, n), c, n)
        Assert.Equal(11S, toolBack.pocket)
        ' Session s1 raises the tool-table semaphore, and s2's query then reports 2.
        Check(Cn.SetTabSem_C(s1, Cndex.TOOL_TABLE_ID, 1, c, n), c, n)
        Check(Cn.TabSemInfo_C(s2, shortValue, c, n), c, n)
        Assert.Equal(2S, shortValue)
        ' While s1 holds the semaphore, s2's field write fails with 4, but s1's own write on the
        ' next line still succeeds.
        Check(Cn.SetTabFieldShort_C(s2, Cndex.TOOL_TABLE_ID, 5, 2, 12, c, n), c, n, 4)
        Check(Cn.SetTabFieldDouble_C(s1, Cndex.TOOL_TABLE_ID, 5, 1, 205.5, c, n), c, n)
        Check(Cn.SetTabSem_C(s1, Cndex.TOOL_TABLE_ID, 0, c, n), c, n)
        ' After s1 lowers the semaphore with 0, the same write from s2 goes through.
        Check(Cn.SetTabFieldShort_C(s2, Cndex.TOOL_TABLE_ID, 5, 2, 12, c, n), c, n)
        Dim match As Short
        ' Record 5, whose tstatus is &H13, is the expected hit when searching records 1 to 100.
        Check(Cn.TabSearchShort_C(s1, Cndex.TOOL_TABLE_ID, 5, 1, 100, &H3, &HF, match, c, n), c, n)
        Assert.Equal(5S, match)
        Check(Cn.TabSearchDouble_C(s1, Cndex.TOOL_TABLE_ID, 1, 1, 100, 205.5, match, c, n), c, n)
        Assert.Equal(5S, match)
        ' Narrowing the range end from 100 to 4 leaves out record 5, so the search reports -1 for
        ' no match.
        Check(Cn.TabSearchDouble_C(s1, Cndex.TOOL_TABLE_ID, 1, 1, 4, 205.5, match, c, n), c, n)
        Assert.Equal(-1S, match)
    End Sub

    <Fact>
    Public Sub J18_TablesII()
        Dim c As Integer, n As Integer
        Dim s1 As Short = Open(), s2 As Short = Open()
        Dim tool As Cndex.TOOL_TABLE_II = NewToolII("DRILL8")
        ' The last element of Duser and of Descr is set so that the array comparisons below cover
        ' the full length of each array.
        tool.Duser(9) = 9.5 : tool.Descr(32) = 77 : tool.MaxLife = 30
        Check(Cn.SetToolTabRecordII_C(s1, 6, tool, c, n), c, n)
        Dim toolBack As Cndex.TOOL_TABLE_II
        Check(Cn.GetToolTabRecordII_C(s1, 6, toolBack, c, n), c, n)
        Assert.Equal(tool.ToolName, toolBack.ToolName)
        Assert.Equal(tool.Duser, toolBack.Duser)
        Assert.Equal(tool.Descr, toolBack.Descr)
        ' After the tool call runs, the tool name query must return the DRILL8 name stored in
        ' record 6.
        Mdi(s1, 1, "T6 M6")
        Dim name As String = Nothing, progName As String = Nothing
        Check(Cn.GetToolNames_C(s1, 1, name, progName, c, n), c, n)
        Assert.Equal("DRILL8", name)
        Dim origin As New Cndex.ORIGIN_TABLE_II With {.AxisVal = New Double(63) {}, .Descr = New Short(32) {}}
        origin.AxisVal(0) = 100
        Check(Cn.SetOriginTabRecordII_C(s1, 2, origin, c, n), c, n)
        ' Origin record 2 holds 100 for X, so under G55 a move to X1 reads as position 101 with
        ' TotalOffset 100.
        Mdi(s1, 1, "G55 X1")
        Dim pos As Cndex.GETINTDATA = Position(s1, 1, "X"c, Cndex.INTPOS)
        Assert.Equal(New Double() {101, 100}, New Double() {pos.position, pos.TotalOffset})
        Dim offset As New Cndex.OFFSET_TABLE_II With {.LenVal = New Cndex.OFFSET_VAL_II(4) {}, .DiaVal = New Cndex.OFFSET_VAL_II(1) {}, .Duser = New Double(9) {}, .Suser = New Short(9) {}, .Descr = New Short(32) {}}
        offset.DiaVal(1).ActChangeVal = 0.25 : offset.Suser(9) = 3
        ' While s1 holds the lock on 3, s2's offset write fails with 4. After the unlock, the same
        ' write succeeds.
        Check(Cn.LockTableII_C(s1, 3, c, n), c, n)
        Check(Cn.SetOffsetTabRecordII_C(s2, 1, offset, c, n), c, n, 4)
        Check(Cn.UnLockTableII_C(s1, 3, c, n), c, n)
        Check(Cn.SetOffsetTabRecordII_C(s2, 1, offset, c, n), c, n)
        Dim offsetBack As Cndex.OFFSET_TABLE_II
        Check(Cn.GetOffsetTabRecordII_C(s2, 1, offsetBack, c, n), c, n)
        Assert.Equal(0.25, offsetBack.DiaVal(1).ActChangeVal)
        Assert.Equal(3S, offsetBack.Suser(9))
        Dim user As New Cndex.USER_TABLE_II With {.UserVal = New Double() {1, 2, 3, 4}}
        Check(Cn.SetUserTabRecordII_C(s1, 1, user, c, n), c, n)
        Dim userBack As Cndex.USER_TABLE_II
        Check(Cn.GetUserTabRecordII_C(s1, 1, userBack, c, n), c, n)
        Assert.Equal(user.UserVal, userBack.UserVal)
        Dim originBack As Cndex.ORIGIN_TABLE_II
        Check(Cn.GetOriginTabRecordII_C(s1, 2, originBack, c, n), c, n)
        Assert.Equal(100.0, originBack.AxisVal(0))
        ' After the reset with argument 1, X reads 1, so the 100 origin offset no longer applies.
        Check(Cn.ResetSingleTableII_C(s1, 1, c, n), c, n)
        Assert.Equal(1.0, Position(s1, 1, "X"c, Cndex.INTPOS).position)
    End Sub

    <Fact>
    Public Sub J19_Backup()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Dim file As String = Path.Combine(Directory.CreateTempSubdirectory().FullName, "memory.bak")
        ' Word 500 and user record 10 are given values before the save and changed afterwards, so
        ' each restore shows what it brings back.
        Check(Cn.WriteVarWord_C(s, Cndex.MW_CODE, 0, 500, 1, New Short() {11}, c, n), c, n)
        Check(Cn.SetUserTabRecord_C(s, 10, New Cndex.USER_TABLE With {.user1 = 1}, c, n), c, n)
        Check(Cn.SaveBackupMemory_C(s, file, c, n), c, n)
        Check(Cn.WriteVarWord_C(s, Cndex.MW_CODE, 0, 500, 1, New Short() {22}, c, n), c, n)
        Check(Cn.SetUserTabRecord_C(s, 10, New Cndex.USER_TABLE With {.user1 = 2}, c, n), c, n)
        ' Mode 1 brings word 500 back to 11 but leaves the user record at 2.
        Check(Cn.RestoreBackupMemory_C(s, file, 1, c, n), c, n)
        Dim words(0) As Short, user As Cndex.USER_TABLE
        Check(Cn.ReadVarWord_C(s, Cndex.MW_CODE, 0, 500, 1, words, c, n), c, n)
        Assert.Equal(11S, words(0))
        Check(Cn.GetUserTabRecord_C(s, 10, user, c, n), c, n)
        Assert.Equal(2.0, user.user1)
        ' Mode 2 brings the user record back to 1.
        Check(Cn.RestoreBackupMemory_C(s, file, 2, c, n), c, n)
        Check(Cn.GetUserTabRecord_C(s, 10, user, c, n), c, n)
        Assert.Equal(1.0, user.user1)
    End Sub

    <Fact>
    Public Sub RecordsFieldsAndBackupFilesOutOfRangeFailWith4()
        Dim c As Integer, n As Integer, tool As Cndex.TOOL_TABLE, toolII As Cndex.TOOL_TABLE_II, value As Short
        Dim s As Short = Open()
        ' Tool record 0 and record 101 are both rejected, for the plain record and for the II
        ' record.
        Check(Cn.GetToolTabRecord_C(s, 0, tool, c, n), c, n, 4)
        Check(Cn.GetToolTabRecord_C(s, 101, tool, c, n), c, n, 4)
        Check(Cn.GetToolTabRecordII_C(s, 101, toolII, c, n), c, n, 4)
        ' Field 1 is read as a double elsewhere, so reading it as a short fails with 4.
        Check(Cn.GetTabFieldShort_C(s, Cndex.TOOL_TABLE_ID, 1, 1, value, c, n), c, n, 4)
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        File.WriteAllText(Path.Combine(dir, "not-a-backup"), "hello")
        ' Both a file with foreign content and a path that does not exist fail with 4.
        Check(Cn.RestoreBackupMemory_C(s, Path.Combine(dir, "not-a-backup"), 7, c, n), c, n, 4)
        Check(Cn.RestoreBackupMemory_C(s, Path.Combine(dir, "missing"), 7, c, n), c, n, 4)
    End Sub
End Class
