''' <summary>
''' Covers boot control and the controller's messages: the current emergency, error, anomaly,
''' warning and log messages, and their counted history across boots. Reboot sets a boot mode and
''' then reboots. It moves the controller between emergency and run mode and, in J16, starts a new
''' boot for the history counts. Each message test provokes a condition on purpose, such as an
''' unknown word like Q9, a memory read past its end or a hold outside a cycle, and then reads back
''' what was recorded. Text cuts a fixed byte field to the length ByteArrayLen gives and decodes it
''' as ASCII.
''' </summary>
Public Class MessageTests
    ''' <summary>
    ''' The mode must be set before BootReboot_C, which starts the controller in that mode.
    ''' </summary>
    Private Shared Sub Reboot(ByVal s As Short, ByVal mode As Short)
        Dim c As Integer, n As Integer
        Check(Cn.BootMode_C(s, mode, c, n), c, n)
        Check(Cn.BootReboot_C(s, c, n), c, n)
    End Sub

    Private Shared Function Text(ByVal bytes As Byte()) As String
        Return Encoding.ASCII.GetString(bytes, 0, Cn.ByteArrayLen(bytes, bytes.Length))
    End Function

    <Fact>
    Public Sub J4_Boot()
        Dim c As Integer, n As Integer, phase As Short, ackGo As Short, endSession As Short, dosStatus As Integer
        Dim s As Short = Open()
        ' In emergency mode BootStatus_C must report the mode as the phase with both flags 0.
        ' Process 1 must be in EMERG, and MDI must be refused with 4.
        Reboot(s, Cndex.BOOT_EMERGENCY_MODE)
        Check(Cn.BootStatus_C(s, phase, ackGo, endSession, c, n), c, n)
        Assert.Equal(New Short() {Cndex.BOOT_EMERGENCY_MODE, 0, 0}, New Short() {phase, ackGo, endSession})
        Assert.Equal(CShort(Cndex.EMERG), Status(s, 1))
        Check(Cn.SetProcessMode_C(s, 1, Cndex.MDI, c, n), c, n, 4)
        Dim emerg As Cndex.MSG_EMERGENCY
        Check(Cn.ReadCurrentEmergMsg_C(s, 2, emerg, c, n), c, n)
        Assert.Equal(2S, emerg.Process)
        Assert.Equal(Cndex.EMERG, CInt(emerg.Proc_Err))
        Check(Cn.ReadHistoryEmergMsg_C(s, 1, 2, emerg, c, n), c, n)
        Assert.Equal(New Integer() {1, 2001}, New Integer() {emerg.Process, emerg.Code_Err})
        Reboot(s, Cndex.BOOT_RUN_MODE)
        Check(Cn.BootPhaseEnquiry_C(s, phase, c, n), c, n)
        Assert.Equal(CShort(Cndex.BOOT_RUN_MODE), phase)
        Assert.Equal(CShort(Cndex.IDLE), Status(s, 1))
        Check(Cn.SetProcessMode_C(s, 1, Cndex.MDI, c, n), c, n)
        Check(Cn.BootAckGo_C(s, c, n), c, n)
        Check(Cn.BootStatus_C(s, phase, ackGo, endSession, c, n), c, n)
        Assert.Equal(1S, ackGo)
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        Check(Cn.LogFSAddDrive_C(s, "J4", dir, 0, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
        ' DOS commands run between BootEnterServer_C and BootLeaveServer_C. The call succeeds even
        ' when the command fails, and only BootDOSStatus_C shows the outcome: 0 for MD here, and
        ' non-zero for RD of a folder that does not exist.
        Check(Cn.BootEnterServer_C(s, c, n), c, n)
        Check(Cn.BootDOSCmd_C(s, "MD J4:\made", c, n), c, n)
        Check(Cn.BootDOSStatus_C(s, dosStatus, c, n), c, n)
        Assert.Equal(0, dosStatus)
        Assert.True(Directory.Exists(Path.Combine(dir, "made")))
        Check(Cn.BootDOSCmd_C(s, "RD J4:\missing", c, n), c, n)
        Check(Cn.BootDOSStatus_C(s, dosStatus, c, n), c, n)
        Assert.NotEqual(0, dosStatus)
        Check(Cn.BootLeaveServer_C(s, c, n), c, n)
        ' After BootShutDown_C, endSession is 1 and Reset_C is refused with 4 until another reboot
        ' into run mode.
        Check(Cn.BootShutDown_C(s, c, n), c, n)
        Check(Cn.BootStatus_C(s, phase, ackGo, endSession, c, n), c, n)
        Assert.Equal(1S, endSession)
        Check(Cn.Reset_C(s, 1, c, n), c, n, 4)
        Reboot(s, Cndex.BOOT_RUN_MODE)
        Check(Cn.Reset_C(s, 1, c, n), c, n)
    End Sub

    <Fact>
    Public Sub J15_CurrentMessages()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.DncInit_C(s, 2, "J15DNC", c, n), c, n)
        Check(Cn.DncData_C(s, 2, "U1" & vbLf & "G1 Q9" & vbLf & "U2", c, n), c, n)
        Check(Cn.DncEof_C(s, 2, c, n), c, n)
        Check(Cn.SetProcessMode_C(s, 2, Cndex.AUTO, c, n), c, n)
        Check(Cn.SyncroCycle_C(s, 2, c, n), c, n)
        Dim l1 As String = Nothing, l2 As String = Nothing, l3 As String = Nothing, l4 As String = Nothing
        ' ReadErrMsg_C gives four texts: the message, the failing block, the program name and the
        ' code, here 1001 as text.
        Check(Cn.ReadErrMsg_C(s, 2, l1, l2, l3, l4, c, n), c, n)
        Assert.Equal(New String() {"unknown word Q9", "G1 Q9", "J15DNC", "1001"}, New String() {l1, l2, l3, l4})
        Dim err As Cndex.MSG_ERROR
        Check(Cn.ReadCurrentErrorMsg_C(s, 2, err, c, n), c, n)
        Assert.Equal(1001, err.Code_Err)
        Assert.Equal("unknown word Q9", Text(err.FormatTxt))
        Check(Cn.Reset_C(s, 2, c, n), c, n)
        Dim buffer(1) As Byte, length As Short, numLog As Short, anomaly As Short
        ' Reading 2 bytes at offset 4095 of memory 3 fails with 4 and records an anomaly whose
        ' line and offset are both 4095.
        Check(Cn.GRead_C(s, 3, 4095, 2, buffer, length, c, n), c, n, 4)
        Check(Cn.CheckLogMsg_C(s, numLog, anomaly, c, n), c, n)
        Assert.Equal(1S, anomaly)
        Dim current As Cndex.MSG_ANOMALY
        Check(Cn.ReadCurrentAnomalyMsg_C(s, current, c, n), c, n)
        Assert.Equal(4095, current.Linea)
        Check(Cn.ReadHistoryAnomalyMsg_C(s, 1, 1, current, c, n), c, n)
        Assert.Equal("memory 3 accessed past its end at offset 4095", Text(current.FormatTxt))
        Dim env, task, level, modul, code, active, seg As Short, offset As Integer
        Check(Cn.ReadAnomalyMsg_C(s, env, task, level, modul, code, active, seg, offset, c, n), c, n)
        Assert.Equal(New Integer() {3, 4095}, New Integer() {seg, offset})
        ' A hold outside a cycle gives a warning, so the call itself succeeds.
        Check(Cn.Hold_C(s, 1, 1, c, n), c, n)
        Dim warning As String = Nothing, logText As String = Nothing, color As Short, anomalyColor As Short
        Check(Cn.ReadWarningMsg_C(s, warning, c, n), c, n)
        Assert.Equal("hold on process 1 not in cycle", warning)
        Check(Cn.CheckLogMsg_C(s, numLog, anomaly, c, n), c, n)
        Assert.Equal(0S, anomaly)
        ' numLog - 1 is the newest log entry, the warning, and numLog - 2 is the anomaly before
        ' it; the two must have different colours.
        Check(Cn.ReadLogMsg_C(s, CShort(numLog - 1), color, logText, c, n), c, n)
        Assert.Equal(warning, logText)
        Check(Cn.ReadLogMsg_C(s, CShort(numLog - 2), anomalyColor, logText, c, n), c, n)
        Assert.StartsWith("memory 3", logText)
        Assert.NotEqual(color, anomalyColor)
    End Sub

    <Fact>
    Public Sub J16_MessageHistory()
        Dim c As Integer, n As Integer, bootBefore As Integer, boot As Integer
        Dim s As Short = Open()
        Dim thisBoot(3) As Integer, allBoots(3) As Integer, thisBefore(3) As Integer, allBefore(3) As Integer
        Mdi(s, 2, "G1 Q1")
        Check(Cn.CheckHistory_C(s, thisBefore, allBefore, bootBefore, c, n), c, n)
        Reboot(s, Cndex.BOOT_RUN_MODE)
        Mdi(s, 2, "G1 Q2")
        Check(Cn.CheckHistory_C(s, thisBoot, allBoots, boot, c, n), c, n)
        Assert.Equal(bootBefore + 1, boot)
        ' Only the Q2 error falls in this boot, counted in slots 1 and 2; the all-boots counts in
        ' the same slots grow by one from before.
        Assert.Equal(New Integer() {0, 1, 1, 0}, thisBoot)
        Assert.Equal(allBefore(1) + 1, allBoots(1))
        Assert.Equal(allBefore(2) + 1, allBoots(2))
        Dim err As Cndex.MSG_ERROR
        ' With 1, the index counts back from the newest message: 1 for Q2, and 2 for Q1 from
        ' before the reboot. With 0 it counts from the oldest, so allBoots(1) reaches Q2, and
        ' allBoots(1) + 1 is refused with 4.
        Check(Cn.ReadHistoryErrorMsg_C(s, 1, 1, err, c, n), c, n)
        Assert.Equal("unknown word Q2", Text(err.FormatTxt))
        Assert.Equal(boot, err.BootID)
        Check(Cn.ReadHistoryErrorMsg_C(s, 1, 2, err, c, n), c, n)
        Assert.Equal("unknown word Q1", Text(err.FormatTxt))
        Check(Cn.ReadHistoryErrorMsg_C(s, 0, allBoots(1), err, c, n), c, n)
        Assert.Equal("unknown word Q2", Text(err.FormatTxt))
        Dim logRecord As Cndex.MSG_LOGS
        Check(Cn.ReadHistoryLogMsg_C(s, 0, 1, 1, logRecord, c, n), c, n)
        Assert.Equal("unknown word Q2", Text(logRecord.FormatTxt))
        ' ResetHistory_C with 2 must zero slot 1 of the all-boots counts and leave slot 2 one
        ' above its first value.
        Check(Cn.ResetHistory_C(s, 2, c, n), c, n)
        Check(Cn.CheckHistory_C(s, thisBoot, allBoots, boot, c, n), c, n)
        Assert.Equal(0, allBoots(1))
        Assert.Equal(allBefore(2) + 1, allBoots(2))
        Check(Cn.Reset_C(s, 2, c, n), c, n)
    End Sub

    <Fact>
    Public Sub BootAndHistoryOutOfRangeFailWith4()
        Dim c As Integer, n As Integer, thisBoot(3) As Integer, allBoots(3) As Integer, boot As Integer
        Dim s As Short = Open()
        ' A DOS command issued outside BootEnterServer_C must fail with 4, and so must boot mode
        ' 3.
        Check(Cn.BootDOSCmd_C(s, "MD PROGRAM:\x", c, n), c, n, 4)
        Check(Cn.BootMode_C(s, 3, c, n), c, n, 4)
        Check(Cn.CheckHistory_C(s, thisBoot, allBoots, boot, c, n), c, n)
        Dim err As Cndex.MSG_ERROR
        Check(Cn.ReadHistoryErrorMsg_C(s, 0, allBoots(1) + 1, err, c, n), c, n, 4)
    End Sub
End Class
