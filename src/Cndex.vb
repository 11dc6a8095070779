Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Thin wrapper over CndexLink.dll that keeps no state beyond its constants. Every call takes its
''' UserSession, reports errors through pErrClass and pErrNum, and returns a Short that is non-zero
''' on success. The wrappers add only string encoding and buffer handling around the CndexLib
''' declarations.
''' </summary>
Public Class Cndex

    ' ****************************************
    ' definizione costanti varie
    ' ****************************************
    ' codici errore componente Interface della DLL
    Public Const DLL_INTERFACE_ERR_CLASS As Integer = 10

    ' costanti BOOL (da passare come W!)
    Public Const isON As Integer = 1
    ''' <summary>
    ''' isON and isOFF are the only flag values named in this class, 1 and 0. Both fit every integer
    ''' width the wrappers use (Byte, Short and Integer), so passing one where a Short or Byte flag
    ''' is expected keeps its value. No wrapper maps or checks flag arguments, so any other non-zero
    ''' number given in their place is sent to the library exactly as written.
    ''' </summary>
    Public Const isOFF As Integer = 0

    ' classi di variabili in ReadVarXXX_C
    Public Const E_VAR_CLASS As Integer = 1
    ''' <summary>
    ''' SN_VAR_CLASS follows E_VAR_CLASS as 2. These class numbers are separate from the variable
    ''' codes further down: E_VAR_CLASS is 1 while E_CODE is 46, and SN_VAR_CLASS is 2 while SN_CODE
    ''' is 47. A class constant must therefore never stand in for a code, or the reverse, even
    ''' though the names look alike.
    ''' </summary>
    Public Const SN_VAR_CLASS As Integer = 2
    ''' <summary>
    ''' SC_VAR_CLASS jumps to 255, the largest value a Byte can hold, so the three classes are 1, 2
    ''' and 255 rather than a run. A check written as a range from E_VAR_CLASS to SC_VAR_CLASS would
    ''' also accept 3 through 254, none of which is named here. Validating a class means comparing
    ''' it with each of the three constants.
    ''' </summary>
    Public Const SC_VAR_CLASS As Integer = 255

    ' costanti modo funzionamento (ProcStatusData.Mode)
    Public Const MDI As Integer = 1
    ''' <summary>
    ''' The mode values run without gaps from MDI (1) to HOME (7), so a value read from
    ''' PROCDATA.Mode can be tested against the range 1 through 7. Zero is not a named mode, so a
    ''' PROCDATA still at its default value matches no constant in this group.
    ''' </summary>
    Public Const AUTO As Integer = 2
    Public Const SEMI As Integer = 3
    Public Const MANJOG As Integer = 4
    Public Const INCJOG As Integer = 5
    Public Const PROFILE As Integer = 6
    Public Const HOME As Integer = 7

    ' costanti stato funzionamento (ProcStatusData.Status)
    Public Const IDLE As Integer = 1
    ''' <summary>
    ''' The status values run from IDLE (1) to INPUT (10) without gaps. As with the modes, zero is
    ''' not a named status, so a Status of 0 matches none of them. Status and mode values overlap
    ''' from 1 to 7, so a bare number only makes sense together with the field it was read from.
    ''' </summary>
    Public Const CYCLE As Integer = 2
    Public Const HOLDA As Integer = 3
    Public Const RUNH As Integer = 4
    Public Const HRUN As Integer = 5
    Public Const ERRO As Integer = 6
    Public Const WAIT As Integer = 7
    ''' <summary>
    ''' RESET (8) is a value read from PROCDATA.Status. It is never passed to Reset_C, which takes
    ''' only a session and a process number, so the constant and the call share a word but not a
    ''' role.
    ''' </summary>
    Public Const RESET As Integer = 8
    Public Const EMERG As Integer = 9
    ''' <summary>
    ''' INPUT closes the status list at 10. PROCDATA.Status is filled from a U2 field into a signed
    ''' Short, so values up to 32767 read as themselves and anything larger would read negative. All
    ''' ten named statuses lie far inside the positive range.
    ''' </summary>
    Public Const INPUT As Integer = 10

    ' costanti speciali(GetAxesInfo3_C e GetAxesPosition_C)
    Public Const MAS As Integer = 6   ' master axis
    ''' <summary>
    ''' MAS and MBR are 6 and 4, which are not consecutive, and both numbers are shared with other
    ''' groups. 4 is also MANJOG, RUNH and ERRPOS, and 6 is also PROFILE and ERRO. Which meaning
    ''' applies depends only on the parameter the value is passed to, and the note above ties this
    ''' pair to GetAxesInfo3_C and GetAxesPosition_C.
    ''' </summary>
    Public Const MBR As Integer = 4   ' member axis
    ''' <summary>
    ''' Also the SizeConst of GETINFO1DATA.ax_sel, so this value is part of that structure's layout.
    ''' </summary>
    Public Const NUM_ELEM_SEL_AXI As Integer = 9

    ' costanti selector per GetAxesPosition_C
    Public Const PROGPOS As Integer = 1   ' expected programmed position
    Public Const INTPOS As Integer = 2    ' expected interpolated position
    Public Const TRANSDPOS As Integer = 3 ' expected transduced position
    ''' <summary>
    ''' ERRPOS (4) is the highest selector, so a named Selector lies in 1 through 4 and zero selects
    ''' nothing named. GetAxesPosition_C takes one Selector per call. A display of both programmed
    ''' and transduced positions therefore needs two calls, and each call fills the same GETINTDATA
    ''' fields.
    ''' </summary>
    Public Const ERRPOS As Integer = 4    ' programmed-transduced position difference

    ''' <summary>
    ''' Sets the size of GETINFO1DATA.main_progr_name, so changing it moves every field after that
    ''' name.
    ''' </summary>
    Public Const MAIN_PROGR_NAME_LEN As Integer = 55

    ' codici variabili in Readvarxxx/Writevarxxx
    Public Const I_CODE As Integer = 0
    ''' <summary>
    ''' Variable codes are grouped by value rather than numbered in one run: 0 and 1, then 20
    ''' through 22, 40 through 48, 50, 62 and 63, and 100 through 104. The Code parameter of the
    ''' read and write calls is a Short and no wrapper checks it, so an unnamed number such as 23 is
    ''' sent as given.
    ''' </summary>
    Public Const O_CODE As Integer = 1
    ''' <summary>
    ''' MW_CODE also serves as the plain number 20 for the code and version buffers in
    ''' GetCodeNumber_C and GetOptions_C. Changing this variable code resizes those buffers as well.
    ''' </summary>
    Public Const MW_CODE As Integer = 20
    Public Const GW_CODE As Integer = 21
    Public Const SW_CODE As Integer = 22
    ''' <summary>
    ''' PW_CODE and UW_CODE jump from 22 straight to 62 and 63, above the 40-to-50 group declared
    ''' after them. Source order does not follow numeric order here. A new code therefore needs an
    ''' unused value chosen on purpose, not simply one more than the line above it.
    ''' </summary>
    Public Const PW_CODE As Integer = 62
    Public Const UW_CODE As Integer = 63
    ''' <summary>
    ''' MD_CODE is also the SizeConst of the four ERR_MSG fields, and plus one it sizes
    ''' MONCUSTOMEVENTINFO's name. Changing it changes both layouts, and the lengths decoded by
    ''' ReadErrMsg_C and the Name property.
    ''' </summary>
    Public Const MD_CODE As Integer = 40
    Public Const GD_CODE As Integer = 41
    Public Const SD_CODE As Integer = 42
    Public Const PD_CODE As Integer = 43
    Public Const UD_CODE As Integer = 44
    Public Const A_CODE As Integer = 45
    Public Const E_CODE As Integer = 46
    Public Const SN_CODE As Integer = 47
    ''' <summary>
    ''' H_CODE is 48, the last of the run that starts at MD_CODE (40). 49 is unused here, and the
    ''' run resumes with SC_CODE at 50. Of this run, only MD_CODE and SC_CODE also size buffers and
    ''' structure fields elsewhere in the class, as their own notes describe.
    ''' </summary>
    Public Const H_CODE As Integer = 48
    ''' <summary>
    ''' SC_CODE also sizes the logical-name buffer in PPGetLogicalName_C, which holds 51 bytes.
    ''' </summary>
    Public Const SC_CODE As Integer = 50
    ''' <summary>
    ''' The SYMO codes fill 100 through 104, above every other variable code. Each is an Integer
    ''' constant but fits easily in the Short Code parameter, so no value changes when one is passed
    ''' to ReadVarWord_C or the other read and write calls.
    ''' </summary>
    Public Const SYMO_W_CODE As Integer = 100
    Public Const SYMO_D_CODE As Integer = 101
    Public Const SYMO_A_CODE As Integer = 102
    Public Const SYMORET_W_CODE As Integer = 103
    Public Const SYMORET_D_CODE As Integer = 104

    ' costanti identificatori tabelle (es. NC_SetXXXTabRecord_C8) 
    Public Const AXIS_TABLE_ID As Integer = 1
    ''' <summary>
    ''' The four table IDs are 1 through 4 in the order axis, tool, offset, user. The record
    ''' wrappers here pick their table by which entry point they call (GetAxisTabRecord_C,
    ''' GetToolTabRecord_C and the rest), so they never take these numbers. Only calls with a
    ''' table-number parameter can receive one.
    ''' </summary>
    Public Const TOOL_TABLE_ID As Integer = 2
    Public Const OFFSET_TABLE_ID As Integer = 3
    Public Const USER_TABLE_ID As Integer = 4

    ' costanti per Phase e Boot mode
    Public Const BOOT_EMERGENCY_MODE As Integer = 1
    ''' <summary>
    ''' Only two boot modes are named, 1 and 2. BootMode_C sends its Mode straight to the library,
    ''' so 0 or 3 would also go through unchanged. Nothing in the class narrows Mode to these two
    ''' values.
    ''' </summary>
    Public Const BOOT_RUN_MODE As Integer = 2

    ' costanti directory logiche dei part program
    Public Const PPDIR_PROGRAM As Integer = 0
    ''' <summary>
    ''' PPDIR_PROGRAM is 0, so unlike most groups here this one starts at zero. A Short LogicalDir
    ''' left at its default value therefore selects PPDIR_PROGRAM instead of being out of range. A
    ''' caller that forgets to set the directory gets no error from this class; the value silently
    ''' means the program directory.
    ''' </summary>
    Public Const PPDIR_USER As Integer = 1
    Public Const PPDIR_SYSTEM As Integer = 2
    ''' <summary>
    ''' PPDIR_OEM (3) is the last named directory. The part-program wrappers pass LogicalDir as a
    ''' Short without checking it against 0 through 3. PPGetLogicalDir_C returns a raw Short that
    ''' can be compared with these four constants.
    ''' </summary>
    Public Const PPDIR_OEM As Integer = 3

    ' *************************************************
    ' Funzioni di interfaccia verso la DLL
    ' *************************************************
    Public Function OpenSession_C(<[In]()> ByVal RemoteName As String, <Out()> ByRef pUserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Each wrapper that sends text builds a new encoder for that call, so no encoder object is
        ' shared between calls. For a plain ASCII name the byte array is one longer than the
        ' string because of the appended terminator: "CNC1" becomes 5 bytes, the last of them
        ' zero.
        Dim asciiEnc As New ASCIIEncoding
        ' ASCIIEncoding replaces every character above 127 with '?', and the appended Chr(0) gives
        ' the library its terminator. The & operator treats Nothing as an empty string, so a
        ' Nothing name sends only the terminator.
        Dim nameBytes As Byte() = asciiEnc.GetBytes(RemoteName & Convert.ToChar(0))
        ' The session number returned in pUserSession is the UserSession argument that every other
        ' call here takes.
        Return CndexLib.OpenSession_C(nameBytes, pUserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' CloseSession_C passes the number from OpenSession_C straight through. Cndex keeps no list of
    ''' open sessions, so it cannot refuse a number that was already closed or never opened.
    ''' Whatever the library does with such a number is reported only through the result and the
    ''' error pair.
    ''' </summary>
    Public Function CloseSession_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CloseSession_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Fills CodeNumber and SwVersion from two fixed byte buffers, both sized from MW_CODE. For a
    ''' reply holding the bytes of "A12" followed by a zero, ByteArrayLen stops at index 3 and
    ''' CodeNumber becomes "A12". Any bytes after that zero are ignored, whatever they contain.
    ''' </summary>
    Public Function GetCodeNumber_C(ByVal UserSession As Short, <Out()> ByRef CodeNumber As String, <Out()> ByRef SwVersion As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Dim x(N) in Visual Basic makes N + 1 elements, so this buffer is 21 bytes (indices 0
        ' through 20).
        Dim codeBytes(MW_CODE) As Byte
        Dim result As Short
        Dim versionBytes(MW_CODE) As Byte
        ' The two buffers go to the library with no length beside them, so their size here is the
        ' only bound the wrapper sets on the reply. If the text grows on the library side, both
        ' Dim lines and both decode limits below must change together, and all four are tied to
        ' MW_CODE.
        result = CndexLib.GetCodeNumber_C(UserSession, codeBytes, versionBytes, pErrClass, pErrNum)
        ' On a zero result the string outputs are not assigned, so the caller's variables keep
        ' whatever they held before the call. The other text wrappers below follow the same rule
        ' except ManagePartProgram_C.
        If result <> 0 Then
            ' Reply bytes are decoded as UTF-8 while outgoing text is encoded as ASCII. A new
            ' UTF8Encoding does not throw on invalid input; a byte sequence that is not valid
            ' UTF-8 becomes U+FFFD.
            Dim utf8Enc As New UTF8Encoding
            ' At most 20 bytes are decoded. The 21st byte is never part of the text, and a reply
            ' with no zero byte is cut at 20 characters.
            CodeNumber = utf8Enc.GetString(codeBytes, 0, ByteArrayLen(codeBytes, MW_CODE))
            ' SwVersion is decoded independently of CodeNumber, so each string keeps its own
            ' length. A 4-byte version beside a full 20-byte code number gives a 4-character
            ' SwVersion, not one padded to match the other.
            SwVersion = utf8Enc.GetString(versionBytes, 0, ByteArrayLen(versionBytes, MW_CODE))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only SwVersion is decoded in this wrapper. Options and SecurLevel come back as raw bytes in
    ''' the caller's own arrays, so their meaning, length and any decoding stay with the caller. No
    ''' constant in this class describes their contents.
    ''' </summary>
    Public Function GetOptions_C(ByVal UserSession As Short, <Out()> ByRef Options As Byte(), <Out()> ByRef SecurLevel As Byte(), <Out()> ByRef SwVersion As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Same 21-byte version buffer as GetCodeNumber_C, decoded up to 20 bytes.
        Dim versionBytes(MW_CODE) As Byte
        ' Options and SecurLevel are passed through exactly as the caller gave them. The caller
        ' must allocate both before the call, because this wrapper never creates or resizes them.
        result = CndexLib.GetOptions_C(UserSession, Options, SecurLevel, versionBytes, pErrClass, pErrNum)
        ' Options and SecurLevel are pinned, so anything the library writes into them stays there
        ' whatever the result. Only the SwVersion assignment depends on a non-zero result, so the
        ' caller's earlier SwVersion survives a failed call unchanged.
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            SwVersion = utf8Enc.GetString(versionBytes, 0, ByteArrayLen(versionBytes, MW_CODE))
        End If
        Return result
    End Function

    ''' <summary>
    ''' The six date and time parts come back as separate Shorts with no checks. A caller building a
    ''' DateTime from them must be ready for values DateTime rejects, such as a month of 0 or 13.
    ''' Either value makes the DateTime constructor throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetDateTime_C(ByVal UserSession As Short, <Out()> ByRef pYear As Short, <Out()> ByRef pMonth As Short, <Out()> ByRef pDay As Short, <Out()> ByRef pHour As Short, <Out()> ByRef pMinute As Short, <Out()> ByRef pSecond As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetDateTime_C(UserSession, pYear, pMonth, pDay, pHour, pMinute, pSecond, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' No validation happens in this wrapper: a Month of 13 or a Second of 75 is sent exactly as
    ''' given. Year is a Short, so only years up to 32767 can be expressed. The parts are not
    ''' combined or normalised before the call; each Short reaches the library on its own.
    ''' </summary>
    Public Function SetDateTime_C(ByVal UserSession As Short, ByVal Year As Short, ByVal Month As Short, ByVal Day As Short, ByVal Hour As Short, ByVal Minute As Short, ByVal Second As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetDateTime_C(UserSession, Year, Month, Day, Hour, Minute, Second, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' LogicalDir takes the PPDIR_ values declared above, 0 through 3.
    ''' </summary>
    Public Function PPInsertName_C(ByVal UserSession As Short, ByVal LogicalName As String, ByVal LogicalExt As String, ByVal LogicalDir As Short, ByVal PhysicalName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Three separate byte arrays are built, each a fresh ASCII copy with its own zero byte, so
        ' the caller's strings are never modified. A LogicalName of "PART" with the extension "P"
        ' gives arrays of 5 and 2 bytes. Each array's length comes from its own string.
        Dim asciiEnc As New ASCIIEncoding
        ' Each name is encoded separately with its own trailing zero. An empty extension still
        ' sends one zero byte.
        Dim nameBytes As Byte() = asciiEnc.GetBytes(LogicalName & Convert.ToChar(0))
        Dim extBytes As Byte() = asciiEnc.GetBytes(LogicalExt & Convert.ToChar(0))
        ' PhysicalName is encoded the same way, so a path containing a character above 127 reaches
        ' the library with '?' in its place. The library then receives a different name from the
        ' one the caller gave, and nothing here reports the substitution.
        Dim physBytes As Byte() = asciiEnc.GetBytes(PhysicalName & Convert.ToChar(0))
        Return CndexLib.PPInsertName_C(UserSession, nameBytes, extBytes, LogicalDir, physBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Encodes name and extension exactly as PPInsertName_C does. NumberOfNamesDeleted comes
    ''' straight from the library. The wrapper treats a count of zero like any other, so the caller
    ''' decides whether deleting nothing counts as a failure.
    ''' </summary>
    Public Function PPDeleteName_C(ByVal UserSession As Short, ByVal LogicalName As String, ByVal LogicalExt As String, ByVal LogicalDir As Short, <Out()> ByRef NumberOfNamesDeleted As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(LogicalName & Convert.ToChar(0))
        Dim extBytes As Byte() = asciiEnc.GetBytes(LogicalExt & Convert.ToChar(0))
        Return CndexLib.PPDeleteName_C(UserSession, nameBytes, extBytes, LogicalDir, NumberOfNamesDeleted, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Has the opposite parameter direction to PPGetPhysicalName_C: one ASCII physical name goes
    ''' out, and a logical name and extension come back in fixed buffers. No logical directory is
    ''' returned here; PPGetLogicalDir_C reports that separately.
    ''' </summary>
    Public Function PPGetLogicalName_C(ByVal UserSession As Short, ByVal PhysicalName As String, <Out()> ByRef LogicalName As String, <Out()> ByRef LogicalExt As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim physBytes As Byte() = asciiEnc.GetBytes(PhysicalName & Convert.ToChar(0))
        ' 51 bytes, of which at most 50 are decoded.
        Dim nameBytes(SC_CODE) As Byte
        ' Six bytes, of which at most five are decoded as the extension.
        Dim extBytes(5) As Byte
        ' Neither output array travels with a length. Growing either field on the library side
        ' therefore needs matching changes to its Dim line and to the limit passed to ByteArrayLen
        ' below.
        Dim result As Short = CndexLib.PPGetLogicalName_C(UserSession, physBytes, nameBytes, extBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            ' The name is cut at its first zero byte within the first 50 bytes. For the bytes of
            ' "P1" followed by a zero, ByteArrayLen returns 2 and LogicalName becomes "P1".
            LogicalName = utf8Enc.GetString(nameBytes, 0, ByteArrayLen(nameBytes, SC_CODE))
            ' The limit 5 is a literal tied to no constant, so it must change together with the
            ' Dim of extBytes. Raised past the array's last index, it could make ByteArrayLen
            ' index beyond the array and throw whenever no zero byte comes earlier.
            LogicalExt = utf8Enc.GetString(extBytes, 0, ByteArrayLen(extBytes, 5))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Takes the same three inputs as PPUpdate_C (logical name, extension and directory) and adds
    ''' one text output. The name pair is encoded as in PPInsertName_C, with one zero byte after
    ''' each.
    ''' </summary>
    Public Function PPGetPhysicalName_C(ByVal UserSession As Short, ByVal LogicalName As String, ByVal LogicalExt As String, ByVal LogicalDir As Short, <Out()> ByRef PhysicalName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(LogicalName & Convert.ToChar(0))
        Dim extBytes As Byte() = asciiEnc.GetBytes(LogicalExt & Convert.ToChar(0))
        ' Eleven bytes, of which at most ten are decoded.
        Dim physBytes(10) As Byte
        Dim result As Short = CndexLib.PPGetPhysicalName_C(UserSession, nameBytes, extBytes, LogicalDir, physBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            ' The limit 10 is a literal repeated from the Dim line above. Changing one without the
            ' other either drops trailing characters from PhysicalName or lets ByteArrayLen index
            ' past the array and throw.
            PhysicalName = utf8Enc.GetString(physBytes, 0, ByteArrayLen(physBytes, 10))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only a directory number comes back, so there is no decoding step. It can be compared with
    ''' the PPDIR_ constants, and because PPDIR_PROGRAM is 0, a LogicalDir of 0 is itself a valid
    ''' directory. Check the result first, since a 0 left over from a failed call looks the same.
    ''' </summary>
    Public Function PPGetLogicalDir_C(ByVal UserSession As Short, ByVal LogicalName As String, ByVal LogicalExt As String, <Out()> ByRef LogicalDir As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(LogicalName & Convert.ToChar(0))
        Dim extBytes As Byte() = asciiEnc.GetBytes(LogicalExt & Convert.ToChar(0))
        Return CndexLib.PPGetLogicalDir_C(UserSession, nameBytes, extBytes, LogicalDir, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Sends name, extension and directory and receives only the status. The name pair is encoded
    ''' exactly as in PPInsertName_C, so the same '?' substitution applies to characters above 127.
    ''' </summary>
    Public Function PPUpdate_C(ByVal UserSession As Short, ByVal LogicalName As String, ByVal LogicalExt As String, ByVal LogicalDir As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(LogicalName & Convert.ToChar(0))
        Dim extBytes As Byte() = asciiEnc.GetBytes(LogicalExt & Convert.ToChar(0))
        Return CndexLib.PPUpdate_C(UserSession, nameBytes, extBytes, LogicalDir, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Code takes one of the variable codes declared above, I_CODE and the rest. pValue is passed
    ''' through as the caller allocated it, and nothing here checks its length against NumVar.
    ''' </summary>
    Public Function ReadVarWord_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadVarWord_C(UserSession, Code, Process, Index, NumVar, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same parameters as ReadVarWord_C, with eight-byte Double elements. Nothing here records
    ''' which codes hold words and which hold doubles, so choosing this call or the word call for a
    ''' given Code is left to the caller.
    ''' </summary>
    Public Function ReadVarDouble_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadVarDouble_C(UserSession, Code, Process, Index, NumVar, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pValue carries no In or Out attribute. As a pinned blittable array, the library sees the
    ''' caller's memory in place rather than a copy, in both directions.
    ''' </summary>
    Public Function WriteVarWord_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.WriteVarWord_C(UserSession, Code, Process, Index, NumVar, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Unlike the array calls, it takes one BitIndex and one BitValue instead of NumVar and an
    ''' array. Neither is range-checked here, so a BitIndex of 16 or a BitValue of 2 is sent as is.
    ''' </summary>
    Public Function WriteVarWordBit_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal BitIndex As Short, ByVal BitValue As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.WriteVarWordBit_C(UserSession, Code, Process, Index, BitIndex, BitValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Double form of WriteVarWord_C. pValue is pinned the same way, eight bytes per element, and
    ''' NumVar again travels separately from the array's own length.
    ''' </summary>
    Public Function WriteVarDouble_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.WriteVarDouble_C(UserSession, Code, Process, Index, NumVar, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' For Size 0 the buffer is one byte and ByteArrayLen returns 0 without reading it, so a
    ''' successful call sets Text to an empty string. The same Size is sent to the library as its
    ''' length argument, and the returned text is never decoded past Size bytes.
    ''' </summary>
    Public Function ReadVarText_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal Size As Short, <Out()> ByRef Text As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Size + 1 bytes, so a reply that fills all Size bytes still leaves one zero byte after
        ' it. Size must be zero or more; a negative Size ends in an exception here.
        Dim textBytes(Size) As Byte
        result = CndexLib.ReadVarText_C(UserSession, Code, Process, Index, Size, textBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            ' Decoding stops at the first zero or after Size bytes, whichever comes first. A
            ' multi-byte UTF-8 character cut by that limit decodes as a replacement character. For
            ' example, a two-byte character whose first byte is the last one allowed shows up as
            ' U+FFFD at the end of Text.
            Text = utf8Enc.GetString(textBytes, 0, ByteArrayLen(textBytes, Size))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes text through the same Code, Process and Index addressing as ReadVarText_C, with Len
    ''' in the place of Size. Text is encoded as ASCII, and reading it back decodes those bytes as
    ''' UTF-8. The two encodings agree for every character up to 127, so such text round-trips
    ''' unchanged.
    ''' </summary>
    Public Function WriteVarText_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal Len As Short, ByVal Text As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        ' Len is passed on untouched and is not derived from Text, while the byte array carries
        ' Text plus one zero byte. For "AB" the array is 3 bytes, and Len stays whatever the
        ' caller supplied.
        Dim textBytes As Byte() = asciiEnc.GetBytes(Text & Convert.ToChar(0))
        Return CndexLib.WriteVarText_C(UserSession, Code, Process, Index, Len, textBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pPhase comes back as a raw Short. The note over BOOT_EMERGENCY_MODE and BOOT_RUN_MODE says
    ''' those constants serve both phase and boot mode, so the value can be compared with them. No
    ''' other phase values are named in this class.
    ''' </summary>
    Public Function BootPhaseEnquiry_C(ByVal UserSession As Short, <Out()> ByRef pPhase As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootPhaseEnquiry_C(UserSession, pPhase, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Sends only the session and returns the error pair. Cndex holds no session state, so nothing
    ''' here changes the caller's UserSession. Whether that number is still usable afterwards is
    ''' decided outside this class.
    ''' </summary>
    Public Function BootReboot_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootReboot_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same shape as BootReboot_C: only the session goes out, and nothing in Cndex is reset or
    ''' cleared by the call.
    ''' </summary>
    Public Function BootShutDown_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootShutDown_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Mode takes the boot constants above: BOOT_EMERGENCY_MODE is 1 and BOOT_RUN_MODE is 2.
    ''' </summary>
    Public Function BootMode_C(ByVal UserSession As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootMode_C(UserSession, Mode, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns three Shorts from one library call: pPhase, as from BootPhaseEnquiry_C, plus pAckGo
    ''' and pEndSession. Reading them together avoids combining values from separate calls made at
    ''' different moments.
    ''' </summary>
    Public Function BootStatus_C(ByVal UserSession As Short, <Out()> ByRef pPhase As Short, <Out()> ByRef pAckGo As Short, <Out()> ByRef pEndSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootStatus_C(UserSession, pPhase, pAckGo, pEndSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Sends only the session. The only outputs are the result and the error pair, so any effect of
    ''' the acknowledgement has to be observed through another call.
    ''' </summary>
    Public Function BootAckGo_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootAckGo_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' BootEnterServer_C and BootLeaveServer_C are separate calls with nothing tracked here, so
    ''' this class cannot tell whether a leave matches an earlier enter. A caller that needs the two
    ''' to stay balanced keeps that state itself, for example by placing the leave in a Finally
    ''' block.
    ''' </summary>
    Public Function BootEnterServer_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootEnterServer_C(UserSession, pErrClass, pErrNum)
    End Function

    Public Function BootLeaveServer_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootLeaveServer_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Three caller-allocated Byte arrays with no attributes and no lengths. As pinned blittable
    ''' arrays the library sees them in place, and their size is set only by the caller. Nothing in
    ''' this class states how long each one must be.
    ''' </summary>
    Public Function GetHWKey_C(ByVal UserSession As Short, ByVal pHwKey As Byte(), ByVal pSecurLevel As Byte(), ByVal pRelease As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetHWKey_C(UserSession, pHwKey, pSecurLevel, pRelease, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Cmd goes through as a raw Short. This class declares no named Cmd values, so callers supply
    ''' the numbers themselves. Hold_C below takes a Cmd of the same type and handles it the same
    ''' way.
    ''' </summary>
    Public Function Cycle_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.Cycle_C(UserSession, Process, Cmd, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same as Cycle_C without a Cmd: only the session and process number go out.
    ''' </summary>
    Public Function SyncroCycle_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SyncroCycle_C(UserSession, Process, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Takes only a session and a process number and returns no process state. The state after the
    ''' call has to be read separately, for instance with GetProcessStatus_C.
    ''' </summary>
    Public Function Reset_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.Reset_C(UserSession, Process, pErrClass, pErrNum)
    End Function

    Public Function Hold_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.Hold_C(UserSession, Process, Cmd, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Carries an override value and a Direction in one call, while SetManMovDirection_C sends a
    ''' Direction alone. Both pass their Shorts straight through, and no Direction values are named
    ''' in this class.
    ''' </summary>
    Public Function SetFeedManOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedManOver As Short, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetFeedManOver_C(UserSession, Process, FeedManOver, Direction, pErrClass, pErrNum)
    End Function

    Public Function SetManMovDirection_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetManMovDirection_C(UserSession, Process, Direction, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The override is a Short sent unchanged, with no clamping, so a negative number such as -1
    ''' reaches the library as -1. SetFeedRapidOver_C and SetSpeedRateOver_C below behave the same
    ''' way.
    ''' </summary>
    Public Function SetFeedRateOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedRateOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetFeedRateOver_C(UserSession, Process, FeedRateOver, pErrClass, pErrNum)
    End Function

    Public Function SetFeedRapidOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedRapidOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetFeedRapidOver_C(UserSession, Process, FeedRapidOver, pErrClass, pErrNum)
    End Function

    Public Function SetSpeedRateOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal SpeedRateOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetSpeedRateOver_C(UserSession, Process, SpeedRateOver, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' An embedded Chr(0) in pMdiString is encoded as a zero byte just like the appended
    ''' terminator, so any text after it follows a zero that looks like the end of the string. A
    ''' plain "G0 X0" becomes 6 bytes: five characters and the terminator.
    ''' </summary>
    Public Function SetMdiString_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pMdiString As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim mdiBytes As Byte() = asciiEnc.GetBytes(pMdiString & Convert.ToChar(0))
        Return CndexLib.SetMdiString_C(UserSession, Process, mdiBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Mode is a Short passed as given. The MDI through HOME constants are the mode values this
    ''' class names for PROCDATA.Mode, and nothing here checks Mode against them.
    ''' </summary>
    Public Function SetProcessMode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetProcessMode_C(UserSession, Process, Mode, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The selected process is held by the library, not by Cndex. The class keeps no copy, so
    ''' within it GetSelectedProcess_C is how the selection is read back.
    ''' </summary>
    Public Function SelectProcess_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SelectProcess_C(UserSession, Process, pErrClass, pErrNum)
    End Function

    Public Function GetSelectedProcess_C(ByVal UserSession As Short, <Out()> ByRef pProcNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetSelectedProcess_C(UserSession, pProcNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' AxisName is one Byte rather than a string, the same type as the AxisName fields of
    ''' GETINTDATA and AX_ORIG_NUM. A value read from either structure can be passed back here
    ''' unchanged.
    ''' </summary>
    Public Function SelectProcAxis_C(ByVal UserSession As Short, ByVal Process As Short, ByVal AxisName As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SelectProcAxis_C(UserSession, Process, AxisName, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The program name becomes ASCII plus one zero byte. SelectPartProgramFromDrive_C below
    ''' encodes its name the same way and differs only in the entry point it calls.
    ''' </summary>
    Public Function SelectPartProgram_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pPPName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(pPPName & Convert.ToChar(0))
        Return CndexLib.SelectPartProgram_C(UserSession, Process, nameBytes, pErrClass, pErrNum)
    End Function

    Public Function SelectPartProgramFromDrive_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pPPName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim nameBytes As Byte() = asciiEnc.GetBytes(pPPName & Convert.ToChar(0))
        Return CndexLib.SelectPartProgramFromDrive_C(UserSession, Process, nameBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Selector takes PROGPOS through ERRPOS. pNumAxis travels both ways, being ByRef without Out.
    ''' The CndexLib declaration names it as the length of pIntPos through SizeParamIndex 4,
    ''' counting UserSession as 0. The caller allocates pIntPos.
    ''' </summary>
    Public Function GetAxesPosition_C(ByVal UserSession As Short, ByVal Process As Short, ByVal AxisName As Byte, ByVal Selector As Short, ByRef pNumAxis As Short, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> ByVal pIntPos As GETINTDATA(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' The attributes on this wrapper's own parameters have no marshaling effect, because calls
        ' into the wrapper stay in managed code. What governs the transfer is the matching
        ' declaration in CndexLib. With pNumAxis set to 3, pIntPos should hold at least three
        ' GETINTDATA elements when the call starts.
        Return CndexLib.GetAxesPosition_C8(UserSession, Process, AxisName, Selector, pNumAxis, pIntPos, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns one GETINFO1DATA for the process. Its arrays ax_sel and main_progr_name are created
    ''' by the Out marshaling on return, so the caller need not allocate them first.
    ''' </summary>
    Public Function GetNcInfo1_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pGetInfo As GETINFO1DATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetNcInfo1_C8(UserSession, Process, pGetInfo, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same pattern for GETINFO2DATA, whose M_Value array of 16 Shorts is created on return, so
    ''' nothing needs allocating beforehand.
    ''' </summary>
    Public Function GetNcInfo2_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pGetInfo As GETINFO2DATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetNcInfo2_C8(UserSession, Process, pGetInfo, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Both names are decoded only after a non-zero result, each on its own. A 34-byte Tool name
    ''' with no zero byte comes back whole, while ProgTool may stop early at its own terminator.
    ''' </summary>
    Public Function GetToolNames_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef Tool As String, <Out()> ByRef ProgTool As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Two 35-byte buffers, each decoded up to 34 bytes.
        Dim toolBytes(34) As Byte
        Dim progToolBytes(34) As Byte
        result = CndexLib.GetToolNames_C(UserSession, Process, toolBytes, progToolBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            Tool = utf8Enc.GetString(toolBytes, 0, ByteArrayLen(toolBytes, 34))
            ProgTool = utf8Enc.GetString(progToolBytes, 0, ByteArrayLen(progToolBytes, 34))
        End If
        Return result
    End Function

    ''' <summary>
    ''' PROCDATA is three Shorts read in one call, and the same number means different things in its
    ''' two main fields. Mode 2 is AUTO while Status 2 is CYCLE; Mode 7 is HOME while Status 7 is
    ''' WAIT. Always compare each field with its own group of constants.
    ''' </summary>
    Public Function GetProcessStatus_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pProcStat As PROCDATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetProcessStatus_C8(UserSession, Process, pProcStat, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' GETBLKNUMDATA holds one Short and five block numbers. The numbers are U4 in the layout but
    ''' are read into signed Integers, so a block number above 2147483647 appears negative. Ese_C's
    ''' BlockNum has the same Integer type.
    ''' </summary>
    Public Function GetBlkNum_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef lpGetBlkNum As GETBLKNUMDATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetBlkNum_C8(UserSession, Process, lpGetBlkNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pAxisName is encoded as ASCII plus a zero, while NumAx is passed separately and is not
    ''' derived from the string's length. For "XY" with NumAx 2, the array is three bytes and the
    ''' count is 2. If the two disagree, the wrapper sends both unchanged.
    ''' </summary>
    Public Function AxesRef_C(ByVal UserSession As Short, ByVal Process As Short, ByVal NumAx As Short, ByVal pAxisName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim axisBytes As Byte() = asciiEnc.GetBytes(pAxisName & Convert.ToChar(0))
        Return CndexLib.AxesRef_C(UserSession, Process, NumAx, axisBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' GetVarJOG_C reads a Double and SetVarJOG_C writes one, so the two sides match in type. The
    ''' RCM pair does not: GetVarRCM_C reads a Byte while SetVarRCM_C writes a Short Mode, so a
    ''' value written above 255 cannot come back unchanged through the Byte.
    ''' </summary>
    Public Function GetVarJOG_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pValue As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetVarJOG_C(UserSession, Process, pValue, pErrClass, pErrNum)
    End Function

    Public Function GetVarRCM_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pValue As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetVarRCM_C(UserSession, Process, pValue, pErrClass, pErrNum)
    End Function

    Public Function SetVarJOG_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Value As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetVarJOG_C(UserSession, Process, Value, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' There is no GetVarUAS_C wrapper in this class, so a value set here cannot be read back
    ''' through a matching getter. Mode is sent as a raw Short.
    ''' </summary>
    Public Function SetVarUAS_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetVarUAS_C(UserSession, Process, Mode, pErrClass, pErrNum)
    End Function

    Public Function SetVarRCM_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetVarRCM_C(UserSession, Process, Mode, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns four separate lines. On a zero result none of the four strings is assigned, so the
    ''' caller's earlier lines stay in place. They can be mistaken for a fresh reply if the result
    ''' is not checked.
    ''' </summary>
    Public Function ReadErrMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef ErrLine1 As String, <Out()> ByRef ErrLine2 As String, <Out()> ByRef ErrLine3 As String, <Out()> ByRef ErrLine4 As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' ERR_MSG is private to Cndex, so callers never see the structure; they receive only the
        ' four decoded strings.
        Dim sysErrMsg As New ERR_MSG
        ' The four message arrays start as Nothing. The Out marshaling of ERR_MSG creates each one
        ' as a 40-byte array when the call returns.
        result = CndexLib.ReadErrMsg_C8(UserSession, Process, sysErrMsg, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            ' All 40 bytes are scanned, so unlike the buffers above there is no spare byte. A
            ' 40-character line with no zero byte is decoded in full.
            ErrLine1 = utf8Enc.GetString(sysErrMsg.Msg1, 0, ByteArrayLen(sysErrMsg.Msg1, MD_CODE))
            ErrLine2 = utf8Enc.GetString(sysErrMsg.Msg2, 0, ByteArrayLen(sysErrMsg.Msg2, MD_CODE))
            ErrLine3 = utf8Enc.GetString(sysErrMsg.Msg3, 0, ByteArrayLen(sysErrMsg.Msg3, MD_CODE))
            ErrLine4 = utf8Enc.GetString(sysErrMsg.Msg4, 0, ByteArrayLen(sysErrMsg.Msg4, MD_CODE))
        End If
        Return result
    End Function

    ''' <summary>
    ''' One message line in a 131-byte buffer. The size 130 appears as a literal both here and in
    ''' the decode limit, and GetPartProgramLines_C uses the same size for each of its eight lines.
    ''' </summary>
    Public Function ReadPartProgramMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef PartProgramMsg As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' 131 bytes, of which at most 130 are decoded.
        Dim msgBytes(130) As Byte
        Dim result As Short = CndexLib.ReadPartProgramMsg_C(UserSession, Process, msgBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            PartProgramMsg = utf8Enc.GetString(msgBytes, 0, ByteArrayLen(msgBytes, 130))
        End If
        Return result
    End Function

    ''' <summary>
    ''' No element count travels with pGCode, so the required array length is not expressed anywhere
    ''' in this class. The array is pinned and written in place. GetMCode_C below has the same
    ''' shape.
    ''' </summary>
    Public Function GetGCode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pGCode As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetGCode_C(UserSession, Process, pGCode, pErrClass, pErrNum)
    End Function

    Public Function GetMCode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pMCode As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetMCode_C(UserSession, Process, pMCode, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' NumOfBlocks is a 32-bit Integer while Direction is a Short. Both go through unchanged, and
    ''' no Direction values are named here.
    ''' </summary>
    Public Function SkipPProgBlock_C(ByVal UserSession As Short, ByVal Process As Short, ByVal NumOfBlocks As Integer, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SkipPProgBlock_C(UserSession, Process, NumOfBlocks, Direction, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' BlockNum is 32 bits wide, the same type as the block fields of GETBLKNUMDATA, so a block
    ''' number read there can be passed here without conversion.
    ''' </summary>
    Public Function Ese_C(ByVal UserSession As Short, ByVal Process As Short, ByVal BlockNum As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.Ese_C(UserSession, Process, BlockNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pLevel goes to the library directly through its ByRef Short and does not depend on the
    ''' result test, while MainProgram and SubProgram are assigned only on success. After a failed
    ''' call, pLevel may therefore not match the names the caller still holds.
    ''' </summary>
    Public Function GetActivePartProgram_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pLevel As Short, <Out()> ByRef MainProgram As String, <Out()> ByRef SubProgram As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Two 257-byte buffers, each decoded up to 256 bytes.
        Dim mainBytes(256) As Byte
        Dim result As Short
        Dim subBytes(256) As Byte
        result = CndexLib.GetActivePartProgram_C(UserSession, Process, pLevel, mainBytes, subBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            MainProgram = utf8Enc.GetString(mainBytes, 0, ByteArrayLen(mainBytes, 256))
            SubProgram = utf8Enc.GetString(subBytes, 0, ByteArrayLen(subBytes, 256))
        End If
        Return result
    End Function

    Public Function GetPartProgramLines_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef PPLine1 As String, <Out()> ByRef PPLine2 As String, <Out()> ByRef PPLine3 As String, <Out()> ByRef PPLine4 As String, <Out()> ByRef PPLine5 As String, <Out()> ByRef PPLine6 As String, <Out()> ByRef PPLine7 As String, <Out()> ByRef PPLine8 As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Eight separate 131-byte buffers, one per line. Each line is cut at its own first zero
        ' byte or at 130 bytes.
        Dim line1Bytes(130) As Byte
        Dim line2Bytes(130) As Byte
        Dim line3Bytes(130) As Byte
        Dim line4Bytes(130) As Byte
        Dim line5Bytes(130) As Byte
        Dim line6Bytes(130) As Byte
        Dim line7Bytes(130) As Byte
        Dim line8Bytes(130) As Byte
        ' All eight buffers are passed in one call, in order. They share one type, so swapping two
        ' arguments here would compile and silently swap the lines the caller receives.
        Dim result As Short = CndexLib.GetPartProgramLines_C(UserSession, Process, line1Bytes, line2Bytes, line3Bytes, line4Bytes, line5Bytes, line6Bytes, line7Bytes, line8Bytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            ' Each line is decoded on its own. A line whose first byte is zero gives an empty
            ' string without affecting the lines after it.
            PPLine1 = utf8Enc.GetString(line1Bytes, 0, ByteArrayLen(line1Bytes, 130))
            PPLine2 = utf8Enc.GetString(line2Bytes, 0, ByteArrayLen(line2Bytes, 130))
            PPLine3 = utf8Enc.GetString(line3Bytes, 0, ByteArrayLen(line3Bytes, 130))
            PPLine4 = utf8Enc.GetString(line4Bytes, 0, ByteArrayLen(line4Bytes, 130))
            PPLine5 = utf8Enc.GetString(line5Bytes, 0, ByteArrayLen(line5Bytes, 130))
            PPLine6 = utf8Enc.GetString(line6Bytes, 0, ByteArrayLen(line6Bytes, 130))
            PPLine7 = utf8Enc.GetString(line7Bytes, 0, ByteArrayLen(line7Bytes, 130))
            PPLine8 = utf8Enc.GetString(line8Bytes, 0, ByteArrayLen(line8Bytes, 130))
        End If
        Return result
    End Function

    ''' <summary>
    ''' pAxesNum travels both ways. AX_ORIG_NUM holds only blittable fields, so the caller's array
    ''' is pinned and filled in place.
    ''' </summary>
    Public Function GetAxOriginNum_C(ByVal UserSession As Short, ByVal Process As Short, ByRef pAxesNum As Short, <Out()> ByVal pAxOriginNum As AX_ORIG_NUM(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pAxesNum travels both ways, but the declaration gives pAxOriginNum no SizeParamIndex.
        ' The array length and pAxesNum are therefore related only by how the caller sets them.
        Return CndexLib.GetAxOriginNum_C8(UserSession, Process, pAxesNum, pAxOriginNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' A single Byte output, so the configuration number lies in 0 through 255.
    ''' </summary>
    Public Function GetProcessConfNum_C(ByVal UserSession As Short, <Out()> ByRef pProcessconfNum As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetProcessConfNum_C(UserSession, pProcessconfNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pNumAxes travels both ways. The four lists are passed as the caller allocated them; being
    ''' blittable arrays, they are pinned rather than copied.
    ''' </summary>
    Public Function GetAxesInfo3_C(ByVal UserSession As Short, ByVal AxisId As Short, ByRef pNumAxes As Short, ByVal pAxOwnerList As Short(), ByVal pAxNameList As Byte(), ByVal pAxType As Short(), ByVal pAxInterface As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pAxNameList is a Byte array while the other three lists are Short arrays. Each is pinned
        ' and sized only by the caller, and the four are passed in a fixed order that must match
        ' the declaration, since three share one type.
        Return CndexLib.GetAxesInfo3_C(UserSession, AxisId, pNumAxes, pAxOwnerList, pAxNameList, pAxType, pAxInterface, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The CndexLib declaration ties pEventData's length to MaxEvents through SizeParamIndex 1. The
    ''' caller allocates the array.
    ''' </summary>
    Public Function GetAvailableCustomEvents_C(ByVal UserSession As Short, ByVal MaxEvents As Short, <Out()> ByRef pNumEvents As Short, <Out()> ByVal pEventData As MONCUSTOMEVENTINFO(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' MaxEvents tells the declaration how many elements of pEventData to marshal, and
        ' pNumEvents is a separate output. The wrapper neither compares the two nor trims the
        ' array to pNumEvents.
        Return CndexLib.GetAvailableCustomEvents_C(UserSession, MaxEvents, pNumEvents, pEventData, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Takes no Process, unlike ReadPartProgramMsg_C and ReadErrMsg_C. Its buffer is 130 bytes, one
    ''' less than the part-program buffers, so the 129 in the decode limit is not interchangeable
    ''' with their 130.
    ''' </summary>
    Public Function ReadWarningMsg_C(ByVal UserSession As Short, <Out()> ByRef WarningMsg As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' 130 bytes, of which at most 129 are decoded.
        Dim msgBytes(129) As Byte
        result = CndexLib.ReadWarningMsg_C(UserSession, msgBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            WarningMsg = utf8Enc.GetString(msgBytes, 0, ByteArrayLen(msgBytes, 129))
        End If
        Return result
    End Function

    ''' <summary>
    ''' RecordNum is a Short in these four calls, which limits record numbers to 32767. The II calls
    ''' below take an Integer instead.
    ''' </summary>
    Public Function GetAxisTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As AXIS_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetAxisTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' AXIS_TABLE is the only one of these four records with an array field (riservati), which the
    ''' Out marshaling creates on return. TOOL_TABLE, OFFSET_TABLE and USER_TABLE hold only Doubles
    ''' and Shorts.
    ''' </summary>
    Public Function GetToolTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As TOOL_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetToolTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    Public Function GetOffsetTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As OFFSET_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetOffsetTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    Public Function GetUserTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As USER_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetUserTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Reads one field of one record instead of the whole record. Nothing here maps FieldNum to a
    ''' member of AXIS_TABLE or the other record structures, so the field numbering comes from
    ''' outside this class.
    ''' </summary>
    Public Function GetTabFieldDouble_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, <Out()> ByRef pValue As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetTabFieldDouble_C(UserSession, TableNum, RecordNum, FieldNum, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Short counterpart of GetTabFieldDouble_C. Picking the Double or the Short form for a given
    ''' field is the caller's choice and is not checked here.
    ''' </summary>
    Public Function GetTabFieldShort_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, <Out()> ByRef pValue As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetTabFieldShort_C(UserSession, TableNum, RecordNum, FieldNum, pValue, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' AXIS_TABLE contains an array, so the marshaler builds a native copy of the record. With the
    ''' In attribute that copy is not converted back, so the caller's record stays exactly as it was
    ''' passed.
    ''' </summary>
    Public Function SetAxisTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As AXIS_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetAxisTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    Public Function SetToolTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As TOOL_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetToolTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    Public Function SetOffsetTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As OFFSET_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetOffsetTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    Public Function SetUserTabRecord_C(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As USER_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetUserTabRecord_C8(UserSession, RecordNum, pRecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Writes one field without reading the record first. The wrapper sends only the single Value
    ''' together with its table, record and field numbers.
    ''' </summary>
    Public Function SetTabFieldDouble_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, ByVal Value As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetTabFieldDouble_C(UserSession, TableNum, RecordNum, FieldNum, Value, pErrClass, pErrNum)
    End Function

    Public Function SetTabFieldShort_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, ByVal Value As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetTabFieldShort_C(UserSession, TableNum, RecordNum, FieldNum, Value, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' SemStatus is a raw Short with no named values here. TabSemInfo_C below reads a status back
    ''' but takes no table number, unlike this call's TableNumv.
    ''' </summary>
    Public Function SetTabSem_C(ByVal UserSession As Short, ByVal TableNumv As Short, ByVal SemStatus As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetTabSem_C(UserSession, TableNumv, SemStatus, pErrClass, pErrNum)
    End Function

    Public Function TabSemInfo_C(ByVal UserSession As Short, <Out()> ByRef pSemStatus As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.TabSemInfo_C(UserSession, pSemStatus, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' StartIndex and StopIndex bound the search as Shorts, so indices above 32767 cannot be
    ''' expressed. TabSearchShort_C below adds a Mask that this Double search lacks.
    ''' </summary>
    Public Function TabSearchDouble_C(ByVal UserSession As Short, ByVal TabNum As Short, ByVal FieldNum As Short, ByVal StartIndex As Short, ByVal StopIndex As Short, ByVal Value As Double, <Out()> ByRef pMatchIndex As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.TabSearchDouble_C(UserSession, TabNum, FieldNum, StartIndex, StopIndex, Value, pMatchIndex, pErrClass, pErrNum)
    End Function

    Public Function TabSearchShort_C(ByVal UserSession As Short, ByVal TabNum As Short, ByVal FieldNum As Short, ByVal StartIndex As Short, ByVal StopIndex As Short, ByVal Value As Short, ByVal Mask As Short, <Out()> ByRef pMatchIndex As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.TabSearchShort_C(UserSession, TabNum, FieldNum, StartIndex, StopIndex, Value, Mask, pMatchIndex, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Takes only a table number, of the same Short type that LockTableII_C and UnLockTableII_C
    ''' use.
    ''' </summary>
    Public Function ResetSingleTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ResetSingleTableII_C(UserSession, TableNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' LockTableII_C and UnLockTableII_C are separate calls and Cndex tracks neither, so nothing
    ''' releases a lock on its own. A caller that locks a table must make sure the unlock also runs,
    ''' for instance in a Finally block, even when the work in between throws.
    ''' </summary>
    Public Function LockTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LockTableII_C(UserSession, TableNum, pErrClass, pErrNum)
    End Function

    Public Function UnLockTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.UnLockTableII_C(UserSession, TableNum, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' RecordNum is an Integer in the II calls. TOOL_TABLE_II's arrays are created by the Out
    ''' marshaling on return, so the record need not be allocated first.
    ''' </summary>
    Public Function GetToolTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As TOOL_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetToolTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    Public Function GetOffsetTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As OFFSET_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetOffsetTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    Public Function GetOriginTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As ORIGIN_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetOriginTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    Public Function GetUserTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As USER_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetUserTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' RecordBuff is ByVal in this wrapper but ByRef in the declaration, so the library receives
    ''' the address of the wrapper's own copy. The caller's variable is never changed by this call,
    ''' whatever the library does with that memory.
    ''' </summary>
    Public Function SetToolTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByVal RecordBuff As TOOL_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetToolTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    Public Function SetOffsetTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByVal RecordBuff As OFFSET_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetOffsetTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    Public Function SetOriginTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByVal RecordBuff As ORIGIN_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetOriginTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same ByVal-to-ByRef pattern as SetToolTabRecordII_C: the caller's USER_TABLE_II is copied
    ''' into the parameter before its address is passed.
    ''' </summary>
    Public Function SetUserTabRecordII_C(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByVal RecordBuff As USER_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.SetUserTabRecordII_C8(UserSession, RecordNum, RecordBuff, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' FileName reaches the library as UTF-16 through the LPWStr declaration in CndexLib.
    ''' </summary>
    Public Function SaveBackupMemory_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' FileName is sent as UTF-16, not converted to ASCII like the part-program names. A
        ' Nothing FileName is marshaled as a null pointer, not as an empty string.
        Return CndexLib.SaveBackupMemory_C(UserSession, FileName, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' RestoreMask is a raw Integer with no named values in this class. FileName goes out as
    ''' UTF-16, as in SaveBackupMemory_C.
    ''' </summary>
    Public Function RestoreBackupMemory_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, ByVal RestoreMask As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.RestoreBackupMemory_C(UserSession, FileName, RestoreMask, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The LPStr declaration converts pBuffer to the system ANSI code page. Characters that code
    ''' page lacks do not arrive unchanged.
    ''' </summary>
    Public Function BootDOSCmd_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPStr)> ByVal pBuffer As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootDOSCmd_C(UserSession, pBuffer, pErrClass, pErrNum)
    End Function

    Public Function BootDOSStatus_C(ByVal UserSession As Short, <Out()> ByRef pStatus As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.BootDOSStatus_C(UserSession, pStatus, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Two caller-allocated Integer arrays with no length argument, plus one Integer output. The
    ''' arrays are pinned and written in place, so their size is set only by the caller.
    ''' </summary>
    Public Function CheckHistory_C(ByVal UserSession As Short, <Out()> ByVal pThisBootMsgCounter As Integer(), <Out()> ByVal pAllBootMsgCounter As Integer(), <Out()> ByRef pThisBootID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CheckHistory_C(UserSession, pThisBootMsgCounter, pAllBootMsgCounter, pThisBootID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' FileType is a raw Integer. Each history reader below has its own record structure
    ''' (MSG_EMERGENCY, MSG_ERROR, MSG_LOGS and MSG_ANOMALY), but no constant here maps those to
    ''' FileType numbers.
    ''' </summary>
    Public Function ResetHistory_C(ByVal UserSession As Short, ByVal FileType As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ResetHistory_C(UserSession, FileType, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' ReadMode and RecNum are raw Integers. The record's FormatTxt comes back as raw bytes with no
    ''' decoding here, unlike ReadLogMsg_C, which turns its message into a string.
    ''' </summary>
    Public Function ReadHistoryEmergMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_EMERGENCY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadHistoryEmergMsg_C(UserSession, ReadMode, RecNum, pData, pErrClass, pErrNum)
    End Function

    Public Function ReadHistoryErrorMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_ERROR, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadHistoryErrorMsg_C(UserSession, ReadMode, RecNum, pData, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Has an extra NoHistory argument ahead of ReadMode that the other three history readers lack.
    ''' All four otherwise share the same ReadMode and RecNum pattern.
    ''' </summary>
    Public Function ReadHistoryLogMsg_C(ByVal UserSession As Short, ByVal NoHistory As Integer, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_LOGS, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadHistoryLogMsg_C(UserSession, NoHistory, ReadMode, RecNum, pData, pErrClass, pErrNum)
    End Function

    Public Function ReadHistoryAnomalyMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_ANOMALY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadHistoryAnomalyMsg_C(UserSession, ReadMode, RecNum, pData, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' ReadCurrentErrorMsg_C and ReadCurrentEmergMsg_C take a Process, while
    ''' ReadCurrentAnomalyMsg_C below takes none.
    ''' </summary>
    Public Function ReadCurrentErrorMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pData As MSG_ERROR, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadCurrentErrorMsg_C(UserSession, Process, pData, pErrClass, pErrNum)
    End Function

    Public Function ReadCurrentEmergMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pData As MSG_EMERGENCY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadCurrentEmergMsg_C(UserSession, Process, pData, pErrClass, pErrNum)
    End Function

    Public Function ReadCurrentAnomalyMsg_C(ByVal UserSession As Short, <Out()> ByRef pData As MSG_ANOMALY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadCurrentAnomalyMsg_C(UserSession, pData, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns two Shorts from one call and adds nothing. pNumMsgLog and pSysAnomaly are separate
    ''' outputs, and no relation between them is enforced here.
    ''' </summary>
    Public Function CheckLogMsg_C(ByVal UserSession As Short, <Out()> ByRef pNumMsgLog As Short, <Out()> ByRef pSysAnomaly As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CheckLogMsg_C(UserSession, pNumMsgLog, pSysAnomaly, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pStringColor reaches the library directly through its ByRef Short and does not depend on the
    ''' result test, while LogMsg is assigned only on success. MsgIndex is a raw Short.
    ''' </summary>
    Public Function ReadLogMsg_C(ByVal UserSession As Short, ByVal MsgIndex As Short, <Out()> ByRef pStringColor As Short, <Out()> ByRef LogMsg As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' 130 bytes, of which at most 129 are decoded into LogMsg.
        Dim msgBytes(129) As Byte
        Dim result As Short = CndexLib.ReadLogMsg_C(UserSession, MsgIndex, pStringColor, msgBytes, pErrClass, pErrNum)
        If result <> 0 Then
            Dim utf8Enc As New UTF8Encoding
            LogMsg = utf8Enc.GetString(msgBytes, 0, ByteArrayLen(msgBytes, 129))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Eight outputs: seven Shorts and one Integer (pOffDati). Most share the Short type, so the
    ''' argument order must match the declaration exactly; a swap would compile and deliver values
    ''' into the wrong variables.
    ''' </summary>
    Public Function ReadAnomalyMsg_C(ByVal UserSession As Short, <Out()> ByRef pCurLogEnv As Short, <Out()> ByRef pCurLogTask As Short, <Out()> ByRef pLevel As Short, <Out()> ByRef pModule As Short, <Out()> ByRef pErr As Short, <Out()> ByRef pActiveInt As Short, <Out()> ByRef pSegDati As Short, <Out()> ByRef pOffDati As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadAnomalyMsg_C(UserSession, pCurLogEnv, pCurLogTask, pLevel, pModule, pErr, pActiveInt, pSegDati, pOffDati, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The tick comes back as a Double with no unit conversion or scaling here.
    ''' </summary>
    Public Function GetSysTick_C(ByVal UserSession As Short, <Out()> ByRef pSysTick As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetSysTick_C(UserSession, pSysTick, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Data is passed through as the caller allocated it, and DataLen travels both ways, being
    ''' ByRef without Out.
    ''' </summary>
    Public Function CANReadSDO_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Index As Short, ByVal subIndex As Byte, ByVal Timeout As Short, ByVal Sync As Byte, ByVal Data As Byte(), ByRef DataLen As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Index is a signed Short, so a value such as &H8000 (32768) has to be passed as -32768,
        ' its two's-complement form. idNode and subIndex are Bytes, limited to 0 through 255.
        Return CndexLib.CANReadSDO_C(UserSession, DevNum, idNode, Index, subIndex, Timeout, Sync, Data, DataLen, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Same signature as CANReadSDO_C: Data is pinned and DataLen still travels both ways.
    ''' </summary>
    Public Function CANWriteSDO_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Index As Short, ByVal subIndex As Byte, ByVal Timeout As Short, ByVal Sync As Byte, ByVal Data As Byte(), ByRef DataLen As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANWriteSDO_C(UserSession, DevNum, idNode, Index, subIndex, Timeout, Sync, Data, DataLen, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Timeout is a Short and Sync a Byte in every CAN call that has them, so their ranges are
    ''' -32768 through 32767 and 0 through 255.
    ''' </summary>
    Public Function CANNMT_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Cmd As Short, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANNMT_C(UserSession, DevNum, idNode, Cmd, Timeout, Sync, pErrClass, pErrNum)
    End Function

    Public Function CANSync_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANSync_C(UserSession, DevNum, Timeout, Sync, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Seven Short parameters follow the session in a row. Since they share a type, a swapped
    ''' argument compiles and is sent as is.
    ''' </summary>
    Public Function CANInit_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal TickNr As Short, ByVal Inp1 As Short, ByVal Inp2 As Short, ByVal Out1 As Short, ByVal Out2 As Short, ByVal OffsDiagn As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANInit_C(UserSession, DevNum, TickNr, Inp1, Inp2, Out1, Out2, OffsDiagn, pErrClass, pErrNum)
    End Function

    Public Function CANGetEmergency_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef NodeStatus As Short, <Out()> ByRef AddInfo As Short, <Out()> ByRef ProfNum As Short, <Out()> ByRef NodeStateNG As Short, <Out()> ByRef ActualErr As Short, <Out()> ByRef EmcyLen As Short, <Out()> ByRef EmcyData As EMCY_TYPE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Six Short outputs plus one EMCY_TYPE. EmcyLen is returned beside EmcyData without the
        ' wrapper checking one against the other.
        Return CndexLib.CANGetEmergency_C8(UserSession, DevNum, idNode, Timeout, Sync, NodeStatus, AddInfo, ProfNum, NodeStateNG, ActualErr, EmcyLen, EmcyData, pErrClass, pErrNum)
    End Function

    Public Function CANBoard_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANBoard_C(UserSession, DevNum, Cmd, pErrClass, pErrNum)
    End Function

    Public Function CANConsoleCfg_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal InpOffs As Short, ByVal OutOffs As Short, ByVal TimeOut As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.CANConsoleCfg_C(UserSession, DevNum, idNode, InpOffs, OutOffs, TimeOut, Sync, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' UnmanagedType.Bool sends a 4-byte value: 1 for True and 0 for False.
    ''' </summary>
    Public Function MonOpenChannel_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.Bool)> ByVal bSynchronized As Boolean, <Out()> ByRef pChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' The pChannelID returned is the ChannelID that the other Mon calls take, just as
        ' OpenSession_C's number feeds every UserSession.
        Return CndexLib.MonOpenChannel_C(UserSession, bSynchronized, pChannelID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' No channel state is kept in Cndex, so closing releases nothing on this side. The caller
    ''' should stop using its ChannelID afterwards.
    ''' </summary>
    Public Function MonCloseChannel_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonCloseChannel_C(UserSession, ChannelID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' VarDescr is passed by value and pVariableID is ByRef. The variable ID returned is the
    ''' VariableID taken by MonDeleteVariable_C, MonActivateTrigger_C and MonGetVariable_C.
    ''' </summary>
    Public Function MonAddVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VarDescr As MON_VAR_DESCR, ByRef pVariableID As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonAddVariable_C(UserSession, ChannelID, VarDescr, pVariableID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' An alternative to MonAddVariable_C that names the variable by AxisID and VariableCode plus a
    ''' sampling time, instead of a MON_VAR_DESCR. It yields a VariableID the same way.
    ''' </summary>
    Public Function MonAddAxisVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal AxisID As Short, ByVal VariableCode As Short, ByVal SamplingTime As Double, <Out()> ByRef pVariableID As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonAddAxisVariable_C(UserSession, ChannelID, AxisID, VariableCode, SamplingTime, pVariableID, pErrClass, pErrNum)
    End Function

    Public Function MonDeleteVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonDeleteVariable_C(UserSession, ChannelID, VariableID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' MonStartSampling_C and MonStopSampling_C are separate calls, and no sampling state is kept
    ''' here.
    ''' </summary>
    Public Function MonStartSampling_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonStartSampling_C(UserSession, ChannelID, pErrClass, pErrNum)
    End Function

    Public Function MonStopSampling_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonStopSampling_C(UserSession, ChannelID, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' PreTriggerWindow is a Visual Basic Long, which is 64 bits wide.
    ''' </summary>
    Public Function MonActivateTrigger_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, ByVal TriggerType As Short, ByVal Threshold As Double, ByVal PreTriggerWindow As Long, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Threshold is a Double and TriggerType a raw Short with no named values in this class.
        Return CndexLib.MonActivateTrigger_C(UserSession, ChannelID, VariableID, TriggerType, Threshold, PreTriggerWindow, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pTimeBuffer holds 64-bit Long values. Both buffers are allocated by the caller and passed
    ''' through unchanged.
    ''' </summary>
    Public Function MonGetVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, ByVal MaxSamples As Short, <Out()> ByRef pNumSampleRead As Short, ByVal pDataBuffer As Double(), ByVal pTimeBuffer As Long(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pNumSampleRead is Out here, while MonGetSynchronizedData_C passes it ByRef in both
        ' directions. The two buffers travel without lengths; only MaxSamples goes with them.
        Return CndexLib.MonGetVariable_C(UserSession, ChannelID, VariableID, MaxSamples, pNumSampleRead, pDataBuffer, pTimeBuffer, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Reads several variables at once: NumVar and the VarID array name them, and the shared data
    ''' and time buffers receive the samples. This class does not state how samples of different
    ''' variables are laid out in those buffers.
    ''' </summary>
    Public Function MonGetSynchronizedData_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal NumVar As Short, ByVal VarID As Short(), ByVal MaxSamples As Short, ByRef pNumSampleRead As Short, ByVal pDataBuffer As Double(), ByVal pTimeBuffer As Long(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonGetSynchronizedData_C(UserSession, ChannelID, NumVar, VarID, MaxSamples, pNumSampleRead, pDataBuffer, pTimeBuffer, pErrClass, pErrNum)
    End Function

    Public Function MonGetDebugInfo_C(ByVal UserSession As Short, ByRef pDbgInfo As MON_DEBUG_INFO, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.MonGetDebugInfo_C(UserSession, pDbgInfo, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' LogFS calls send their strings as UTF-16 through LPWStr, so text outside ASCII reaches the
    ''' library unchanged. The part-program and DNC calls above instead send ASCII bytes. This call
    ''' takes target names instead of a UserSession.
    ''' </summary>
    Public Function LogFSTransferFileW_C(ByVal SourceTargetName As String, ByVal SourceFilePath As String, ByVal DestTargetName As String, ByVal DestFilePath As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Four strings, two target names and two paths, are each marshaled as their own
        ' null-terminated UTF-16 string.
        Return CndexLib.LogFSTransferFileW_C(SourceTargetName, SourceFilePath, DestTargetName, DestFilePath, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Unlike the other LogFS calls, the password goes out as ASCII bytes with a trailing zero, so
    ''' any character above 127 arrives as '?'.
    ''' </summary>
    Public Function LogFSSetSecurityLevel_C(ByVal UserSession As Short, ByVal Password As String, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pOldSecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim passwordBytes As Byte() = asciiEnc.GetBytes(Password & Convert.ToChar(0))
        ' pOldSecurityLevel arrives as a SECURITY_LEVEL_C. An enum variable can hold numbers
        ' outside its members, so a 0 or a 7 returned here is still a valid value of the type, and
        ' code that compares it should expect such numbers.
        Return CndexLib.LogFSSetSecurityLevel_C(UserSession, passwordBytes, SecurityLevel, pOldSecurityLevel, pErrClass, pErrNum)
    End Function

    Public Function LogFSGetSecurityLevel_C(ByVal UserSession As Short, <Out()> ByRef pSecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Same enum output as pOldSecurityLevel above; an undeclared number passes through
        ' unchanged.
        Return CndexLib.LogFSGetSecurityLevel_C(UserSession, pSecurityLevel, pErrClass, pErrNum)
    End Function

    Public Function LogFSLongFileNames_C(ByVal UserSession As Short, <Out()> ByRef pUseLongFileNames As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSLongFileNames_C(UserSession, pUseLongFileNames, pErrClass, pErrNum)
    End Function

    Public Function LogFSReloadDriveList_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSReloadDriveList_C(UserSession, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns two separate counts. The list calls below each return one name per index, so listing
    ''' drives means calling the matching call once per index.
    ''' </summary>
    Public Function LogFSGetNumDrive_C(ByVal UserSession As Short, <Out()> ByRef pNumHiddenDrive As Short, <Out()> ByRef pNumUserDrive As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSGetNumDrive_C(UserSession, pNumHiddenDrive, pNumUserDrive, pErrClass, pErrNum)
    End Function

    Public Function LogFSGetHiddenDriveList_C(ByVal UserSession As Short, <Out()> ByRef DriveName As String, ByVal index As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Capacity of 256 UTF-16 characters. The library writes the name into it as a wide string,
        ' and ToString stops at the terminator it writes.
        Dim nameBuilder As New StringBuilder(256)
        ' index comes after DriveName here, unlike most calls, where inputs come before outputs.
        result = CndexLib.LogFSGetHiddenDriveList_C(UserSession, nameBuilder, index, pErrClass, pErrNum)
        If result <> 0 Then
            DriveName = nameBuilder.ToString()
        End If
        Return result
    End Function

    Public Function LogFSGetDriveList_C(ByVal UserSession As Short, <Out()> ByRef DriveName As String, ByVal index As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Same 256-character capacity as the hidden-drive call; only the entry point differs.
        Dim nameBuilder As New StringBuilder(256)
        result = CndexLib.LogFSGetDriveList_C(UserSession, nameBuilder, index, pErrClass, pErrNum)
        If result <> 0 Then
            DriveName = nameBuilder.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Temporary is an Integer and SecurityLevel an enum. Both strings go out as UTF-16 through the
    ''' declaration's LPWStr.
    ''' </summary>
    Public Function LogFSAddDrive_C(ByVal UserSession As Short, ByVal DriveName As String, ByVal PathName As String, ByVal Temporary As Integer, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSAddDrive_C(UserSession, DriveName, PathName, Temporary, SecurityLevel, pErrClass, pErrNum)
    End Function

    Public Function LogFSGetDrivePath_C(ByVal UserSession As Short, ByVal DriveName As String, <Out()> ByRef DrivePath As String, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim result As Short
        ' Same 256-character wide buffer as the drive-list calls, filled with the drive's path.
        Dim pathBuilder As New StringBuilder(256)
        result = CndexLib.LogFSGetDrivePath_C(UserSession, DriveName, pathBuilder, SecurityLevel, pErrClass, pErrNum)
        If result <> 0 Then
            DrivePath = pathBuilder.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Takes a drive name and a security level, like LogFSAddDrive_C, but no path.
    ''' </summary>
    Public Function LogFSRemoveDrive_C(ByVal UserSession As Short, ByVal DriveName As String, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSRemoveDrive_C(UserSession, DriveName, SecurityLevel, pErrClass, pErrNum)
    End Function

    Public Function LogFSCreateDir_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSCreateDir_C(UserSession, PathName, pErrClass, pErrNum)
    End Function

    Public Function LogFSCreateFile_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSCreateFile_C(UserSession, PathName, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pSize is a signed 32-bit Integer, so sizes above 2147483647 bytes cannot be shown as
    ''' positive here. FILE_FIND_DATA instead splits a size across two fields.
    ''' </summary>
    Public Function LogFSGetFileSize_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pSize As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSGetFileSize_C(UserSession, PathName, pSize, pErrClass, pErrNum)
    End Function

    Public Function LogFSGetFileAttrib_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pAttrib As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSGetFileAttrib_C(UserSession, PathName, pAttrib, pErrClass, pErrNum)
    End Function

    Public Function LogFSSetFileAttrib_C(ByVal UserSession As Short, ByVal PathName As String, ByVal Attrib As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSSetFileAttrib_C(UserSession, PathName, Attrib, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Takes two Integers, Add and Remove, where LogFSSetFileAttrib_C takes one Attrib. None of the
    ''' three attribute calls names any attribute bits.
    ''' </summary>
    Public Function LogFSChangeFileAttrib_C(ByVal UserSession As Short, ByVal PathName As String, ByVal Add As Integer, ByVal Remove As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSChangeFileAttrib_C(UserSession, PathName, Add, Remove, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' The finder number returned in pHFinder is the hFinder argument that LogFSFindNext_C and
    ''' LogFSFindClose_C take.
    ''' </summary>
    Public Function LogFSFindFirst_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pFindData As FILE_FIND_DATA, <Out()> ByRef pHFinder As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' A search is FindFirst, then FindNext with the returned hFinder, then FindClose. Cndex
        ' never closes a finder on its own, so a caller that stops early still has to call
        ' LogFSFindClose_C.
        Return CndexLib.LogFSFindFirst_C8(UserSession, PathName, pFindData, pHFinder, pErrClass, pErrNum)
    End Function

    Public Function LogFSFindNext_C(ByVal UserSession As Short, <Out()> ByRef pFindData As FILE_FIND_DATA, ByVal hFinder As Integer, <Out()> ByRef pFound As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pFound is a separate Integer from the result, so a successful call and whether an entry
        ' was found are two different outputs.
        Return CndexLib.LogFSFindNext_C8(UserSession, pFindData, hFinder, pFound, pErrClass, pErrNum)
    End Function

    Public Function LogFSFindClose_C(ByVal UserSession As Short, ByVal hFinder As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSFindClose_C(UserSession, hFinder, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Takes the directory and the file name as two strings, unlike LogFSRemoveDir_C, which takes
    ''' one path.
    ''' </summary>
    Public Function LogFSRemoveFile_C(ByVal UserSession As Short, ByVal PathName As String, ByVal FileName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSRemoveFile_C(UserSession, PathName, FileName, pErrClass, pErrNum)
    End Function

    Public Function LogFSRemoveDir_C(ByVal UserSession As Short, ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSRemoveDir_C(UserSession, PathName, pErrClass, pErrNum)
    End Function

    Public Function LogFSRename_C(ByVal UserSession As Short, ByVal PathName As String, ByVal NewPathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSRename_C(UserSession, PathName, NewPathName, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' FailIfExists is an Integer rather than a Boolean and is passed as given.
    ''' </summary>
    Public Function LogFSCopyFile_C(ByVal UserSession As Short, ByVal PathName As String, ByVal NewPathName As String, ByVal FailIfExists As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.LogFSCopyFile_C(UserSession, PathName, NewPathName, FailIfExists, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pBuffer is passed through as the caller allocated it. The declaration ties its length to
    ''' ItemCounter through SizeParamIndex 3.
    ''' </summary>
    Public Function LogFSGetInfo_C(ByVal UserSession As Short, ByVal PathName As String, ByVal Command As Short, ByVal ItemCounter As Integer, <Out()> ByRef pBuffer As Integer(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pBuffer is ByRef in this wrapper but ByVal in the declaration, so only the array's
        ' contents can change, never the caller's reference. Command is a raw Short with no named
        ' values.
        Return CndexLib.LogFSGetInfo_C(UserSession, PathName, Command, ItemCounter, pBuffer, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' DncInit_C, DncData_C, DncEof_C and DncStop_C all take the same Process. Nothing here checks
    ''' that DncInit_C came first or that DncData_C follows it, since Cndex keeps no state.
    ''' </summary>
    Public Function DncInit_C(ByVal UserSession As Short, ByVal Process As Short, ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim pathBytes As Byte() = asciiEnc.GetBytes(PathName & Convert.ToChar(0))
        Return CndexLib.DncInit_C(UserSession, Process, pathBytes, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Each call sends one string as ASCII plus a zero byte. "G1 X10" becomes 7 bytes: six
    ''' characters and the terminator.
    ''' </summary>
    Public Function DncData_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pData As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim dataBytes As Byte() = asciiEnc.GetBytes(pData & Convert.ToChar(0))
        Return CndexLib.DncData_C(UserSession, Process, dataBytes, pErrClass, pErrNum)
    End Function

    Public Function DncEof_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.DncEof_C(UserSession, Process, pErrClass, pErrNum)
    End Function

    Public Function DncStop_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.DncStop_C(UserSession, Process, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Sends a path as ASCII, four Short selectors (WriteMode, Sheet, Line, Column), NumVar and a
    ''' pinned Double array. NumVar is not derived from pData.Length.
    ''' </summary>
    Public Function LoadPTech_C(ByVal UserSession As Short, ByVal Process As Short, ByVal PPPathName As String, ByVal WriteMode As Short, ByVal Sheet As Short, ByVal Line As Short, ByVal Column As Short, ByVal NumVar As Short, ByVal pData As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim pathBytes As Byte() = asciiEnc.GetBytes(PPPathName & Convert.ToChar(0))
        Return CndexLib.LoadPTech_C(UserSession, Process, pathBytes, WriteMode, Sheet, Line, Column, NumVar, pData, pErrClass, pErrNum)
    End Function

    Public Function ManagePartProgram_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, ByVal PPPath As String, <Out()> ByRef ErrString As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Dim asciiEnc As New ASCIIEncoding
        Dim pathBytes As Byte() = asciiEnc.GetBytes(PPPath & Convert.ToChar(0))
        ' 185 bytes; only the first 184 are decoded below.
        Dim errBytes(184) As Byte
        ' errBytes is a new array, so all 185 bytes start at zero. Any byte the library does not
        ' overwrite is still zero when it is decoded.
        Dim result As Short = CndexLib.ManagePartProgram_C(UserSession, Process, Mode, pathBytes, errBytes, pErrClass, pErrNum)
        ' Unlike the other text wrappers, ErrString is assigned whatever the result, so a failed
        ' call still returns the library's text.
        Dim utf8Enc As New UTF8Encoding
        ' The count 184 is fixed, so GetString decodes the whole region even past a zero byte.
        ' Trailing zeros become Chr(0) characters until the next step removes them.
        Dim errText As String = utf8Enc.GetString(errBytes, 0, 184)
        ' TrimEnd strips only trailing zero bytes, so anything after an inner zero stays in the
        ' string. A buffer the library leaves untouched gives an empty string.
        ErrString = errText.TrimEnd(Chr(0))
        Return result
    End Function

    ''' <summary>
    ''' Returns three Integers named Ind1 to Ind3; the wrapper gives them no meaning of its own.
    ''' </summary>
    Public Function GetPTechSizes_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef Ind1 As Integer, <Out()> ByRef Ind2 As Integer, <Out()> ByRef Ind3 As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetPTechSizes_C(UserSession, Process, Ind1, Ind2, Ind3, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Request is a single Byte. MarkerName and PPname come back as raw bytes, and decoding them is
    ''' left to the caller.
    ''' </summary>
    Public Function GetMarkerInfo_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Request As Byte, <Out()> ByRef MarkerInfo As MARKER_INFO, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GetMarkerInfo_C(UserSession, Process, Request, MarkerInfo, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' According to the notes on the declaration, the library copies Length bytes to pBuffer +
    ''' Offset, so pBuffer must hold Offset + Length bytes. With Offset 10 and Length 4 it needs 14
    ''' bytes, and pBufferLength comes back as 14.
    ''' </summary>
    Public Function GRead_C(ByVal UserSession As Short, ByVal MemId As Short, ByVal Offset As Short, ByVal Length As Short, ByVal pBuffer As Byte(), ByRef pBufferLength As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' pBufferLength is ByRef with no Out attribute, so the caller's current value is also
        ' sent. pBuffer is pinned.
        Return CndexLib.GRead_C(UserSession, MemId, Offset, Length, pBuffer, pBufferLength, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Data is taken from pBuffer + Offset, not from the start. With Offset 10 and Length 4, bytes
    ''' 10 through 13 are written.
    ''' </summary>
    Public Function GWrite_C(ByVal UserSession As Short, ByVal MemId As Short, ByVal Offset As Short, ByVal Length As Short, ByVal pBuffer As Byte(), ByRef pBufferLength As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.GWrite_C(UserSession, MemId, Offset, Length, pBuffer, pBufferLength, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' pArray's length is tied to ArraySize through SizeParamIndex 1. The count of definitions
    ''' comes back separately in pDefinitionCnt.
    ''' </summary>
    Public Function ReadRemapDefinitions_C(ByVal UserSession As Short, ByVal ArraySize As Integer, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pArray As REMAP_DEF(), ByVal Type As Integer, <Out()> ByRef pDefinitionCnt As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        Return CndexLib.ReadRemapDefinitions_C(UserSession, ArraySize, pArray, Type, pDefinitionCnt, pErrClass, pErrNum)
    End Function

    Public Function WriteRemapDefinitions_C(ByVal UserSession As Short, ByVal ArraySize As Integer, <[In](), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pArray As REMAP_DEF(), ByVal Type As Integer, ByVal Mode As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        ' Type and Mode are raw Integers with no named values here. pArray should hold at least
        ' ArraySize elements, the count that SizeParamIndex 1 names.
        Return CndexLib.WriteRemapDefinitions_C(UserSession, ArraySize, pArray, Type, Mode, pErrClass, pErrNum)
    End Function

    ''' <summary>
    ''' Returns the index of the first zero byte among the first Size bytes, or Size when none of
    ''' them is zero. The result is the number of bytes to decode as text. For the bytes 72, 105, 0,
    ''' 33 with Size 4 it returns 2, and with Size 0 it returns 0. Size must not exceed the array
    ''' length, or the scan indexes past the end and throws.
    ''' </summary>
    Public Function ByteArrayLen(ByRef Array As Byte(), ByVal Size As Integer) As Integer
        ' i is a Short, so the scan can cover Size values up to 32767. ReadVarText_C's Size is
        ' itself a Short, and every fixed limit in this class is 256 or less.
        Dim i As Short
        For i = 0 To Size - 1
            ' With Size 0 the loop does not run, so the array is never read; even a Nothing array
            ' then gives 0.
            If Array(i) = 0 Then
                Return i
            End If
        Next
        Return Size
    End Function

    ''' <summary>
    ''' Same scan over 16-bit elements: the count of words before the first zero, capped at Size.
    ''' For 80, 0, 5 with Size 3 it returns 1.
    ''' </summary>
    Public Function WordArrayLen(ByRef Array As Short(), ByVal Size As Integer) As Integer
        ' With Size 260 for cFileName, the loop reads at most 260 elements, and a name with no
        ' zero word returns 260.
        Dim i As Short
        For i = 0 To Size - 1
            If Array(i) = 0 Then
                Return i
            End If
        Next
        Return Size
    End Function

    ' *************************************************
    ' Dichiarazione funzioni della DLL 
    ' *************************************************
    Private Class CndexLib
        ''' <summary>
        ''' These are private raw declarations; callers use the Cndex wrappers instead. Byte, Short,
        ''' Integer and Double arrays are blittable, so they are pinned for the call and the library
        ''' writes straight into the caller's memory.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="OpenSession_C")>
        Public Shared Function OpenSession_C(<[In]()> ByVal RemoteName As Byte(), <Out()> ByRef pUserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Only EntryPoint, plus CharSet on the three StringBuilder calls, is set on these imports.
        ''' Each one therefore uses the default Winapi calling convention, which is stdcall on
        ''' 32-bit Windows.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="CloseSession_C")>
        Public Shared Function CloseSession_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetCodeNumber_C")>
        Public Shared Function GetCodeNumber_C(ByVal UserSession As Short, <Out()> ByVal pCodeNumber As Byte(), <Out()> ByVal pSwVersion As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetOptions_C")>
        Public Shared Function GetOptions_C(ByVal UserSession As Short, <Out()> ByVal pOption As Byte(), <Out()> ByVal pSecurLevel As Byte(), <Out()> ByVal pSwVersion As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetDateTime_C")>
        Public Shared Function GetDateTime_C(ByVal UserSession As Short, <Out()> ByRef pYear As Short, <Out()> ByRef pMonth As Short, <Out()> ByRef pDay As Short, <Out()> ByRef pHour As Short, <Out()> ByRef pMinute As Short, <Out()> ByRef pSecond As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetDateTime_C")>
        Public Shared Function SetDateTime_C(ByVal UserSession As Short, ByVal Year As Short, ByVal Month As Short, ByVal Day As Short, ByVal Hour As Short, ByVal Minute As Short, ByVal Second As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="PPInsertName_C")>
        Public Shared Function PPInsertName_C(ByVal UserSession As Short, ByVal LogicalName As Byte(), ByVal LogicalExt As Byte(), ByVal LogicalDir As Short, ByVal PhysicalName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="PPDeleteName_C")>
        Public Shared Function PPDeleteName_C(ByVal UserSession As Short, ByVal LogicalName As Byte(), ByVal LogicalExt As Byte(), ByVal LogicalDir As Short, <Out()> ByRef NumberOfNamesDeleted As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="PPGetLogicalName_C")>
        Public Shared Function PPGetLogicalName_C(ByVal UserSession As Short, ByVal PhysicalName As Byte(), <Out()> ByVal LogicalName As Byte(), <Out()> ByVal LogicalExt As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="PPGetPhysicalName_C")>
        Public Shared Function PPGetPhysicalName_C(ByVal UserSession As Short, ByVal LogicalName As Byte(), ByVal LogicalExt As Byte(), ByVal LogicalDir As Short, <Out()> ByVal PhysicalName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="PPGetLogicalDir_C")>
        Public Shared Function PPGetLogicalDir_C(ByVal UserSession As Short, ByVal LogicalName As Byte(), ByVal LogicalExt As Byte(), <Out()> ByRef LogicalDir As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="PPUpdate_C")>
        Public Shared Function PPUpdate_C(ByVal UserSession As Short, ByVal LogicalName As Byte(), ByVal LogicalExt As Byte(), ByVal LogicalDir As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="ReadVarWord_C")>
        Public Shared Function ReadVarWord_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadVarDouble_C")>
        Public Shared Function ReadVarDouble_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="WriteVarWord_C")>
        Public Shared Function WriteVarWord_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="WriteVarWordBit_C")>
        Public Shared Function WriteVarWordBit_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal BitIndex As Short, ByVal BitValue As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="WriteVarDouble_C")>
        Public Shared Function WriteVarDouble_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal NumVar As Short, ByVal pValue As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Size is the same Short the wrapper used to size the buffer, so the library receives a
        ''' length one less than the array's Size + 1 bytes.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ReadVarText_C")>
        Public Shared Function ReadVarText_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal Size As Short, <Out()> ByVal Text As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Len and Text are independent here too: only Len is sent, never the byte array's own
        ''' length.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="WriteVarText_C")>
        Public Shared Function WriteVarText_C(ByVal UserSession As Short, ByVal Code As Short, ByVal Process As Short, ByVal Index As Short, ByVal Len As Short, ByVal Text As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="BootPhaseEnquiry_C")>
        Public Shared Function BootPhaseEnquiry_C(ByVal UserSession As Short, <Out()> ByRef pPhase As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootReboot_C")>
        Public Shared Function BootReboot_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootShutDown_C")>
        Public Shared Function BootShutDown_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootMode_C")>
        Public Shared Function BootMode_C(ByVal UserSession As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootStatus_C")>
        Public Shared Function BootStatus_C(ByVal UserSession As Short, <Out()> ByRef pPhase As Short, <Out()> ByRef pAckGo As Short, <Out()> ByRef pEndSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootAckGo_C")>
        Public Shared Function BootAckGo_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootEnterServer_C")>
        Public Shared Function BootEnterServer_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootLeaveServer_C")>
        Public Shared Function BootLeaveServer_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' The three arrays have no Out attribute. As blittable arrays they are pinned, so the
        ''' library's writes still reach the caller's memory.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetHWKey_C")>
        Public Shared Function GetHWKey_C(ByVal UserSession As Short, ByVal pHwKey As Byte(), ByVal pSecurLevel As Byte(), ByVal pRelease As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="Cycle_C")>
        Public Shared Function Cycle_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SyncroCycle_C")>
        Public Shared Function SyncroCycle_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="Reset_C")>
        Public Shared Function Reset_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="Hold_C")>
        Public Shared Function Hold_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="SetFeedManOver_C")>
        Public Shared Function SetFeedManOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedManOver As Short, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetManMovDirection_C")>
        Public Shared Function SetManMovDirection_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetFeedRateOver_C")>
        Public Shared Function SetFeedRateOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedRateOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetFeedRapidOver_C")>
        Public Shared Function SetFeedRapidOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal FeedRapidOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetSpeedRateOver_C")>
        Public Shared Function SetSpeedRateOver_C(ByVal UserSession As Short, ByVal Process As Short, ByVal SpeedRateOver As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="SetMdiString_C")>
        Public Shared Function SetMdiString_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pMdiString As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetProcessMode_C")>
        Public Shared Function SetProcessMode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SelectProcess_C")>
        Public Shared Function SelectProcess_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetSelectedProcess_C")>
        Public Shared Function GetSelectedProcess_C(ByVal UserSession As Short, <Out()> ByRef pProcNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SelectProcAxis_C")>
        Public Shared Function SelectProcAxis_C(ByVal UserSession As Short, ByVal Process As Short, ByVal AxisName As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SelectPartProgram_C")>
        Public Shared Function SelectPartProgram_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pPPName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SelectPartProgramFromDrive_C")>
        Public Shared Function SelectPartProgramFromDrive_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pPPName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' SizeParamIndex counts parameters from zero, so 4 is pNumAxis.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetAxesPosition_C8")>
        Public Shared Function GetAxesPosition_C8(ByVal UserSession As Short, ByVal Process As Short, ByVal AxisName As Byte, ByVal Selector As Short, ByRef pNumAxis As Short, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> ByVal pIntPos As GETINTDATA(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Every entry point here that ends in _C8 takes a structure or an array of structures,
        ''' though not every structure call uses a _C8 name. The wrappers drop the 8 from their own
        ''' names.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetNcInfo1_C8")>
        Public Shared Function GetNcInfo1_C8(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pGetInfo As GETINFO1DATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetNcInfo2_C8")>
        Public Shared Function GetNcInfo2_C8(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pGetInfo As GETINFO2DATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Both output buffers are pinned Byte arrays, and their 35-byte size comes from the
        ''' wrapper.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetToolNames_C")>
        Public Shared Function GetToolNames_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByVal pTool As Byte(), <Out()> ByVal pProgTool As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetProcessStatus_C8")>
        Public Shared Function GetProcessStatus_C8(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pProcStat As PROCDATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetBlkNum_C8")>
        Public Shared Function GetBlkNum_C8(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef lpGetBlkNum As GETBLKNUMDATA, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="AxesRef_C")>
        Public Shared Function AxesRef_C(ByVal UserSession As Short, ByVal Process As Short, ByVal NumAx As Short, ByVal pAxisName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetVarJOG_C")>
        Public Shared Function GetVarJOG_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pValue As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetVarRCM_C")>
        Public Shared Function GetVarRCM_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pValue As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetVarJOG_C")>
        Public Shared Function SetVarJOG_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Value As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetVarUAS_C")>
        Public Shared Function SetVarUAS_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetVarRCM_C")>
        Public Shared Function SetVarRCM_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' Its arrays make ERR_MSG non-blittable, so the marshaler builds a native copy for the
        ''' call and converts it into a new managed structure afterwards.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ReadErrMsg_C8")>
        Public Shared Function ReadErrMsg_C8(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pSysErrMsg As ERR_MSG, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadPartProgramMsg_C")>
        Public Shared Function ReadPartProgramMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByVal pPartProgramMsg As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetGCode_C")>
        Public Shared Function GetGCode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pGCode As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetMCode_C")>
        Public Shared Function GetMCode_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pMCode As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SkipPProgBlock_C")>
        Public Shared Function SkipPProgBlock_C(ByVal UserSession As Short, ByVal Process As Short, ByVal NumOfBlocks As Integer, ByVal Direction As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="Ese_C")>
        Public Shared Function Ese_C(ByVal UserSession As Short, ByVal Process As Short, ByVal BlockNum As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetActivePartProgram_C")>
        Public Shared Function GetActivePartProgram_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pLevel As Short, <Out()> ByVal pMain As Byte(), <Out()> ByVal pSub As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetPartProgramLines_C")>
        Public Shared Function GetPartProgramLines_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByVal pPPLine1 As Byte(), <Out()> ByVal pPPLine2 As Byte(), <Out()> ByVal pPPLine3 As Byte(), <Out()> ByVal pPPLine4 As Byte(), <Out()> ByVal pPPLine5 As Byte(), <Out()> ByVal pPPLine6 As Byte(), <Out()> ByVal pPPLine7 As Byte(), <Out()> ByVal pPPLine8 As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' There is no SizeParamIndex here, unlike GetAxesPosition_C8, so pAxesNum does not tell
        ''' the marshaler the array length.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetAxOriginNum_C8")>
        Public Shared Function GetAxOriginNum_C8(ByVal UserSession As Short, ByVal Process As Short, ByRef pAxesNum As Short, <Out()> ByVal pAxOriginNum As AX_ORIG_NUM(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Windows file names ignore case, so Cndexlink.dll resolves to the same module as
        ''' CndexLink.dll.
        ''' </summary>
        <DllImport("Cndexlink.dll", EntryPoint:="GetProcessConfNum_C")>
        Public Shared Function GetProcessConfNum_C(ByVal UserSession As Short, <Out()> ByRef pProcessconfNum As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' SizeParamIndex 1 is MaxEvents.
        ''' </summary>
        <DllImport("Cndexlink.dll", EntryPoint:="GetAvailableCustomEvents_C")>
        Public Shared Function GetAvailableCustomEvents_C(ByVal UserSession As Short, ByVal MaxEvents As Short, <Out()> ByRef pNumEvents As Short, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pEventData As MONCUSTOMEVENTINFO(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("Cndexlink.dll", EntryPoint:="GetAxesInfo3_C")>
        Public Shared Function GetAxesInfo3_C(ByVal UserSession As Short, ByVal AxisId As Short, ByRef pNumAxes As Short, ByVal pAxOwnerList As Short(), ByVal pAxNameList As Byte(), ByVal pAxType As Short(), ByVal pAxInterface As Short(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadWarningMsg_C")>
        Public Shared Function ReadWarningMsg_C(ByVal UserSession As Short, <Out()> ByVal pWarningMsg As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetAxisTabRecord_C8")>
        Public Shared Function GetAxisTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As AXIS_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetToolTabRecord_C8")>
        Public Shared Function GetToolTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As TOOL_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetOffsetTabRecord_C8")>
        Public Shared Function GetOffsetTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As OFFSET_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetUserTabRecord_C8")>
        Public Shared Function GetUserTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <Out()> ByRef pRecordBuff As USER_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetTabFieldDouble_C")>
        Public Shared Function GetTabFieldDouble_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, <Out()> ByRef pValue As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetTabFieldShort_C")>
        Public Shared Function GetTabFieldShort_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, <Out()> ByRef pValue As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' The In attribute stops the record from being copied back after the call. That applies to
        ''' AXIS_TABLE because its array makes it non-blittable.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="SetAxisTabRecord_C8")>
        Public Shared Function SetAxisTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As AXIS_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetToolTabRecord_C8")>
        Public Shared Function SetToolTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As TOOL_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetOffsetTabRecord_C8")>
        Public Shared Function SetOffsetTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As OFFSET_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetUserTabRecord_C8")>
        Public Shared Function SetUserTabRecord_C8(ByVal UserSession As Short, ByVal RecordNum As Short, <[In]()> ByRef pRecordBuff As USER_TABLE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetTabFieldDouble_C")>
        Public Shared Function SetTabFieldDouble_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, ByVal Value As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetTabFieldShort_C")>
        Public Shared Function SetTabFieldShort_C(ByVal UserSession As Short, ByVal TableNum As Short, ByVal RecordNum As Short, ByVal FieldNum As Short, ByVal Value As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetTabSem_C")>
        Public Shared Function SetTabSem_C(ByVal UserSession As Short, ByVal TableNumv As Short, ByVal SemStatus As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="TabSemInfo_C")>
        Public Shared Function TabSemInfo_C(ByVal UserSession As Short, <Out()> ByRef pSemStatus As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="TabSearchDouble_C")>
        Public Shared Function TabSearchDouble_C(ByVal UserSession As Short, ByVal TabNum As Short, ByVal FieldNum As Short, ByVal StartIndex As Short, ByVal StopIndex As Short, ByVal Value As Double, <Out()> ByRef pMatchIndex As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="TabSearchShort_C")>
        Public Shared Function TabSearchShort_C(ByVal UserSession As Short, ByVal TabNum As Short, ByVal FieldNum As Short, ByVal StartIndex As Short, ByVal StopIndex As Short, ByVal Value As Short, ByVal Mask As Short, <Out()> ByRef pMatchIndex As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ResetSingleTableII_C")>
        Public Shared Function ResetSingleTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LockTableII_C")>
        Public Shared Function LockTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="UnLockTableII_C")>
        Public Shared Function UnLockTableII_C(ByVal UserSession As Short, ByVal TableNum As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="GetToolTabRecordII_C8")>
        Public Shared Function GetToolTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As TOOL_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetOffsetTabRecordII_C8")>
        Public Shared Function GetOffsetTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As OFFSET_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetOriginTabRecordII_C8")>
        Public Shared Function GetOriginTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As ORIGIN_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetUserTabRecordII_C8")>
        Public Shared Function GetUserTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <Out()> ByRef RecordBuff As USER_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' ByRef with In: the library gets a pointer to a marshaled record, and nothing is copied
        ''' back into the wrapper's parameter.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="SetToolTabRecordII_C8")>
        Public Shared Function SetToolTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByRef RecordBuff As TOOL_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetOffsetTabRecordII_C8")>
        Public Shared Function SetOffsetTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByRef RecordBuff As OFFSET_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetOriginTabRecordII_C8")>
        Public Shared Function SetOriginTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByRef RecordBuff As ORIGIN_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="SetUserTabRecordII_C8")>
        Public Shared Function SetUserTabRecordII_C8(ByVal UserSession As Short, ByVal RecordNum As Integer, <[In]()> ByRef RecordBuff As USER_TABLE_II, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' The backup calls take a String marshaled as LPWStr, unlike the part-program and DNC
        ''' declarations, which take Byte arrays.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="SaveBackupMemory_C")>
        Public Shared Function SaveBackupMemory_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="RestoreBackupMemory_C")>
        Public Shared Function RestoreBackupMemory_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, ByVal RestoreMask As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="BootDOSCmd_C")>
        Public Shared Function BootDOSCmd_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPStr)> ByVal pBuffer As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="BootDOSStatus_C")>
        Public Shared Function BootDOSStatus_C(ByVal UserSession As Short, <Out()> ByRef pStatus As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="CANReadSDO_C")>
        Public Shared Function CANReadSDO_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Index As Short, ByVal subIndex As Byte, ByVal Timeout As Short, ByVal Sync As Byte, ByVal Data As Byte(), ByRef DataLen As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANWriteSDO_C")>
        Public Shared Function CANWriteSDO_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Index As Short, ByVal subIndex As Byte, ByVal Timeout As Short, ByVal Sync As Byte, ByVal Data As Byte(), ByRef DataLen As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANNMT_C")>
        Public Shared Function CANNMT_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Cmd As Short, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANSync_C")>
        Public Shared Function CANSync_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANInit_C")>
        Public Shared Function CANInit_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal TickNr As Short, ByVal Inp1 As Short, ByVal Inp2 As Short, ByVal Out1 As Short, ByVal Out2 As Short, ByVal OffsDiagn As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANGetEmergency_C8")>
        Public Shared Function CANGetEmergency_C8(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal Timeout As Short, ByVal Sync As Byte, <Out()> ByRef NodeStatus As Short, <Out()> ByRef AddInfo As Short, <Out()> ByRef ProfNum As Short, <Out()> ByRef NodeStateNG As Short, <Out()> ByRef ActualErr As Short, <Out()> ByRef EmcyLen As Short, <Out()> ByRef EmcyData As EMCY_TYPE, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANBoard_C")>
        Public Shared Function CANBoard_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal Cmd As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="CANConsoleCfg_C")>
        Public Shared Function CANConsoleCfg_C(ByVal UserSession As Short, ByVal DevNum As Short, ByVal idNode As Byte, ByVal InpOffs As Short, ByVal OutOffs As Short, ByVal TimeOut As Short, ByVal Sync As Byte, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' Bool marshals the Boolean as a 4-byte integer, the same width as an Integer flag.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="MonOpenChannel_C")>
        Public Shared Function MonOpenChannel_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.Bool)> ByVal bSynchronized As Boolean, <Out()> ByRef pChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonCloseChannel_C")>
        Public Shared Function MonCloseChannel_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' As a ByVal structure, MON_VAR_DESCR is passed as a value in the call, not as a pointer.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="MonAddVariable_C")>
        Public Shared Function MonAddVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VarDescr As MON_VAR_DESCR, <Out()> ByRef pVariableID As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonAddAxisVariable_C")>
        Public Shared Function MonAddAxisVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal AxisID As Short, ByVal VariableCode As Short, ByVal SamplingTime As Double, <Out()> ByRef pVariableID As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonDeleteVariable_C")>
        Public Shared Function MonDeleteVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, ByRef pErrClass As Integer, ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonStartSampling_C")>
        Public Shared Function MonStartSampling_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonStopSampling_C")>
        Public Shared Function MonStopSampling_C(ByVal UserSession As Short, ByVal ChannelID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' PreTriggerWindow is 64 bits wide here, as in the wrapper.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="MonActivateTrigger_C")>
        Public Shared Function MonActivateTrigger_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, ByVal TriggerType As Short, ByVal Threshold As Double, ByVal PreTriggerWindow As Long, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' pTimeBuffer is a Long array of eight bytes per element, pinned like the Double buffer.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="MonGetVariable_C")>
        Public Shared Function MonGetVariable_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal VariableID As Short, ByVal MaxSamples As Short, <Out()> ByRef pNumSampleRead As Short, ByVal pDataBuffer As Double(), ByVal pTimeBuffer As Long(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonGetSynchronizedData_C")>
        Public Shared Function MonGetSynchronizedData_C(ByVal UserSession As Short, ByVal ChannelID As Integer, ByVal NumVar As Short, ByVal VarID As Short(), ByVal MaxSamples As Short, ByRef pNumSampleRead As Short, ByVal pDataBuffer As Double(), ByVal pTimeBuffer As Long(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="MonGetDebugInfo_C")>
        Public Shared Function MonGetDebugInfo_C(ByVal UserSession As Short, ByRef pDbgInfo As MON_DEBUG_INFO, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function


        ''' <summary>
        ''' The only declaration without a UserSession; all four strings are LPWStr.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSTransferFileW_C")>
        Public Shared Function LogFSTransferFileW_C(<MarshalAs(UnmanagedType.LPWStr)> ByVal SourceTargetName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal SourceFilePath As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal DestTargetName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal DestFilePath As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' SECURITY_LEVEL_C has Integer as its underlying type, so it crosses as a 4-byte value in
        ''' both directions.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSSetSecurityLevel_C")>
        Public Shared Function LogFSSetSecurityLevel_C(ByVal UserSession As Short, ByVal Password As Byte(), ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pOldSecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetSecurityLevel_C")>
        Public Shared Function LogFSGetSecurityLevel_C(ByVal UserSession As Short, <Out()> ByRef pSecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSLongFileNames_C")>
        Public Shared Function LogFSLongFileNames_C(ByVal UserSession As Short, <Out()> ByRef pUseLongFileNames As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSReloadDriveList_C")>
        Public Shared Function LogFSReloadDriveList_C(ByVal UserSession As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetNumDrive_C")>
        Public Shared Function LogFSGetNumDrive_C(ByVal UserSession As Short, <Out()> ByRef pNumHiddenDrive As Short, <Out()> ByRef pNumUserDrive As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' CharSet.Unicode together with LPWStr lets the library write a wide string into the
        ''' StringBuilder. The capacity set by the caller bounds how much text fits.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetHiddenDriveList_C", CharSet:=CharSet.Unicode)>
        Public Shared Function LogFSGetHiddenDriveList_C(ByVal UserSession As Short, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal DriveName As StringBuilder, ByVal index As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Same attributes as the hidden-drive declaration: CharSet.Unicode, and an Out
        ''' StringBuilder marshaled as LPWStr.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetDriveList_C", CharSet:=CharSet.Unicode)>
        Public Shared Function LogFSGetDriveList_C(ByVal UserSession As Short, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal DriveName As StringBuilder, ByVal index As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSAddDrive_C")>
        Public Shared Function LogFSAddDrive_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal DriveName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, ByVal Temporary As Integer, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' DriveName goes in as LPWStr and PathName comes out through the StringBuilder, both as
        ''' UTF-16.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetDrivePath_C", CharSet:=CharSet.Unicode)>
        Public Shared Function LogFSGetDrivePath_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal DriveName As String, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As StringBuilder, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSRemoveDrive_C")>
        Public Shared Function LogFSRemoveDrive_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal DriveName As String, ByVal SecurityLevel As SECURITY_LEVEL_C, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSCreateDir_C")>
        Public Shared Function LogFSCreateDir_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSCreateFile_C")>
        Public Shared Function LogFSCreateFile_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetFileSize_C")>
        Public Shared Function LogFSGetFileSize_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pSize As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetFileAttrib_C")>
        Public Shared Function LogFSGetFileAttrib_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pAttrib As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSSetFileAttrib_C")>
        Public Shared Function LogFSSetFileAttrib_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, ByVal Attrib As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSChangeFileAttrib_C")>
        Public Shared Function LogFSChangeFileAttrib_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, ByVal Add As Integer, ByVal Remove As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' FILE_FIND_DATA holds an array, so it is non-blittable and copied. The Out attribute
        ''' means the marshaler only converts it back after the call.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSFindFirst_C8")>
        Public Shared Function LogFSFindFirst_C8(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pFindData As FILE_FIND_DATA, <Out()> ByRef pHFinder As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' pFindData comes before hFinder here, the reverse of their order in FindFirst, where the
        ''' finder is an output.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSFindNext_C8")>
        Public Shared Function LogFSFindNext_C8(ByVal UserSession As Short, <Out()> ByRef pFindData As FILE_FIND_DATA, ByVal hFinder As Integer, <Out()> ByRef pFound As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSFindClose_C")>
        Public Shared Function LogFSFindClose_C(ByVal UserSession As Short, ByVal hFinder As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSRemoveFile_C")>
        Public Shared Function LogFSRemoveFile_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSRemoveDir_C")>
        Public Shared Function LogFSRemoveDir_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSRename_C")>
        Public Shared Function LogFSRename_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal NewPathName As String, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="LogFSCopyFile_C")>
        Public Shared Function LogFSCopyFile_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal NewPathName As String, ByVal FailIfExists As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' SizeParamIndex 3 is ItemCounter.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LogFSGetInfo_C")>
        Public Shared Function LogFSGetInfo_C(ByVal UserSession As Short, <MarshalAs(UnmanagedType.LPWStr)> ByVal PathName As String, ByVal Command As Short, ByVal ItemCounter As Integer, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=3)> ByVal pBuffer As Integer(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' DncInit_C and DncData_C take Byte arrays that the wrappers built as ASCII with a
        ''' trailing zero.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="DncInit_C")>
        Public Shared Function DncInit_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pPathName As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="DncData_C")>
        Public Shared Function DncData_C(ByVal UserSession As Short, ByVal Process As Short, ByVal pData As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="DncEof_C")>
        Public Shared Function DncEof_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="DncStop_C")>
        Public Shared Function DncStop_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' pData is a Double array passed pinned, with NumVar as a separate Short.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="LoadPTech_C")>
        Public Shared Function LoadPTech_C(ByVal UserSession As Short, ByVal Process As Short, ByVal PPPathName As Byte(), ByVal WriteMode As Short, ByVal Sheet As Short, ByVal Line As Short, ByVal Column As Short, ByVal NumVar As Short, ByVal pData As Double(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' ErrString carries no Out attribute, but a Byte array is pinned, so the library's writes
        ''' still land in the wrapper's buffer.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ManagePartProgram_C")>
        Public Shared Function ManagePartProgram_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Mode As Short, ByVal PPPath As Byte(), ByVal ErrString As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="GetPTechSizes_C")>
        Public Shared Function GetPTechSizes_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef Ind1 As Integer, <Out()> ByRef Ind2 As Integer, <Out()> ByRef Ind3 As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' MARKER_INFO's four arrays make it non-blittable, so it is copied out and its arrays are
        ''' created on return.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetMarkerInfo_C")>
        Public Shared Function GetMarkerInfo_C(ByVal UserSession As Short, ByVal Process As Short, ByVal Request As Byte, <Out()> ByRef MarkerInfo As MARKER_INFO, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        '! \brief   Reads from memory.
        '!
        '! Reads "Length" bytes from "Offset" memory position.
        '!
        '! \param[in]   UserSession	User Session.
        '! \param[in]   MemId		Memory ID.
        '!
        '!						MEM_FPLC			1	0x00		Faileable PLC memory
        '!						MEM_UPLC			2	0x01		User PLC memory
        '!						MEM_CLEAN			3	0x02		Clean memory
        '!
        '! \param[in]   Offset		Offset of the first byte to read.
        '! \param[in]   Length		Number of bytes to read.
        '! \param[out]  pBuffer		Pointer to the result buffer. The function copy \p Length bytes to pBuffer + \p Offset.
        '! \param[out]  BufferLength	Length of pBuffer. 0 if \p Length == 0. \p BufferLength = \p Offset + \p Length if \p Length != 0.
        '! \param[out]  pErrClass	Class of error.
        '! \param[out]  pErrNum		Number of error.
        '! \return      \b TRUE if function successful.
        <DllImport("CndexLink.dll", EntryPoint:="GRead_C")>
        Public Shared Function GRead_C(ByVal UserSession As Short, ByVal MemId As Short, ByVal Offset As Short, ByVal Length As Short, ByVal pBuffer As Byte(), ByRef pBufferLength As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        '! \brief   Writes to memory.
        '!
        '! Writes "Length" bytes to "Offset" memory position.
        '!
        '! \param[in]   UserSession	User Session.
        '! \param[in]   MemId		Memory ID.
        '!
        '!						MEM_FPLC			1	0x00		Faileable PLC memory
        '!						MEM_UPLC			2	0x01		User PLC memory
        '!						MEM_CLEAN			3	0x02		Clean memory
        '!
        '! \param[in]   Offset		Offset of the first byte to write.
        '! \param[in]   Length		Number of bytes to write.
        '! \param[in]   pBuffer		Data buffer to write. The function copy \p Length bytes from pBuffer + \p Offset.
        '! \param[out]  BufferLength	Length of pBuffer. 0 if \p Length == 0. \p BufferLength = \p Offset + \p Length if \p Length != 0.
        '! \param[out]  pErrClass	Class of error.
        '! \param[out]  pErrNum		Number of error.
        '! \return      \b TRUE if function successful.
        <DllImport("CndexLink.dll", EntryPoint:="GWrite_C")>
        Public Shared Function GWrite_C(ByVal UserSession As Short, ByVal MemId As Short, ByVal Offset As Short, ByVal Length As Short, ByVal pBuffer As Byte(), ByRef pBufferLength As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function


        ''' <summary>
        ''' Both counters are Out Integer arrays, pinned, with no SizeParamIndex.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="CheckHistory_C")>
        Public Shared Function CheckHistory_C(ByVal UserSession As Short, <Out()> ByVal pThisBootMsgCounter As Integer(), <Out()> ByVal pAllBootMsgCounter As Integer(), <Out()> ByRef pThisBootID As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ResetHistory_C")>
        Public Shared Function ResetHistory_C(ByVal UserSession As Short, ByVal FileType As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' MSG_EMERGENCY holds FormatTxt as an array, so the record is copied out and FormatTxt is
        ''' created at 148 bytes.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ReadHistoryEmergMsg_C")>
        Public Shared Function ReadHistoryEmergMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_EMERGENCY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadHistoryErrorMsg_C")>
        Public Shared Function ReadHistoryErrorMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_ERROR, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadHistoryLogMsg_C")>
        Public Shared Function ReadHistoryLogMsg_C(ByVal UserSession As Short, ByVal NoHistory As Integer, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_LOGS, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadHistoryAnomalyMsg_C")>
        Public Shared Function ReadHistoryAnomalyMsg_C(ByVal UserSession As Short, ByVal ReadMode As Integer, ByVal RecNum As Integer, <Out()> ByRef pData As MSG_ANOMALY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="ReadCurrentErrorMsg_C")>
        Public Shared Function ReadCurrentErrorMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pData As MSG_ERROR, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadCurrentEmergMsg_C")>
        Public Shared Function ReadCurrentEmergMsg_C(ByVal UserSession As Short, ByVal Process As Short, <Out()> ByRef pData As MSG_EMERGENCY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        <DllImport("CndexLink.dll", EntryPoint:="ReadCurrentAnomalyMsg_C")>
        Public Shared Function ReadCurrentAnomalyMsg_C(ByVal UserSession As Short, <Out()> ByRef pData As MSG_ANOMALY, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        <DllImport("CndexLink.dll", EntryPoint:="CheckLogMsg_C")>
        Public Shared Function CheckLogMsg_C(ByVal UserSession As Short, <Out()> ByRef pNumMsgLog As Short, <Out()> ByRef pSysAnomaly As Short, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' pBuffer is an Out Byte array with no length; the wrapper's 130-byte buffer bounds it.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ReadLogMsg_C")>
        Public Shared Function ReadLogMsg_C(ByVal UserSession As Short, ByVal MsgIndex As Short, <Out()> ByRef pStringColor As Short, <Out()> ByVal pBuffer As Byte(), <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Seven Short outputs, then one Integer, in the same order as the wrapper.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="ReadAnomalyMsg_C")>
        Public Shared Function ReadAnomalyMsg_C(ByVal UserSession As Short, <Out()> ByRef pCurLogEnv As Short, <Out()> ByRef pCurLogTask As Short, <Out()> ByRef pLevel As Short, <Out()> ByRef pModule As Short, <Out()> ByRef pErr As Short, <Out()> ByRef pActiveInt As Short, <Out()> ByRef pSegDati As Short, <Out()> ByRef pOffDati As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' The tick is a Double output passed by reference.
        ''' </summary>
        <DllImport("CndexLink.dll", EntryPoint:="GetSysTick_C")>
        Public Shared Function GetSysTick_C(ByVal UserSession As Short, <Out()> ByRef pSysTick As Double, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

        ''' <summary>
        ''' SizeParamIndex 1 is ArraySize.
        ''' </summary>
        <DllImport("Cndexlink.dll", EntryPoint:="ReadRemapDefinitions_C")>
        Public Shared Function ReadRemapDefinitions_C(ByVal UserSession As Short, ByVal ArraySize As Integer, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pArray As REMAP_DEF(), ByVal Type As Integer, <Out()> ByRef pDefinitionCnt As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function
        ''' <summary>
        ''' Same DLL spelling as ReadRemapDefinitions_C. In means the array is marshaled only toward
        ''' the library.
        ''' </summary>
        <DllImport("Cndexlink.dll", EntryPoint:="WriteRemapDefinitions_C")>
        Public Shared Function WriteRemapDefinitions_C(ByVal UserSession As Short, ByVal ArraySize As Integer, <[In](), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pArray As REMAP_DEF(), ByVal Type As Integer, ByVal Mode As Integer, <Out()> ByRef pErrClass As Integer, <Out()> ByRef pErrNum As Integer) As Short
        End Function

    End Class

    ' *************************************************
    ' Definizione delle strutture e costanti comuni
    ' *************************************************

    ' Struttura spostamento origine in funzione GetAxesPosition_C8
    Public Structure GETINTDATA
        ''' <summary>
        ''' Visual Basic structures default to sequential layout with 8-byte packing. The fields
        ''' below are therefore marshaled in declaration order with padding: AxisName at 0, mode at
        ''' 1, position at 8 after six padding bytes, TotalOffset at 16, 24 bytes in all.
        ''' Reordering, inserting or resizing any field in these structures moves every later offset
        ''' the library reads.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public AxisName As Byte
        <MarshalAs(UnmanagedType.U1)> Public mode As Byte
        ''' <summary>
        ''' One call fills position for a single Selector, so reading two kinds of position takes
        ''' two calls, each overwriting these fields.
        ''' </summary>
        <MarshalAs(UnmanagedType.R8)> Public position As Double
        <MarshalAs(UnmanagedType.R8)> Public TotalOffset As Double
    End Structure

    ' Struttura di informazioni in funzione GetNcInfo1_C8
    Public Structure GETINFO1DATA
        ''' <summary>
        ''' Marshaled offsets: jog_incr sits at 16 after four padding bytes, ax_sel at 25 through
        ''' 33, actual_tool at 40, main_progr_name at 106 through 160, last_nc_error at 168, 176
        ''' bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public status As Byte
        <MarshalAs(UnmanagedType.U1)> Public substatus As Byte
        <MarshalAs(UnmanagedType.U1)> Public mode_select As Byte
        <MarshalAs(UnmanagedType.U1)> Public jog_dir As Byte
        ''' <summary>
        ''' U2 values arrive in a signed Short, so a raw 40000 reads as -25536 (40000 - 65536). The
        ''' same holds for every U2 and U4 field declared as Short or Integer below.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public speed_ov As Short
        <MarshalAs(UnmanagedType.U2)> Public feed_ov As Short
        <MarshalAs(UnmanagedType.U2)> Public rap_feed_ov As Short
        <MarshalAs(UnmanagedType.U2)> Public man_feed_ov As Short
        <MarshalAs(UnmanagedType.R8)> Public jog_incr As Double
        ''' <summary>
        ''' num_ax_sel is a separate count from ax_sel's fixed 9 slots, and nothing here keeps it at
        ''' or below NUM_ELEM_SEL_AXI. A loop over ax_sel should stop at the smaller of the two.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public num_ax_sel As Byte
        ''' <summary>
        ''' SizeConst fixes 9 bytes for ax_sel in the layout, so changing NUM_ELEM_SEL_AXI changes
        ''' where the following fields fall.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=NUM_ELEM_SEL_AXI)> Public ax_sel() As Byte
        <MarshalAs(UnmanagedType.R8)> Public actual_tool As Double
        <MarshalAs(UnmanagedType.R8)> Public progr_tool As Double
        <MarshalAs(UnmanagedType.U2)> Public actual_tool_off As Short
        <MarshalAs(UnmanagedType.U2)> Public progr_tool_off As Short
        <MarshalAs(UnmanagedType.R8)> Public real_speed As Double
        <MarshalAs(UnmanagedType.R8)> Public progr_speed As Double
        <MarshalAs(UnmanagedType.R8)> Public progr_feed As Double
        <MarshalAs(UnmanagedType.R8)> Public rapid_feed As Double
        <MarshalAs(UnmanagedType.R8)> Public real_feed As Double
        <MarshalAs(UnmanagedType.U2)> Public feed_mis_unit As Short
        ''' <summary>
        ''' MAIN_PROGR_NAME_LEN (55) raw bytes, which no wrapper decodes.
        ''' ByteArrayLen(main_progr_name, MAIN_PROGR_NAME_LEN) gives the length of the name.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAIN_PROGR_NAME_LEN)> Public main_progr_name() As Byte
        ''' <summary>
        ''' The seven single-byte flags from dry_run to block_retrace fill offsets 161 through 167,
        ''' so last_nc_error lands on 168 with no padding before it.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public dry_run As Byte
        <MarshalAs(UnmanagedType.U1)> Public rapid_override As Byte
        <MarshalAs(UnmanagedType.U1)> Public disable_slashed_blk As Byte
        <MarshalAs(UnmanagedType.U1)> Public optional_stop As Byte
        <MarshalAs(UnmanagedType.U1)> Public force_rapid_feed As Byte
        <MarshalAs(UnmanagedType.U1)> Public auto_jog_ret As Byte
        <MarshalAs(UnmanagedType.U1)> Public block_retrace As Byte
        <MarshalAs(UnmanagedType.U4)> Public last_nc_error As Integer
    End Structure

    ' Struttura di informazioni in funzione GetNcInfo2_C8
    Public Structure GETINFO2DATA
        ''' <summary>
        ''' Marshaled offsets: Urp at 4, ActTool at 8, ProgTool at 24, M_Value at 36 through 67,
        ''' Ax1Offset at 72, Ax2Offset at 88, Radius at 96, 104 bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public StatusWord As Short
        ''' <summary>
        ''' Urp is the only Single in these structures. At four bytes it sits at offset 4, after two
        ''' padding bytes that follow StatusWord.
        ''' </summary>
        <MarshalAs(UnmanagedType.R4)> Public Urp As Single
        <MarshalAs(UnmanagedType.R8)> Public ActTool As Double
        <MarshalAs(UnmanagedType.U2)> Public ActOffset As Short
        <MarshalAs(UnmanagedType.R8)> Public ProgTool As Double
        <MarshalAs(UnmanagedType.U2)> Public ProgOffset As Short
        <MarshalAs(UnmanagedType.U2)> Public M_Status As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public M_Value() As Short
        ''' <summary>
        ''' Ax1Name sits at 68 with three padding bytes before Ax1Offset, while Ax2Name at 80 needs
        ''' seven before Ax2Offset at 88.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public Ax1Name As Byte
        <MarshalAs(UnmanagedType.R8)> Public Ax1Offset As Double
        <MarshalAs(UnmanagedType.U1)> Public Ax2Name As Byte
        <MarshalAs(UnmanagedType.R8)> Public Ax2Offset As Double
        <MarshalAs(UnmanagedType.R8)> Public Radius As Double
    End Structure

    ' Struttura di stato in funzione GetProcessStatus_C8
    Public Structure PROCDATA
        ''' <summary>
        ''' Mode holds the MDI through HOME values and Status the IDLE through INPUT values, as the
        ''' comments on those constants say. The structure is six bytes with no padding.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public Mode As Short
        <MarshalAs(UnmanagedType.U2)> Public Status As Short
        ''' <summary>
        ''' SubStatus has no named values in this class, unlike Mode and Status.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public SubStatus As Short
    End Structure

    ' Struttura gestione origine assi in funzione GetAxOriginNum_C8
    Public Structure AX_ORIG_NUM
        ''' <summary>
        ''' Four bytes with no padding: AxisName at 0, OriginNumber at 1, OriginFlag at 2.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public AxisName As Byte
        <MarshalAs(UnmanagedType.U1)> Public OriginNumber As Byte
        ''' <summary>
        ''' OriginFlag is a U2 held in a signed Short, so a raw value above 32767 reads negative.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public OriginFlag As Short
    End Structure

    ' Struttura gestione eventi custom in funzione GetAvailableCustomEvents_C
    Public Structure MONCUSTOMEVENTINFO
        ''' <summary>
        ''' ID at 0, Type at 2, name bytes at 4 through 44, 46 bytes per array element.
        ''' </summary>
        Public ID As Short
        Public Type As Short

        ''' <summary>
        ''' MD_CODE + 1 gives 41 bytes, so this layout depends on MD_CODE staying 40.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE + 1)> Private NameArray As Byte()

        ''' <summary>
        ''' Decodes the first MD_CODE (40) of the 41 name bytes and drops trailing zero bytes.
        ''' NameArray is Nothing on an entry the library has not filled, and GetString then throws
        ''' ArgumentNullException.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Dim utf8Enc As New UTF8Encoding
                ' The 41st name byte is never decoded. TrimEnd drops zero characters only at the
                ' end, so any bytes after an inner zero stay in the returned string.
                Return utf8Enc.GetString(Me.NameArray, 0, MD_CODE).TrimEnd(Chr(0))
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Values count up from 1, so ERR_INVALID_PARAMETER is 4 and ERR_UAS_DISABLED_WHEN_RCM_ON is 6.
    ''' Inserting a member renumbers every one after it.
    ''' </summary>
    Public Enum DLL_INTERFACE_ERR
        ''' <summary>
        ''' pErrNum is a plain Integer, so CType(pErrNum, DLL_INTERFACE_ERR) gives a named member
        ''' only for 1 through 6. Other numbers remain valid but unnamed values of the enum.
        ''' </summary>
        ERR_SERVER_ALREADY_CREATED = 1
        ERR_CREATING_SERVER_OBJECT
        ERR_SERVER_NOT_CREATED
        ERR_INVALID_PARAMETER
        ERR_OPTION_NOT_ENABLED
        ERR_UAS_DISABLED_WHEN_RCM_ON
    End Enum

    ' Struttura per funzione CANGetEmergency_C
    Public Structure EMCY_TYPE
        ''' <summary>
        ''' Marshaled offsets: usEmcyErrorReg at 2, one padding byte, SpecErrField at 4, reserved at
        ''' 8, 12 bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public usEmcyErrCode As Short
        <MarshalAs(UnmanagedType.U1)> Public usEmcyErrorReg As Byte
        <MarshalAs(UnmanagedType.U4)> Public SpecErrField As Integer
        ''' <summary>
        ''' reserved at 8 is followed by three padding bytes to reach 12, because SpecErrField's
        ''' four-byte alignment sets the alignment of the whole structure.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public reserved As Byte
    End Structure

    ''' <summary>
    ''' ERR_MSG is private, so it cannot appear in any public signature; only ReadErrMsg_C and its
    ''' CndexLib declaration use it.
    ''' </summary>
    Private Structure ERR_MSG
        ''' <summary>
        ''' Four 40-byte fields with no padding, 160 bytes in all. ReadErrMsg_C decodes each one up
        ''' to its first zero byte.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE)> Public Msg1 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE)> Public Msg2 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE)> Public Msg3 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE)> Public Msg4 As Byte()
    End Structure

    Public Structure GETBLKNUMDATA
        ''' <summary>
        ''' ppActNum at 0, two padding bytes, then five 32-bit block numbers at 4 through 23, 24
        ''' bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public ppActNum As Short
        <MarshalAs(UnmanagedType.U4)> Public MainActBlk As Integer
        <MarshalAs(UnmanagedType.U4)> Public Sbr1ActBlk As Integer
        <MarshalAs(UnmanagedType.U4)> Public Sbr2ActBlk As Integer
        <MarshalAs(UnmanagedType.U4)> Public Sbr3ActBlk As Integer
        ''' <summary>
        ''' The five block numbers share one type, so their order here is all that tells Sbr1ActBlk
        ''' from Sbr4ActBlk. Reordering them would swap values silently.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public Sbr4ActBlk As Integer
    End Structure

    Public Structure FILE_FIND_DATA
        ''' <summary>
        ''' Nine 32-bit fields come first, then cFileName at 36, 556 bytes in all. A file size is
        ''' split across nFileSizeHigh and nFileSizeLow, with the low half read as unsigned: high 1
        ''' and low 16 mean 4294967312 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public dwFileAttributes As Integer
        ''' <summary>
        ''' The date fields come in low and high halves, like the file size: high 1 and low 0
        ''' combine to 4294967296.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public dwLowDateCreationTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public dwHighDateCreationTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public dwLowDateLastAccessTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public dwHighDateLastAccessTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public dwLowDateLastWriteTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public dwHighDateLastWriteTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public nFileSizeHigh As Integer
        <MarshalAs(UnmanagedType.U4)> Public nFileSizeLow As Integer
        ''' <summary>
        ''' cFileName holds 260 UTF-16 code units, not bytes. Convert each Short to a Char and stop
        ''' at the first zero, for instance with WordArrayLen(cFileName, 260).
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> Public cFileName As Short()
    End Structure

    Public Enum SECURITY_LEVEL_C
        ''' <summary>
        ''' Members count up from 1 to 6, so zero is not a member.
        ''' </summary>
        SECURITY_LEV_ADMIN_C = 1      'Administrator Level 
        SECURITY_LEV_SERVICE_C        'Service Level 
        SECURITY_LEV_OEM_ADMIN_C      'OEM Administrator Level 
        SECURITY_LEV_OEM_SERVICE_C    'OEM Service Level 
        SECURITY_LEV_USER_ADMIN_C     'User Administrator Level 
        SECURITY_LEV_USER_SERVICE_C   'User Service Level 
    End Enum

    Public Structure AXIS_TABLE
        ''' <summary>
        ''' ax_owner at 0 and ax_name at 2, four padding bytes, sixteen doubles at 8 through 135,
        ''' then riservati at 136, 144 bytes in all. Before SetAxisTabRecord_C, riservati needs
        ''' exactly 2 elements.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public ax_owner As Short
        <MarshalAs(UnmanagedType.U2)> Public ax_name As Short
        <MarshalAs(UnmanagedType.R8)> Public ax_orig As Double
        <MarshalAs(UnmanagedType.R8)> Public free1 As Double
        <MarshalAs(UnmanagedType.R8)> Public ax_ofg92 As Double
        <MarshalAs(UnmanagedType.R8)> Public ax_toff As Double
        <MarshalAs(UnmanagedType.R8)> Public free2 As Double
        <MarshalAs(UnmanagedType.R8)> Public ax_offset As Double
        <MarshalAs(UnmanagedType.R8)> Public orig1 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig2 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig3 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig4 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig5 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig6 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig7 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig8 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig9 As Double
        <MarshalAs(UnmanagedType.R8)> Public orig10 As Double
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Public riservati As Short()
    End Structure

    Public Structure ORIGIN_TABLE_II
        ''' <summary>
        ''' AxisVal takes 64 doubles (512 bytes), ExternType sits at 512, ExternInd at 514 and Descr
        ''' at 516, 584 bytes in all. Each array needs its full SizeConst count before
        ''' SetOriginTabRecordII_C.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=64)> Public AxisVal As Double()
        <MarshalAs(UnmanagedType.U2)> Public ExternType As Short
        <MarshalAs(UnmanagedType.U2)> Public ExternInd As Short
        ''' <summary>
        ''' Descr is 33 Shorts, 66 bytes. WordArrayLen(Descr, 33) counts the elements before the
        ''' first zero.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=33)> Public Descr As Short()
    End Structure

    Public Structure OFFSET_TABLE
        ''' <summary>
        ''' Eight doubles, then torient at 64, 72 bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.R8)> Public tactl1 As Double
        <MarshalAs(UnmanagedType.R8)> Public tcmaxl1 As Double
        <MarshalAs(UnmanagedType.R8)> Public tcactl1 As Double
        <MarshalAs(UnmanagedType.R8)> Public tactl2 As Double
        <MarshalAs(UnmanagedType.R8)> Public tcmaxl2 As Double
        <MarshalAs(UnmanagedType.R8)> Public tcactl2 As Double
        <MarshalAs(UnmanagedType.R8)> Public tdiameter As Double
        <MarshalAs(UnmanagedType.R8)> Public tcacdiam As Double
        ''' <summary>
        ''' torient is the only Short. The structure pads from 66 to 72 bytes, so each record in an
        ''' array keeps its Doubles on eight-byte boundaries.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public torient As Short
    End Structure

    Public Structure OFFSET_VAL_II
        ''' <summary>
        ''' 24 bytes. OFFSET_TABLE_II embeds seven of these inline, so any change here moves every
        ''' field after DiaVal.
        ''' </summary>
        <MarshalAs(UnmanagedType.R8)> Public ValOrig As Double
        <MarshalAs(UnmanagedType.R8)> Public MaxChangeVal As Double
        <MarshalAs(UnmanagedType.R8)> Public ActChangeVal As Double
    End Structure

    Public Structure OFFSET_TABLE_II
        ''' <summary>
        ''' LenVal covers bytes 0 through 119 as five inline OFFSET_VAL_II records and DiaVal covers
        ''' 120 through 167 as two. Orient follows at 168, Duser at 176, Suser at 256 and Descr at
        ''' 276, 344 bytes in all. Before SetOffsetTabRecordII_C every ByValArray field needs its
        ''' full SizeConst count: LenVal 5, DiaVal 2, Duser 10, Suser 10, Descr 33.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)> Public LenVal As OFFSET_VAL_II()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Public DiaVal As OFFSET_VAL_II()
        <MarshalAs(UnmanagedType.U2)> Public Orient As Short
        ''' <summary>
        ''' ExternType and ExternInd appear as a pair in each II record except USER_TABLE_II.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public ExternType As Short
        <MarshalAs(UnmanagedType.U2)> Public ExternInd As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> Public Duser As Double()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> Public Suser As Short()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=33)> Public Descr As Short()
    End Structure

    Public Structure TOOL_TABLE
        ''' <summary>
        ''' tcode at 0, five shorts at 8 through 17, maxtime at 24 after six padding bytes, tuser1
        ''' through tuser4 at 40 through 71, tolfnr at 72, 80 bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.R8)> Public tcode As Double
        <MarshalAs(UnmanagedType.U2)> Public pocket As Short
        <MarshalAs(UnmanagedType.U2)> Public tfamcol As Short
        <MarshalAs(UnmanagedType.U2)> Public tclass As Short
        <MarshalAs(UnmanagedType.U2)> Public tstatus As Short
        <MarshalAs(UnmanagedType.U2)> Public tcntrl As Short
        <MarshalAs(UnmanagedType.R8)> Public maxtime As Double
        <MarshalAs(UnmanagedType.R8)> Public remtime As Double
        <MarshalAs(UnmanagedType.R8)> Public tuser1 As Double
        <MarshalAs(UnmanagedType.R8)> Public tuser2 As Double
        <MarshalAs(UnmanagedType.R8)> Public tuser3 As Double
        <MarshalAs(UnmanagedType.R8)> Public tuser4 As Double
        ''' <summary>
        ''' tolfnr at 72 is followed by six padding bytes, which bring the size to a multiple of
        ''' eight.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public tolfnr As Short
    End Structure

    Public Structure TOOL_TABLE_II
        ''' <summary>
        ''' ToolName is 33 bytes, so allocate it as New Byte(32) {} before SetToolTabRecordII_C,
        ''' because a shorter embedded array makes marshaling throw. Duser likewise needs 10
        ''' elements, Suser 10 and Descr 33. Marshaled offsets: Status at 34, MaxLife at 40, Duser
        ''' at 64, Suser at 144, Descr at 164, 232 bytes in all.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=33)> Public ToolName As Byte()
        <MarshalAs(UnmanagedType.U2)> Public Status As Short
        <MarshalAs(UnmanagedType.U2)> Public LifeType As Short
        <MarshalAs(UnmanagedType.R8)> Public MaxLife As Double
        <MarshalAs(UnmanagedType.R8)> Public RemLife As Double
        <MarshalAs(UnmanagedType.U2)> Public OffsNum As Short
        <MarshalAs(UnmanagedType.U2)> Public ExternType As Short
        <MarshalAs(UnmanagedType.U2)> Public ExternInd As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> Public Duser As Double()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> Public Suser As Short()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=33)> Public Descr As Short()
    End Structure

    Public Structure USER_TABLE
        ''' <summary>
        ''' Four Doubles and no arrays, so unlike USER_TABLE_II nothing has to be allocated before
        ''' SetUserTabRecord_C.
        ''' </summary>
        <MarshalAs(UnmanagedType.R8)> Public user1 As Double
        <MarshalAs(UnmanagedType.R8)> Public user2 As Double
        <MarshalAs(UnmanagedType.R8)> Public user3 As Double
        <MarshalAs(UnmanagedType.R8)> Public user4 As Double
    End Structure

    Public Structure USER_TABLE_II
        ''' <summary>
        ''' USER_TABLE and USER_TABLE_II are both 32 bytes of four doubles. UserVal needs exactly 4
        ''' elements before SetUserTabRecordII_C.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public UserVal As Double()
    End Structure

    Public Structure MARKER_INFO
        ''' <summary>
        ''' Number at 0, two padding bytes, Linenum at 4, NumBlks at 24, MarkerName at 44, PPname at
        ''' 84, 744 bytes in all. The four arrays start as Nothing, and the Out marshaling of
        ''' GetMarkerInfo_C creates each one at its SizeConst length.
        ''' </summary>
        Public Number As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)> Public Linenum As Integer()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)> Public NumBlks As Integer()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MD_CODE)> Public MarkerName As Byte()
        ''' <summary>
        ''' MarkerName's size follows MD_CODE, while PPname's 660 is a literal. Changing MD_CODE
        ''' therefore moves PPname's offset.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=660)> Public PPname As Byte()
    End Structure

    Public Structure REMAP_DEF
        ''' <summary>
        ''' Marshaled offsets: PhysAddr at 2, PhysBit at 4, LogicAddr at 6, LogicBit at 8, Mode at
        ''' 9, RiseTime at 12, IOMsgId at 24, IOClass at 28, CurrPhysValue at 32, CurrLogicValue at
        ''' 36, 40 bytes in all. Padding follows VarType, PhysBit, Mode and IOClass.
        ''' </summary>
        <MarshalAs(UnmanagedType.U1)> Public VarType As Byte
        <MarshalAs(UnmanagedType.U2)> Public PhysAddr As Short
        <MarshalAs(UnmanagedType.U1)> Public PhysBit As Byte
        <MarshalAs(UnmanagedType.U2)> Public LogicAddr As Short
        <MarshalAs(UnmanagedType.U1)> Public LogicBit As Byte
        <MarshalAs(UnmanagedType.U1)> Public Mode As Byte
        <MarshalAs(UnmanagedType.U4)> Public RiseTime As Integer
        ''' <summary>
        ''' FallTime at 16 and Value at 20 complete the run of four-byte fields between RiseTime and
        ''' IOMsgId.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public FallTime As Integer
        <MarshalAs(UnmanagedType.U4)> Public Value As Integer
        <MarshalAs(UnmanagedType.U4)> Public IOMsgId As Integer
        <MarshalAs(UnmanagedType.U1)> Public IOClass As Byte
        <MarshalAs(UnmanagedType.U4)> Public CurrPhysValue As Integer
        <MarshalAs(UnmanagedType.U4)> Public CurrLogicValue As Integer
    End Structure

    Public Structure MON_VAR_DESCR
        ''' <summary>
        ''' Six shorts fill 12 bytes, SamplingPeriod is aligned to 16, and the whole structure is 24
        ''' bytes. MonAddVariable_C takes it by value, so the library gets a copy.
        ''' </summary>
        Public VarClass As Short
        Public VarSubClass As Short
        Public DeviceID As Short
        Public Code As Short
        Public Address As Short
        Public Signal As Short
        ''' <summary>
        ''' MonAddAxisVariable_C passes its sampling time as a separate Double rather than through
        ''' this field.
        ''' </summary>
        Public SamplingPeriod As Double
    End Structure

    Public Structure MON_DEBUG_INFO
        ''' <summary>
        ''' Ten shorts fill 20 bytes, then Reserved3 at 20, Reserved4 at 24, and Reserved5 at 32
        ''' after four padding bytes, 48 bytes in all. MonGetDebugInfo_C passes it ByRef in both
        ''' directions.
        ''' </summary>
        Public ChannelNum As Short
        Public OSWireTaskNum As Short
        Public LogicTaskNum As Short
        Public AsyncAxisTaskNum As Short
        Public SyncAxisTaskNum As Short
        Public OSWireVarNum As Short
        Public LogicVarNum As Short
        Public AxisVarNum As Short
        ''' <summary>
        ''' The Reserved fields hold the structure at 48 bytes; removing any of them moves the later
        ''' offsets and shrinks the structure.
        ''' </summary>
        Public Reserved1 As Short
        Public Reserved2 As Short
        Public Reserved3 As Integer
        Public Reserved4 As Integer
        Public Reserved5 As Double
        Public Reserved6 As Double
    End Structure

    ''' <summary>
    ''' The only structure here with an explicit StructLayout; Sequential repeats Visual Basic's
    ''' default for structures.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure SYSTEMTIME_CNDEX
        ''' <summary>
        ''' Eight 16-bit fields, 16 bytes in all, in the Win32 SYSTEMTIME order, with wDayOfWeek
        ''' between wMonth and wDay.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public wYear As Short
        <MarshalAs(UnmanagedType.U2)> Public wMonth As Short
        ''' <summary>
        ''' GetDateTime_C and SetDateTime_C carry no day-of-week value; only this structure holds
        ''' one.
        ''' </summary>
        <MarshalAs(UnmanagedType.U2)> Public wDayOfWeek As Short
        <MarshalAs(UnmanagedType.U2)> Public wDay As Short
        <MarshalAs(UnmanagedType.U2)> Public wHour As Short
        <MarshalAs(UnmanagedType.U2)> Public wMinute As Short
        <MarshalAs(UnmanagedType.U2)> Public wSecond As Short
        <MarshalAs(UnmanagedType.U2)> Public wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' Marshaled offsets: SystemTime 4 through 19, UnIdSeq 20, Code_Err 24, Process 28, Proc_Err
    ''' 30, FormatTxt 32 through 179, 180 bytes in all. No wrapper decodes FormatTxt;
    ''' ByteArrayLen(FormatTxt, 148) gives its text length.
    ''' </summary>
    Public Structure MSG_EMERGENCY
        '* Boot Identifier 
        <MarshalAs(UnmanagedType.U4)> Public BootID As Integer
        '* Data ora locale
        <MarshalAs(UnmanagedType.Struct)> Public SystemTime As SYSTEMTIME_CNDEX
        '* Identificativo di riga
        <MarshalAs(UnmanagedType.U4)> Public UnIdSeq As Integer
        '* Codice di errore
        <MarshalAs(UnmanagedType.U4)> Public Code_Err As Integer
        '* Risorsa 
        <MarshalAs(UnmanagedType.U2)> Public Process As Short
        '* Stato di Emergenza della risorsa 
        <MarshalAs(UnmanagedType.U2)> Public Proc_Err As Short
        '* Testo di errore 
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=148)> Public FormatTxt As Byte()
    End Structure

    ''' <summary>
    ''' Same 180-byte shape as MSG_EMERGENCY, with Comando at 30 and SubCom at 31 in place of
    ''' Proc_Err.
    ''' </summary>
    Public Structure MSG_ERROR
        '* Identificativo di BOOT 
        <MarshalAs(UnmanagedType.U4)> Public BootID As Integer
        '* Data ora locale 
        <MarshalAs(UnmanagedType.Struct)> Public SystemTime As SYSTEMTIME_CNDEX
        '* Identificativo di riga
        <MarshalAs(UnmanagedType.U4)> Public UnIdSeq As Integer
        '* Codice di errore 
        <MarshalAs(UnmanagedType.U4)> Public Code_Err As Integer
        '* Task di riferimento 
        <MarshalAs(UnmanagedType.U2)> Public Process As Short
        '* Comando 
        <MarshalAs(UnmanagedType.U1)> Public Comando As Byte
        '* Sottocomando 
        <MarshalAs(UnmanagedType.U1)> Public SubCom As Byte
        '* Testo di errore 
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=148)> Public FormatTxt As Byte()
    End Structure

    ''' <summary>
    ''' Code_Log at 24, Err_info at 28, FormatTxt at 32, 180 bytes in all.
    ''' </summary>
    Public Structure MSG_LOGS
        '* Identificativo di BOOT 
        <MarshalAs(UnmanagedType.U4)> Public BootID As Integer
        '* Data ora locale 
        <MarshalAs(UnmanagedType.Struct)> Public SystemTime As SYSTEMTIME_CNDEX
        '* Identificativo di riga 
        <MarshalAs(UnmanagedType.U4)> Public UnIdSeq As Integer
        '* Codice di errore 
        <MarshalAs(UnmanagedType.U4)> Public Code_Log As Integer
        '* Informazione addizionali 
        <MarshalAs(UnmanagedType.U4)> Public Err_info As Integer
        '* Testo di errore 
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=148)> Public FormatTxt As Byte()
    End Structure

    ''' <summary>
    ''' Linea at 28, FormatTxt at 32, 180 bytes in all.
    ''' </summary>
    Public Structure MSG_ANOMALY
        '* Identificativo di BOOT
        <MarshalAs(UnmanagedType.U4)> Public BootID As Integer
        '* Data ora locale
        <MarshalAs(UnmanagedType.Struct)> Public SystemTime As SYSTEMTIME_CNDEX
        '* Identificativo di riga
        <MarshalAs(UnmanagedType.U4)> Public UnIdSeq As Integer
        '* Codice di errore
        <MarshalAs(UnmanagedType.U4)> Public Code_Err As Integer
        '* Numero di linea
        <MarshalAs(UnmanagedType.U4)> Public Linea As Integer
        '* Testo della riga
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=148)> Public FormatTxt As Byte()
    End Structure

End Class

'************************************************************
' end of file
'************************************************************
