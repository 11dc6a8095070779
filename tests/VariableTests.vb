''' <summary>
''' Tests that read and write controller variables, PLC memory and I/O remap tables. Each test
''' writes values, reads them back, and checks that they match or changed as expected. Wrong
''' variable kinds, indexes and ranges must fail with code 4, passed as Check's trailing argument.
''' </summary>
Public Class VariableTests
    <Fact>
    Public Sub J5_Variables()
        Dim c As Integer, n As Integer
        Dim s As Short = Open()
        Check(Cn.WriteVarWord_C(s, Cndex.MW_CODE, 1, 10, 3, New Short() {7, -8, 9}, c, n), c, n)
        ' Setting bit 0 of word 11 turns -8 (&HFFF8) into &HFFF9, which is -7, so the read-back
        ' expects {7, -7, 9}.
        Check(Cn.WriteVarWordBit_C(s, Cndex.MW_CODE, 1, 11, 0, 1, c, n), c, n)
        Dim words(2) As Short
        Check(Cn.ReadVarWord_C(s, Cndex.MW_CODE, 1, 10, 3, words, c, n), c, n)
        Assert.Equal(New Short() {7, -7, 9}, words)
        Check(Cn.WriteVarDouble_C(s, Cndex.GD_CODE, 0, 5, 2, New Double() {1.5, -2.25}, c, n), c, n)
        Dim doubles(1) As Double
        Check(Cn.ReadVarDouble_C(s, Cndex.GD_CODE, 0, 5, 2, doubles, c, n), c, n)
        Assert.Equal(New Double() {1.5, -2.25}, doubles)
        ' Both the write and the read pass 12 as the text length, and "SPINDLE" must come back
        ' unchanged.
        Check(Cn.WriteVarText_C(s, Cndex.SC_CODE, 2, 4, 12, "SPINDLE", c, n), c, n)
        Dim text As String = Nothing
        Check(Cn.ReadVarText_C(s, Cndex.SC_CODE, 2, 4, 12, text, c, n), c, n)
        Assert.Equal("SPINDLE", text)
    End Sub

    <Fact>
    Public Sub J6_PlcMemory()
        Dim c As Integer, n As Integer, length As Short
        Dim s As Short = Open()
        Dim data(13) As Byte
        data(10) = 1 : data(11) = 2 : data(12) = 3 : data(13) = 4
        ' Only data(10..13) hold values, and the reported length is offset plus count, 10 + 4 =
        ' 14.
        Check(Cn.GWrite_C(s, 2, 10, 4, data, length, c, n), c, n)
        Assert.Equal(14S, length)
        Dim back(13) As Byte
        Check(Cn.GRead_C(s, 2, 10, 4, back, length, c, n), c, n)
        Assert.Equal(14S, length)
        Assert.Equal(data, back)
        ' A count of 0 reports a length of 0.
        Check(Cn.GRead_C(s, 2, 10, 0, back, length, c, n), c, n)
        Assert.Equal(0S, length)
    End Sub

    <Fact>
    Public Sub J7_IoRemap()
        Dim c As Integer, n As Integer, count As Integer
        Dim s As Short = Open()
        Dim defs(1) As Cndex.REMAP_DEF
        defs(0).PhysAddr = 5 : defs(0).PhysBit = 2 : defs(0).LogicAddr = 6 : defs(0).LogicBit = 0
        defs(1).PhysAddr = 7 : defs(1).PhysBit = 1 : defs(1).IOMsgId = 42
        Check(Cn.WriteRemapDefinitions_C(s, 1, defs, 0, 0, c, n), c, n)
        Check(Cn.WriteRemapDefinitions_C(s, 1, New Cndex.REMAP_DEF() {defs(1)}, 0, 1, c, n), c, n)
        ' Word 5 = 4 sets bit 2 (binary 100), which makes the first definition's physical value 1.
        ' Word 6 = 0 leaves its logical bit 0 at 0.
        Check(Cn.WriteVarWord_C(s, Cndex.I_CODE, 0, 5, 2, New Short() {4, 0}, c, n), c, n)
        Dim back(3) As Cndex.REMAP_DEF
        Check(Cn.ReadRemapDefinitions_C(s, 4, back, 0, count, c, n), c, n)
        Assert.Equal(2, count)
        Assert.Equal(1, back(0).CurrPhysValue)
        Assert.Equal(0, back(0).CurrLogicValue)
        Assert.Equal(42, back(1).IOMsgId)
        Assert.Equal(0, back(1).CurrPhysValue)
        ' With 1 in that argument, the read reports 0 entries.
        Check(Cn.ReadRemapDefinitions_C(s, 4, back, 1, count, c, n), c, n)
        Assert.Equal(0, count)
    End Sub

    <Fact>
    Public Sub WrongKindIndexOrAreaFailsWith4()
        Dim c As Integer, n As Integer, length As Short
        Dim s As Short = Open()
        Dim words(1) As Short
        Check(Cn.ReadVarWord_C(s, Cndex.MD_CODE, 0, 0, 1, words, c, n), c, n, 4)
        ' Index 999 with count 2 is out of range for MW.
        Check(Cn.WriteVarWord_C(s, Cndex.MW_CODE, 0, 999, 2, words, c, n), c, n, 4)
        Check(Cn.ReadVarWord_C(s, Cndex.MW_CODE, 3, 0, 1, words, c, n), c, n, 4)
        Dim buffer(4095) As Byte
        ' Offset 4090 plus count 10 is 4100, which runs past the 4096-byte buffer.
        Check(Cn.GRead_C(s, 1, 4090, 10, buffer, length, c, n), c, n, 4)
    End Sub
End Class
