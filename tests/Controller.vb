' Shared by the tests: the stand-in holds one controller for the whole run, so the tests run one at
' a time, each through its own sessions of the real Cndex class.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Controller
    Public ReadOnly Cn As New Cndex

    ' opens a session and checks that it was handed out
    Public Function Open() As Short
        Dim s As Short, c As Integer, n As Integer
        Assert.Equal(1S, Cn.OpenSession_C("cnc", s, c, n))
        Return s
    End Function

    ' runs one block in MDI on a process
    Public Sub Mdi(ByVal s As Short, ByVal proc As Short, ByVal block As String)
        Dim c As Integer, n As Integer
        Check(Cn.SetProcessMode_C(s, proc, Cndex.MDI, c, n), c, n)
        Check(Cn.SetMdiString_C(s, proc, block, c, n), c, n)
        Check(Cn.Cycle_C(s, proc, 1, c, n), c, n)
    End Sub

    Public Function Status(ByVal s As Short, ByVal proc As Short) As Short
        Dim c As Integer, n As Integer, stat As Cndex.PROCDATA
        Check(Cn.GetProcessStatus_C(s, proc, stat, c, n), c, n)
        Return stat.Status
    End Function

    Public Function Position(ByVal s As Short, ByVal proc As Short, ByVal axis As Char, ByVal selector As Short) As Cndex.GETINTDATA
        Dim c As Integer, n As Integer, count As Short = 1
        Dim pos(0) As Cndex.GETINTDATA
        Check(Cn.GetAxesPosition_C(s, proc, CByte(AscW(axis)), selector, count, pos, c, n), c, n)
        Return pos(0)
    End Function

    ' checks a call's result: 1 with no error, or 0 with class 10 and the number expected
    Public Sub Check(ByVal result As Short, ByVal c As Integer, ByVal n As Integer, Optional ByVal errNum As Integer = 0)
        If errNum = 0 Then
            Assert.True(result = 1 AndAlso c = 0 AndAlso n = 0, "failed with class " & c & " number " & n)
        Else
            Assert.Equal(0S, result)
            Assert.Equal(Cndex.DLL_INTERFACE_ERR_CLASS, c)
            Assert.Equal(errNum, n)
        End If
    End Sub
End Module
