''' <summary>
''' Tests for session handling and controller identity queries. Each test opens its own session
''' through Open and hands every call's two trailing out arguments to Check. When Check gets a
''' trailing number, that number is the result code the call is expected to fail with, as the test
''' names state.
''' </summary>
Public Class SessionTests
    <Fact>
    Public Sub J1_Sessions()
        Dim c As Integer, n As Integer
        Dim s1 As Short = Open()
        Dim s2 As Short = Open()
        Assert.NotEqual(s1, s2)
        ' Closing s1 and then querying s2 shows that closing one session leaves the other usable.
        Check(Cn.CloseSession_C(s1, c, n), c, n)
        Dim proc As Byte
        Check(Cn.GetProcessConfNum_C(s2, proc, c, n), c, n)
        Check(Cn.CloseSession_C(s2, c, n), c, n)
    End Sub

    <Fact>
    Public Sub J2_Identity()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Dim code As String = Nothing, version As String = Nothing, version2 As String = Nothing
        Check(Cn.GetCodeNumber_C(s, code, version, c, n), c, n)
        Assert.False(String.IsNullOrEmpty(code))
        Dim options(15) As Byte, levels(15) As Byte
        Check(Cn.GetOptions_C(s, options, levels, version2, c, n), c, n)
        Assert.Equal(version, version2)
        Dim key(15) As Byte, level(0) As Byte, release(15) As Byte
        Check(Cn.GetHWKey_C(s, key, level, release, c, n), c, n)
        Assert.Equal(CByte(Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C), level(0))
        Dim procs As Byte
        Check(Cn.GetProcessConfNum_C(s, procs, c, n), c, n)
        Assert.Equal(2, CInt(procs))
        Dim count As Short = 8
        Dim owners(7) As Short, names(7) As Byte, types(7) As Short, ifaces(7) As Short
        ' Asking for up to 8 axes from index 0 shrinks count to 5, with names "XYZUV" and owners
        ' 1,1,1,2,2.
        Check(Cn.GetAxesInfo3_C(s, 0, count, owners, names, types, ifaces, c, n), c, n)
        Assert.Equal(5S, count)
        Assert.Equal("XYZUV", Encoding.ASCII.GetString(names, 0, 5))
        Assert.Equal(New Short() {1, 1, 1, 2, 2}, owners.Take(5).ToArray())
        count = 1
        ' Start index 4 with count 1 returns only the fifth axis, U, so the start index is
        ' zero-based.
        Check(Cn.GetAxesInfo3_C(s, 4, count, owners, names, types, ifaces, c, n), c, n)
        Assert.Equal(AscW("U"c), CInt(names(0)))
        Assert.Equal(2S, owners(0))
    End Sub

    <Fact>
    Public Sub J3_Clock()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Dim y, mo, d, h, mi, se As Short
        ' Seconds are only range-checked (0..5) because the clock keeps running between the set
        ' and the get.
        Check(Cn.SetDateTime_C(s, 2031, 2, 28, 23, 59, 0, c, n), c, n)
        Check(Cn.GetDateTime_C(s, y, mo, d, h, mi, se, c, n), c, n)
        Assert.Equal(New Short() {2031, 2, 28, 23, 59}, New Short() {y, mo, d, h, mi})
        Assert.InRange(se, 0S, 5S)
        Dim t1 As Double, t2 As Double
        Check(Cn.GetSysTick_C(s, t1, c, n), c, n)
        Threading.Thread.Sleep(20)
        Check(Cn.GetSysTick_C(s, t2, c, n), c, n)
        ' A 20 ms sleep must advance the tick by at least 15, which leaves slack for timer
        ' resolution.
        Assert.InRange(t2 - t1, 15.0, 10000.0)
    End Sub

    <Fact>
    Public Sub J24_TextHelpers()
        ' Bytes are counted up to the first zero within the limit: {72,105,0,33} gives 2, while
        ' {72,105,33}, which has no zero, gives the full limit 3.
        Assert.Equal(2, Cn.ByteArrayLen(New Byte() {72, 105, 0, 33}, 4))
        Assert.Equal(3, Cn.ByteArrayLen(New Byte() {72, 105, 33}, 3))
        Assert.Equal(1, Cn.WordArrayLen(New Short() {80, 0, 5}, 3))
        ' The limit wins when it comes before the zero: {80,81,0} with limit 2 gives 2.
        Assert.Equal(2, Cn.WordArrayLen(New Short() {80, 81, 0}, 2))
    End Sub

    <Fact>
    Public Sub ClosedOrUnknownSessionFailsWith3()
        Dim c As Integer, n As Integer, procs As Byte
        Dim s As Short = Open()
        Check(Cn.CloseSession_C(s, c, n), c, n)
        Check(Cn.GetProcessConfNum_C(s, procs, c, n), c, n, 3)
        Check(Cn.CloseSession_C(s, c, n), c, n, 3)
        ' Handle 30000 was never opened and is rejected with the same code as a closed one.
        Check(Cn.GetProcessConfNum_C(30000, procs, c, n), c, n, 3)
    End Sub

    <Fact>
    Public Sub ImpossibleDateFailsWith4AndKeepsClock()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Dim y, mo, d, h, mi, se As Short
        Check(Cn.SetDateTime_C(s, 2029, 7, 1, 8, 0, 0, c, n), c, n)
        ' Month 13 must fail with 4, and the read below must still show 2029-07-01 08:00, so a
        ' rejected set leaves the clock untouched.
        Check(Cn.SetDateTime_C(s, 2029, 13, 1, 8, 0, 0, c, n), c, n, 4)
        Check(Cn.GetDateTime_C(s, y, mo, d, h, mi, se, c, n), c, n)
        Assert.Equal(New Short() {2029, 7, 1, 8, 0}, New Short() {y, mo, d, h, mi})
    End Sub
End Class
