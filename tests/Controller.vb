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
