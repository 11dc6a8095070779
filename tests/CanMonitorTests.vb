''' <summary>
''' Exercises the controller's CAN and monitoring calls through the shared Cn object and the Check
''' helper, each test opening its own session with Open. Emergency reads one emergency record with
''' the same fixed arguments 1 and 5 that the CAN test passes to its NMT and SDO calls, and hands
''' back the node state and the record's length. Samples polls one monitoring variable until enough
''' values arrive or 20 seconds pass. Debug snapshots the monitor's counters, so J21 can compare
''' channel and variable counts before and after its changes. Calls expected to be refused are
''' checked for number 4 in the interface error class.
''' </summary>
Public Class CanMonitorTests
    ''' <summary>
    ''' The length is the only return value; J20 expects 8 when a record was waiting, and reads the
    ''' state output to see the effect of CANNMT_C.
    ''' </summary>
    Private Shared Function Emergency(ByVal s As Short, ByRef state As Short, ByRef data As Cndex.EMCY_TYPE) As Short
        Dim c As Integer, n As Integer, status, info, profile, actual, length As Short
        Check(Cn.CANGetEmergency_C(s, 1, 5, 100, 0, status, info, profile, state, actual, length, data, c, n), c, n)
        Return length
    End Function

    ' reads a variable's samples until there are at least count of them
    Private Shared Function Samples(ByVal s As Short, ByVal channel As Integer, ByVal variable As Short, ByVal count As Integer) As List(Of Double)
        ' data and times hold 100 entries each, matching the 100 passed as the most
        ' MonGetVariable_C may return; only the first read entries of a call are filled.
        Dim c As Integer, n As Integer, read As Short, data(99) As Double, times(99) As Long
        Dim all As New List(Of Double), watch As Stopwatch = Stopwatch.StartNew()
        While all.Count < count
            Assert.True(watch.ElapsedMilliseconds < 20000, "no samples came")
            Threading.Thread.Sleep(10)
            Check(Cn.MonGetVariable_C(s, channel, variable, 100, read, data, times, c, n), c, n)
            ' Take(read) keeps entries left over from an earlier call out of the list; a read of 0
            ' adds nothing, and the list may end with more than count values.
            all.AddRange(data.Take(read))
        End While
        Return all
    End Function

    Private Shared Function Debug(ByVal s As Short) As Cndex.MON_DEBUG_INFO
        Dim c As Integer, n As Integer, info As New Cndex.MON_DEBUG_INFO
        Check(Cn.MonGetDebugInfo_C(s, info, c, n), c, n)
        Return info
    End Function

    ''' <summary>
    ''' Brings CAN up and checks that NMT commands 1 and 2 set the node state to 5 and 4. It also
    ''' checks that each refused SDO read leaves one 8-byte emergency record.
    ''' </summary>
    <Fact>
    Public Sub J20_Can()
        Dim c As Integer, n As Integer, state As Short, data As Cndex.EMCY_TYPE
        Dim s As Short = Open()
        Check(Cn.CANInit_C(s, 1, 10, 0, 0, 0, 0, 0, c, n), c, n)
        Check(Cn.CANBoard_C(s, 1, 1, c, n), c, n)
        Check(Cn.CANConsoleCfg_C(s, 1, 5, 0, 0, 100, 0, c, n), c, n)
        Check(Cn.CANNMT_C(s, 1, 5, 1, 100, 0, c, n), c, n)
        Emergency(s, state, data)
        Assert.Equal(5S, state)
        Dim length As Short = 4
        Check(Cn.CANWriteSDO_C(s, 1, 5, &H2000, 1, 100, 0, New Byte() {1, 2, 3, 4}, length, c, n), c, n)
        Dim back(7) As Byte
        ' length goes in as the buffer size and comes back as the number of bytes read, so it is
        ' reset to 8 before every read; here it comes back as 4.
        length = 8
        Check(Cn.CANReadSDO_C(s, 1, 5, &H2000, 1, 100, 0, back, length, c, n), c, n)
        Assert.Equal(4S, length)
        Assert.Equal(New Byte() {1, 2, 3, 4}, back.Take(4).ToArray())
        Check(Cn.CANSync_C(s, 1, 100, 0, c, n), c, n)
        length = 8
        Check(Cn.CANReadSDO_C(s, 1, 5, &H2000, 2, 100, 0, back, length, c, n), c, n, 4)
        Assert.Equal(8S, Emergency(s, state, data))
        ' SpecErrField carries the index shifted one byte left plus the sub-index: &H2000 * 256 +
        ' 2 = &H200002.
        Assert.Equal(&H2000 * 256 + 2, data.SpecErrField)
        ' A second read straight after returns 0, so each record is handed out once.
        Assert.Equal(0S, Emergency(s, state, data))
        Check(Cn.CANNMT_C(s, 1, 5, 2, 100, 0, c, n), c, n)
        Emergency(s, state, data)
        Assert.Equal(4S, state)
        length = 8
        Check(Cn.CANReadSDO_C(s, 1, 5, &H2000, 1, 100, 0, back, length, c, n), c, n, 4)
        Assert.Equal(8S, Emergency(s, state, data))
    End Sub

    <Fact>
    Public Sub J21_Monitoring()
        Dim c As Integer, n As Integer, plain As Integer, synced As Integer, trigger As Integer
        Dim v1, axis, w1, w2, t1 As Short
        Dim s As Short = Open()
        ' Counters are compared against this snapshot, so the checks hold whatever other tests
        ' left in the monitor.
        Dim before As Cndex.MON_DEBUG_INFO = Debug(s)
        Check(Cn.WriteVarDouble_C(s, Cndex.GD_CODE, 0, 700, 3, New Double() {42.5, 7, 0}, c, n), c, n)
        Check(Cn.SetProcessMode_C(s, 1, Cndex.MDI, c, n), c, n)
        Check(Cn.SetMdiString_C(s, 1, "X5", c, n), c, n)
        Check(Cn.Cycle_C(s, 1, 1, c, n), c, n)
        Check(Cn.MonOpenChannel_C(s, False, plain, c, n), c, n)
        Check(Cn.MonAddVariable_C(s, plain, New Cndex.MON_VAR_DESCR With {.Code = Cndex.GD_CODE, .Address = 700, .SamplingPeriod = 10}, v1, c, n), c, n)
        Check(Cn.MonAddAxisVariable_C(s, plain, 1, Cndex.PROGPOS, 10, axis, c, n), c, n)
        Check(Cn.MonStartSampling_C(s, plain, c, n), c, n)
        Assert.All(Samples(s, plain, v1, 3), Sub(value) Assert.Equal(42.5, value))
        Assert.All(Samples(s, plain, axis, 3), Sub(value) Assert.Equal(5.0, value))
        Check(Cn.MonStopSampling_C(s, plain, c, n), c, n)
        Check(Cn.MonOpenChannel_C(s, True, synced, c, n), c, n)
        Check(Cn.MonAddVariable_C(s, synced, New Cndex.MON_VAR_DESCR With {.Code = Cndex.GD_CODE, .Address = 700, .SamplingPeriod = 10}, w1, c, n), c, n)
        Check(Cn.MonAddVariable_C(s, synced, New Cndex.MON_VAR_DESCR With {.Code = Cndex.GD_CODE, .Address = 701, .SamplingPeriod = 10}, w2, c, n), c, n)
        Check(Cn.MonStartSampling_C(s, synced, c, n), c, n)
        Dim read As Short, data(19) As Double, times(9) As Long, watch As Stopwatch = Stopwatch.StartNew()
        Do
            Assert.True(watch.ElapsedMilliseconds < 20000, "no samples came")
            Threading.Thread.Sleep(10)
            ' read counts samples, each holding one value per listed variable, so the loop waits
            ' for two full samples.
            Check(Cn.MonGetSynchronizedData_C(s, synced, 2, New Short() {w1, w2}, 10, read, data, times, c, n), c, n)
        Loop While read < 2
        ' Values come interleaved per sample, w1 then w2: 42.5 and 7 for the first sample, then
        ' 42.5 and 7 again for the second.
        Assert.Equal(New Double() {42.5, 7, 42.5, 7}, data.Take(4).ToArray())
        Assert.True(times(1) > times(0))
        Check(Cn.MonOpenChannel_C(s, False, trigger, c, n), c, n)
        Check(Cn.MonAddVariable_C(s, trigger, New Cndex.MON_VAR_DESCR With {.Code = Cndex.GD_CODE, .Address = 702, .SamplingPeriod = 10}, t1, c, n), c, n)
        ' Until the trigger on t1 fires, the channel yields nothing; the 60 ms wait spans several
        ' 10 ms periods to show that.
        Check(Cn.MonActivateTrigger_C(s, trigger, t1, 1, 10, 2, c, n), c, n)
        Check(Cn.MonStartSampling_C(s, trigger, c, n), c, n)
        Threading.Thread.Sleep(60)
        Check(Cn.MonGetVariable_C(s, trigger, t1, 10, read, data, times, c, n), c, n)
        Assert.Equal(0S, read)
        ' After 20 is written to address 702, the first three samples must be 0, 0 and 20, so
        ' values from before the write are kept ahead of the new one.
        Check(Cn.WriteVarDouble_C(s, Cndex.GD_CODE, 0, 702, 1, New Double() {20}, c, n), c, n)
        Assert.Equal(New Double() {0, 0, 20}, Samples(s, trigger, t1, 3).Take(3).ToArray())
        Dim during As Cndex.MON_DEBUG_INFO = Debug(s)
        ' Three channels were opened, four logic variables were added (v1, w1, w2, t1) and one
        ' axis variable; deleting the axis variable must undo only that last count.
        Assert.Equal(before.ChannelNum + 3, CInt(during.ChannelNum))
        Assert.Equal(before.LogicVarNum + 4, CInt(during.LogicVarNum))
        Assert.Equal(before.AxisVarNum + 1, CInt(during.AxisVarNum))
        Check(Cn.MonDeleteVariable_C(s, plain, axis, c, n), c, n)
        Assert.Equal(before.AxisVarNum, Debug(s).AxisVarNum)
        For Each channel As Integer In New Integer() {plain, synced, trigger}
            Check(Cn.MonCloseChannel_C(s, channel, c, n), c, n)
        Next
        Assert.Equal(before.ChannelNum, Debug(s).ChannelNum)
        Dim events(7) As Cndex.MONCUSTOMEVENTINFO, count As Short
        Check(Cn.GetAvailableCustomEvents_C(s, 8, count, events, c, n), c, n)
        Assert.Equal(3S, count)
        Assert.Equal(New String() {"CYCLE_START", "CYCLE_END", "TOOL_CHANGE"}, events.Take(3).Select(Function(e) e.Name).ToArray())
    End Sub

    ''' <summary>
    ''' A write on a line that was only initialised, with no CANBoard_C or CANNMT_C, must fail with
    ''' 4. A synchronized read on a channel opened with False must fail with 4 as well.
    ''' </summary>
    <Fact>
    Public Sub SdoBeforeStartOrSyncReadOnPlainChannelFailsWith4()
        Dim c As Integer, n As Integer, length As Short = 1, channel As Integer, variable As Short, read As Short
        Dim s As Short = Open()
        Check(Cn.CANInit_C(s, 2, 10, 0, 0, 0, 0, 0, c, n), c, n)
        Check(Cn.CANWriteSDO_C(s, 2, 5, &H2000, 1, 100, 0, New Byte() {1}, length, c, n), c, n, 4)
        Check(Cn.MonOpenChannel_C(s, False, channel, c, n), c, n)
        Check(Cn.MonAddVariable_C(s, channel, New Cndex.MON_VAR_DESCR With {.Code = Cndex.GD_CODE, .Address = 1, .SamplingPeriod = 10}, variable, c, n), c, n)
        Check(Cn.MonGetSynchronizedData_C(s, channel, 1, New Short() {variable}, 10, read, New Double(9) {}, New Long(9) {}, c, n), c, n, 4)
        Check(Cn.MonCloseChannel_C(s, channel, c, n), c, n)
    End Sub
End Class
