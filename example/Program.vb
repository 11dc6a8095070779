' The library's example: opens a session, prints what the controller is and its clock, sets the
' clock one hour ahead, prints it again and closes the session.
Module Program
    ''' <summary>
    ''' Formats as yyyy-MM-dd HH:mm:ss so that Main can parse the same text back with ParseExact.
    ''' </summary>
    Private Function Clock(ByVal cn As Cndex, ByVal session As Short) As String
        Dim y, mo, d, h, mi, se As Short, c As Integer, n As Integer
        cn.GetDateTime_C(session, y, mo, d, h, mi, se, c, n)
        Return New DateTime(y, mo, d, h, mi, se).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    Function Main() As Integer
        Dim cn As New Cndex
        Dim session As Short, c As Integer, n As Integer
        ' OpenSession_C returns 0 on failure and leaves the error class and number in c and n; the
        ' program then exits with code 1.
        If cn.OpenSession_C("cnc", session, c, n) = 0 Then
            Console.WriteLine("OpenSession_C failed: class " & c & ", number " & n)
            Return 1
        End If
        Dim code As String = "", version As String = ""
        cn.GetCodeNumber_C(session, code, version, c, n)
        Console.WriteLine("code number:      " & code)
        Console.WriteLine("software version: " & version)
        Dim before As String = Clock(cn, session)
        Console.WriteLine("controller time:  " & before)
        ' AddHours works on the parsed value, so 23:30 on a month's last day becomes 00:30 on the
        ' first of the next month.
        Dim later As DateTime = DateTime.ParseExact(before, "yyyy-MM-dd HH:mm:ss", Nothing).AddHours(1)
        ' A refused set is only reported; the clock is still read back and the session still
        ' closed.
        If cn.SetDateTime_C(session, later.Year, later.Month, later.Day, later.Hour, later.Minute, later.Second, c, n) = 0 Then
            Console.WriteLine("SetDateTime_C failed: class " & c & ", number " & n)
        End If
        Console.WriteLine("one hour ahead:   " & Clock(cn, session))
        cn.CloseSession_C(session, c, n)
        Return 0
    End Function
End Module
