''' <summary>
''' Checks process control on processes 1 and 2: process selection, MDI blocks, overrides, jog,
''' homing and the status readouts. Blocks run through the Mdi helper, and results are read straight
''' back with Position and Status. Refused calls must fail with number 4.
''' </summary>
Public Class ProcessTests
    <Fact>
    Public Sub J8_ProcessControl()
        Dim c As Integer, n As Integer, proc As Short, stat As Cndex.PROCDATA
        Dim s As Short = Open()
        Check(Cn.SelectProcess_C(s, 2, c, n), c, n)
        Check(Cn.GetSelectedProcess_C(s, proc, c, n), c, n)
        Assert.Equal(2S, proc)
        ' After the MDI cycle the process must stay in MDI and IDLE, with X at 10 and Y at -5.
        Mdi(s, 1, "G1 X10 Y-5 F200 M3 S1000")
        Check(Cn.GetProcessStatus_C(s, 1, stat, c, n), c, n)
        Assert.Equal(CShort(Cndex.MDI), stat.Mode)
        Assert.Equal(CShort(Cndex.IDLE), stat.Status)
        Assert.Equal(10.0, Position(s, 1, "X"c, Cndex.PROGPOS).position)
        Assert.Equal(-5.0, Position(s, 1, "Y"c, Cndex.PROGPOS).position)
        Check(Cn.SyncroCycle_C(s, 1, c, n), c, n)
        Check(Cn.Reset_C(s, 1, c, n), c, n)
        Check(Cn.GetProcessStatus_C(s, 1, stat, c, n), c, n)
        Assert.Equal(CShort(Cndex.IDLE), stat.Status)
    End Sub

    <Fact>
    Public Sub J9_OverridesJogHoming()
        Dim c As Integer, n As Integer, info As New Cndex.GETINFO1DATA
        Dim s As Short = Open()
        Check(Cn.SetFeedRateOver_C(s, 1, 50, c, n), c, n)
        Check(Cn.SetSpeedRateOver_C(s, 1, 150, c, n), c, n)
        Check(Cn.SetFeedRapidOver_C(s, 1, 20, c, n), c, n)
        Check(Cn.SetFeedManOver_C(s, 1, 80, 0, c, n), c, n)
        Mdi(s, 1, "F400 S1000")
        Check(Cn.GetNcInfo1_C(s, 1, info, c, n), c, n)
        Assert.Equal(New Short() {50, 150, 20, 80}, New Short() {info.feed_ov, info.speed_ov, info.rap_feed_ov, info.man_feed_ov})
        Assert.Equal(400.0, info.progr_feed)
        ' Overrides are percentages: 400 programmed at 50 gives a real feed of 200, and a speed of
        ' 1000 at 150 gives 1500.
        Assert.Equal(200.0, info.real_feed)
        Assert.Equal(1500.0, info.real_speed)
        Mdi(s, 1, "X1 Y7")
        Check(Cn.SetProcessMode_C(s, 1, Cndex.INCJOG, c, n), c, n)
        Check(Cn.SelectProcAxis_C(s, 1, CByte(AscW("Y"c)), c, n), c, n)
        Check(Cn.SetVarJOG_C(s, 1, 2.5, c, n), c, n)
        ' From Y 7, one jog step of 2.5 must leave Y at 4.5.
        Check(Cn.SetManMovDirection_C(s, 1, 1, c, n), c, n)
        Check(Cn.Cycle_C(s, 1, 1, c, n), c, n)
        Assert.Equal(4.5, Position(s, 1, "Y"c, Cndex.PROGPOS).position)
        Dim jog As Double, rcm As Byte
        Check(Cn.GetVarJOG_C(s, 1, jog, c, n), c, n)
        Assert.Equal(2.5, jog)
        Check(Cn.SetVarRCM_C(s, 1, 1, c, n), c, n)
        Check(Cn.GetVarRCM_C(s, 1, rcm, c, n), c, n)
        Assert.Equal(1, CInt(rcm))
        ' SetVarUAS_C must fail with 6 while RCM is 1, and pass once RCM is 0.
        Check(Cn.SetVarUAS_C(s, 1, 1, c, n), c, n, 6)
        Check(Cn.SetVarRCM_C(s, 1, 0, c, n), c, n)
        Check(Cn.SetVarUAS_C(s, 1, 1, c, n), c, n)
        Check(Cn.AxesRef_C(s, 1, 2, "XY", c, n), c, n)
        Assert.Equal(0.0, Position(s, 1, "X"c, Cndex.PROGPOS).position)
        Assert.Equal(0.0, Position(s, 1, "Y"c, Cndex.PROGPOS).position)
    End Sub

    <Fact>
    Public Sub J10_NcStatus()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Mdi(s, 2, "G54 G1 U3 V-4 T5 M6 M8 S200 F100")
        Dim count As Short = 4
        Dim pos(3) As Cndex.GETINTDATA
        ' Axis 0 with a count of 4 asks for every axis; count comes back as 2, for U and then V of
        ' process 2.
        Check(Cn.GetAxesPosition_C(s, 2, 0, Cndex.INTPOS, count, pos, c, n), c, n)
        Assert.Equal(2S, count)
        Assert.Equal("UV", ChrW(pos(0).AxisName) & ChrW(pos(1).AxisName))
        Assert.Equal(New Double() {3, -4}, New Double() {pos(0).position, pos(1).position})
        Assert.Equal(-4.0, Position(s, 2, "V"c, Cndex.PROGPOS).position)
        Assert.Equal(-4.0, Position(s, 2, "V"c, Cndex.TRANSDPOS).position)
        Assert.Equal(0.0, Position(s, 2, "V"c, Cndex.ERRPOS).position)
        Dim g(15) As Short, m(15) As Short
        Check(Cn.GetGCode_C(s, 2, g, c, n), c, n)
        ' The 16-slot code arrays end at -1: G codes 54 and 1, and M codes 6 and 8.
        Assert.Equal(New Short() {54, 1, -1}, g.Take(3).ToArray())
        Check(Cn.GetMCode_C(s, 2, m, c, n), c, n)
        Assert.Equal(New Short() {6, 8, -1}, m.Take(3).ToArray())
        Dim tool As String = Nothing, progTool As String = Nothing
        Check(Cn.GetToolNames_C(s, 2, tool, progTool, c, n), c, n)
        Assert.Equal("5", tool)
        Assert.Equal("5", progTool)
        Dim info2 As New Cndex.GETINFO2DATA
        Check(Cn.GetNcInfo2_C(s, 2, info2, c, n), c, n)
        Assert.Equal(5.0, info2.ActTool)
        Assert.Equal(2S, info2.M_Status)
        Dim origins(3) As Cndex.AX_ORIG_NUM
        count = 4
        Check(Cn.GetAxOriginNum_C(s, 2, count, origins, c, n), c, n)
        Assert.Equal(2S, count)
        Assert.Equal(1, CInt(origins(1).OriginNumber))
    End Sub

    <Fact>
    Public Sub UnknownWordSetsErroUntilReset()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Mdi(s, 2, "G1 Q5")
        Assert.Equal(CShort(Cndex.ERRO), Status(s, 2))
        Check(Cn.Reset_C(s, 2, c, n), c, n)
        Assert.Equal(CShort(Cndex.IDLE), Status(s, 2))
    End Sub

    <Fact>
    Public Sub ModeOrProcessOutOfRangeFailsWith4()
        Dim c As Integer, n As Integer, stat As Cndex.PROCDATA
        Dim s As Short = Open()
        ' Mode 0, a mode past HOME and process 3 are all out of range.
        Check(Cn.SetProcessMode_C(s, 1, 0, c, n), c, n, 4)
        Check(Cn.SetProcessMode_C(s, 1, Cndex.HOME + 1, c, n), c, n, 4)
        Check(Cn.GetProcessStatus_C(s, 3, stat, c, n), c, n, 4)
        Check(Cn.SelectProcess_C(s, 3, c, n), c, n, 4)
    End Sub
End Class
