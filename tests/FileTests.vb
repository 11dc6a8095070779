''' <summary>
''' Exercises the controller's logical file system: security levels, user drives mapped onto fresh
''' temp directories, the fixed hidden drives, and file work addressed as DRIVE:\path. UserDrives
''' lists user drives by asking for their count and then for each name by index. FileName turns a
''' find record's 16-bit name array into a string. Drive counts are compared with a value taken
''' before each change, so drives left from other runs do not disturb the checks.
''' </summary>
Public Class FileTests
    ''' <summary>
    ''' Names are fetched by index 0 to user - 1; with user 0 the loop runs from 0 to -1 and the
    ''' list comes back empty.
    ''' </summary>
    Private Shared Function UserDrives(ByVal s As Short) As List(Of String)
        Dim c As Integer, n As Integer, hidden As Short, user As Short
        Check(Cn.LogFSGetNumDrive_C(s, hidden, user, c, n), c, n)
        Dim names As New List(Of String)
        For i As Short = 0 To CShort(user - 1)
            Dim name As String = Nothing
            Check(Cn.LogFSGetDriveList_C(s, name, i, c, n), c, n)
            names.Add(name)
        Next
        Return names
    End Function

    ''' <summary>
    ''' Each 16-bit word becomes one char, and only the first WordArrayLen(cFileName, 260) of them
    ''' are kept, so the rest of the fixed array is dropped.
    ''' </summary>
    Private Shared Function FileName(ByVal data As Cndex.FILE_FIND_DATA) As String
        Return New String(Array.ConvertAll(data.cFileName, Function(w) ChrW(w)), 0, Cn.WordArrayLen(data.cFileName, 260))
    End Function

    <Fact>
    Public Sub J22_DrivesAndSecurity()
        Dim c As Integer, n As Integer, level As Cndex.SECURITY_LEVEL_C, hidden As Short, user As Short
        Dim s As Short = Open()
        ' The level output must read USER_SERVICE while LogFSGetSecurityLevel_C then reports
        ' SERVICE, so the set call hands back the level that was in force before it.
        Check(Cn.LogFSSetSecurityLevel_C(s, "service", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_SERVICE_C, level, c, n), c, n)
        Assert.Equal(Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, level)
        Check(Cn.LogFSGetSecurityLevel_C(s, level, c, n), c, n)
        Assert.Equal(Cndex.SECURITY_LEVEL_C.SECURITY_LEV_SERVICE_C, level)
        Dim before As Integer = UserDrives(s).Count
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        ' Both drives map to the same folder. Only J22KEEP, added with 0, must survive
        ' LogFSReloadDriveList_C, while J22TEMP, added with 1, must be gone.
        Check(Cn.LogFSAddDrive_C(s, "J22KEEP", dir, 0, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_OEM_SERVICE_C, c, n), c, n)
        Check(Cn.LogFSAddDrive_C(s, "J22TEMP", dir, 1, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
        Dim names As List(Of String) = UserDrives(s)
        Assert.Equal(before + 2, names.Count)
        Assert.Contains("J22KEEP", names)
        Assert.Contains("J22TEMP", names)
        Check(Cn.LogFSGetNumDrive_C(s, hidden, user, c, n), c, n)
        ' There are four hidden drives, PROGRAM, USER, SYSTEM and OEM, however many user drives
        ' are added.
        Assert.Equal(4S, hidden)
        Dim hiddenNames As New List(Of String)
        For i As Short = 0 To 3
            Dim name As String = Nothing
            Check(Cn.LogFSGetHiddenDriveList_C(s, name, i, c, n), c, n)
            hiddenNames.Add(name)
        Next
        Assert.Equal(New String() {"PROGRAM", "USER", "SYSTEM", "OEM"}, hiddenNames.ToArray())
        Dim path As String = Nothing
        Check(Cn.LogFSGetDrivePath_C(s, "J22KEEP", path, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_SERVICE_C, c, n), c, n)
        Assert.Equal(dir, path)
        Dim useLong As Short
        Check(Cn.LogFSLongFileNames_C(s, useLong, c, n), c, n)
        Assert.Equal(1S, useLong)
        Check(Cn.LogFSReloadDriveList_C(s, c, n), c, n)
        names = UserDrives(s)
        Assert.Contains("J22KEEP", names)
        Assert.DoesNotContain("J22TEMP", names)
        Check(Cn.LogFSRemoveDrive_C(s, "J22KEEP", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_SERVICE_C, c, n), c, n)
        Assert.Equal(before, UserDrives(s).Count)
    End Sub

    <Fact>
    Public Sub J23_Files()
        Dim c As Integer, n As Integer, size As Integer, attrib As Integer
        Dim s As Short = Open()
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        Check(Cn.LogFSAddDrive_C(s, "J23", dir, 0, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
        Check(Cn.LogFSCreateDir_C(s, "J23:\parts", c, n), c, n)
        Check(Cn.LogFSCreateFile_C(s, "J23:/parts/a.txt", c, n), c, n)
        Check(Cn.LogFSGetFileSize_C(s, "J23:\parts\a.txt", size, c, n), c, n)
        Assert.Equal(0, size)
        Dim pcFile As String = Path.Combine(dir, "from-pc.txt")
        File.WriteAllText(pcFile, "HELLO WORLD")
        ' No session is passed; "" marks a PC path and "cnc" a controller drive path, so swapping
        ' the pairs later copies the file back. "HELLO WORLD" is 11 bytes.
        Check(Cn.LogFSTransferFileW_C("", pcFile, "cnc", "J23:\parts\b.txt", c, n), c, n)
        Check(Cn.LogFSGetFileSize_C(s, "J23:\parts\b.txt", size, c, n), c, n)
        Assert.Equal(11, size)
        Check(Cn.LogFSGetFileAttrib_C(s, "J23:\parts", attrib, c, n), c, n)
        ' &H10 is the Windows directory attribute, and 1 is the read-only one.
        Assert.Equal(&H10, attrib)
        Check(Cn.LogFSSetFileAttrib_C(s, "J23:\parts\a.txt", 1, c, n), c, n)
        Check(Cn.LogFSGetFileAttrib_C(s, "J23:\parts\a.txt", attrib, c, n), c, n)
        Assert.Equal(1, attrib)
        ' With 0 and 1, the read-only bit set above is cleared, leaving 0.
        Check(Cn.LogFSChangeFileAttrib_C(s, "J23:\parts\a.txt", 0, 1, c, n), c, n)
        Check(Cn.LogFSGetFileAttrib_C(s, "J23:\parts\a.txt", attrib, c, n), c, n)
        Assert.Equal(0, attrib)
        Dim data As Cndex.FILE_FIND_DATA, finder As Integer, found As Integer
        ' finder holds the search open. LogFSFindNext_C sets found to 1 while it fills data with
        ' another match and to 0 once none are left, and LogFSFindClose_C ends the search.
        Check(Cn.LogFSFindFirst_C(s, "J23:\parts\*.txt", data, finder, c, n), c, n)
        Dim names As New List(Of String) From {FileName(data)}
        Check(Cn.LogFSFindNext_C(s, data, finder, found, c, n), c, n)
        Assert.Equal(1, found)
        names.Add(FileName(data))
        Assert.Equal(11, data.nFileSizeLow)
        Check(Cn.LogFSFindNext_C(s, data, finder, found, c, n), c, n)
        Assert.Equal(0, found)
        Check(Cn.LogFSFindClose_C(s, finder, c, n), c, n)
        Assert.Equal(New String() {"a.txt", "b.txt"}, names.ToArray())
        Check(Cn.LogFSRename_C(s, "J23:\parts\b.txt", "J23:\parts\c.txt", c, n), c, n)
        Check(Cn.LogFSCopyFile_C(s, "J23:\parts\c.txt", "J23:\parts\d.txt", 1, c, n), c, n)
        Check(Cn.LogFSCopyFile_C(s, "J23:\parts\c.txt", "J23:\parts\d.txt", 1, c, n), c, n, 4)
        Dim info(2) As Integer
        Check(Cn.LogFSGetInfo_C(s, "J23:\parts", 0, 3, info, c, n), c, n)
        ' The first and last values are expected to be 3, for a.txt, c.txt and d.txt, and 22,
        ' their sizes 0 + 11 + 11.
        Assert.Equal(New Integer() {3, 0, 22}, info)
        Dim backFile As String = Path.Combine(dir, "back.txt")
        Check(Cn.LogFSTransferFileW_C("cnc", "J23:\parts\d.txt", "", backFile, c, n), c, n)
        Assert.Equal("HELLO WORLD", File.ReadAllText(backFile))
        ' A file may be named as a folder plus a name, or as one full path with "" for the name.
        Check(Cn.LogFSRemoveFile_C(s, "J23:\parts", "a.txt", c, n), c, n)
        Check(Cn.LogFSRemoveFile_C(s, "J23:\parts\c.txt", "", c, n), c, n)
        ' The folder still holds d.txt, so removing it must fail with 4.
        Check(Cn.LogFSRemoveDir_C(s, "J23:\parts", c, n), c, n, 4)
        Check(Cn.LogFSRemoveFile_C(s, "J23:\parts\d.txt", "", c, n), c, n)
        Check(Cn.LogFSRemoveDir_C(s, "J23:\parts", c, n), c, n)
        Assert.False(Directory.Exists(Path.Combine(dir, "parts")))
        Check(Cn.LogFSRemoveDrive_C(s, "J23", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, c, n), c, n)
    End Sub

    <Fact>
    Public Sub PasswordsLevelsAndUnknownDrivesFailWith4()
        Dim c As Integer, n As Integer, level As Cndex.SECURITY_LEVEL_C
        Dim s As Short = Open()
        ' A wrong password and an empty one both fail with 4 and leave the level at USER_SERVICE.
        Check(Cn.LogFSSetSecurityLevel_C(s, "user", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_ADMIN_C, level, c, n), c, n, 4)
        Check(Cn.LogFSSetSecurityLevel_C(s, "", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_ADMIN_C, level, c, n), c, n, 4)
        Check(Cn.LogFSGetSecurityLevel_C(s, level, c, n), c, n)
        Assert.Equal(Cndex.SECURITY_LEVEL_C.SECURITY_LEV_USER_SERVICE_C, level)
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        Check(Cn.LogFSAddDrive_C(s, "ADMINONLY", dir, 0, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_ADMIN_C, c, n), c, n)
        ' Below ADMIN the drive refuses both work and path lookup; after logging in with "admin"
        ' the same create succeeds.
        Check(Cn.LogFSCreateDir_C(s, "ADMINONLY:\x", c, n), c, n, 4)
        Dim path As String = Nothing
        Check(Cn.LogFSGetDrivePath_C(s, "ADMINONLY", path, Cndex.SECURITY_LEVEL_C.SECURITY_LEV_SERVICE_C, c, n), c, n, 4)
        Check(Cn.LogFSSetSecurityLevel_C(s, "admin", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_ADMIN_C, level, c, n), c, n)
        Check(Cn.LogFSCreateDir_C(s, "ADMINONLY:\x", c, n), c, n)
        Check(Cn.LogFSCreateDir_C(s, "NODRIVE:\x", c, n), c, n, 4)
        Check(Cn.LogFSRemoveDrive_C(s, "ADMINONLY", Cndex.SECURITY_LEVEL_C.SECURITY_LEV_ADMIN_C, c, n), c, n)
    End Sub
End Class
