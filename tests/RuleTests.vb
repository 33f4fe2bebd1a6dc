Imports Make_Static_Model

Public Class RuleTests

    ''' <summary>
    ''' Each value becomes two bytes in machine byte order, so Code(&amp;HAD) is one opcode word.
    ''' </summary>
    Private Shared Function Code(ParamArray values() As Short) As Byte()
        Return values.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    <Fact>
    Public Sub OpCodeSizeReadsFixedAndVariableLengths()
        ' The opcode table must be filled before OpCodeSize or JumpTo is used.
        Common.Initialize_OpCodes()
        ' &HAD has a fixed size of 18: an opcode Short and four Int32s, the layout
        ' SampleAircraft.Animate emits.
        Assert.Equal(18, Common.OpCodeSize(&HAD, Code(&HAD), 0))
        ' For &HB9 the count is the word at +6 (12 here): 2 × 12 + 8 = 32. Triangle's B9 with
        ' count 3 is 14 bytes.
        Assert.Equal(2 * 12 + 8, Common.OpCodeSize(&HB9, Code(&HB9, 0, 3, 12), 0))
        ' For &HB5 the count is at +2: 3 vertices × 32 + 8 = 104.
        Assert.Equal(3 * 32 + 8, Common.OpCodeSize(&HB5, Code(&HB5, 3), 0))
        Assert.Equal(2 * 44 + 4, Common.OpCodeSize(&HBF, Code(&HBF, 2), 0))
        ' &H96 carries its own size in the word at +2.
        Assert.Equal(40, Common.OpCodeSize(&H96, Code(&H96, 40), 0))
        Assert.Equal(0, Common.OpCodeSize(&H1, Code(&H1), 0))
        ' Opcode 0x0001 gives 0 and 300 gives -1; the two outcomes differ.
        Assert.Equal(-1, Common.OpCodeSize(300, Code(300), 0))
    End Sub

    <Fact>
    Public Sub JumpToFollowsTheConditionOnTheParameterValue()
        Common.Initialize_OpCodes()
        Common.data_AC = SampleAircraft.MakeModel()
        ParamBlk.InitParamBlk(True)
        ' IFIN1 on l_gear (150 by default): in range goes on, out of range jumps by the displacement.
        Assert.Equal(10, Common.JumpTo(Code(&H24, 40, 12, 100, 200), 0, 10))
        Assert.Equal(40, Common.JumpTo(Code(&H24, 40, 12, 0, 100), 0, 10))
        ' IFIN2 needs both parameters in range.
        Assert.Equal(-8, Common.JumpTo(Code(&H1C, -8, 12, 100, 200, 16, 0, 100), 0, 16))
        ' IFMSK on gen_model: the outside bit is set, the no-shadow bit is not.
        Assert.Equal(8, Common.JumpTo(Code(&H39, 30, 4, ParamBlk.GEN_MODEL_OUTSIDE), 0, 8))
        Assert.Equal(30, Common.JumpTo(Code(&H39, 30, 4, ParamBlk.GEN_MODEL_NOSHADOW), 0, 8))
        ' A parameter past the block always jumps.
        Assert.Equal(30, Common.JumpTo(Code(&H24, 30, 2000, 0, 0), 0, 10))
    End Sub

    <Fact>
    Public Sub InitParamBlkNamesKnownGuidsFromTheDictionaryAndUnknownOnesFromNameRecords()
        Common.data_AC = SampleAircraft.MakeModel()
        Common.sNNumber_Old = ""
        ParamBlk.InitParamBlk(True)
        Assert.Equal(150, ParamBlk.aParam.Count())
        Assert.Equal(150, ParamBlk.aParam(0).Value)
        Assert.Equal("Float32", ParamBlk.aParam(12).Type)
        Assert.Equal(150.0F, ParamBlk.aParam(12).Value)
        ' The name record holds "custom_lever#1", yet the parameter is named custom_lever.
        Assert.Equal("custom_lever", ParamBlk.aParam(72).Name)
        Assert.Equal("Float32", ParamBlk.aParam(72).Type)
        Assert.Equal(0, ParamBlk.aParam(72).Value)
        Assert.Equal("static_cg_height", ParamBlk.aParam(ParamBlk.OFFSET_PARAM_STATIC_CG_HEIGHT).Name)
        ' A new model starts afresh, with the static model's own slots only.
        Common.data_AC = System.Text.Encoding.ASCII.GetBytes("RIFF").Concat(BitConverter.GetBytes(4)).Concat(System.Text.Encoding.ASCII.GetBytes("MDL8")).Concat(New Byte(15) {}).ToArray()
        ParamBlk.InitParamBlk(True)
        Assert.Equal({"static_cg_height", "static_pitch", "model_scale"}, ParamBlk.aParam.Where(Function(p) p.Name <> "").Select(Function(p) p.Name))
    End Sub

    <Fact>
    Public Sub ASixteenBitParameterWithItsTopBitSetReadsAsSet()
        Common.data_AC = SampleAircraft.MakeModel()
        ParamBlk.InitParamBlk(True)
        ' Keep Crash Code stores crash_check as UShort 65535.
        ParamBlk.aParam(ParamBlk.GetParameterIndex("crash_check")).Value = UShort.MaxValue
        Assert.Equal(1, ParamBlk.ParameterValueSet("crash_check"))
    End Sub

    <Fact>
    Public Sub FileWritesKeepOtherBytesAndReportFailureAndByteCopiesStopAtTheSourceEnd()
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "samm-block-" & Guid.NewGuid().ToString("N") & ".dat")
        IO.File.WriteAllBytes(sPath, {1, 2, 3, 4, 5, 6})
        ' WriteDataFile writes two bytes at offset 2 and leaves the rest of the file as it was.
        Assert.True(Utilities.WriteDataFile(sPath, {9, 9}, 2, 2))
        Assert.Equal(New Byte() {1, 2, 9, 9, 5, 6}, IO.File.ReadAllBytes(sPath))
        ' SaveMdlFile reports failure by returning False.
        Assert.False(Utilities.SaveMdlFile("", New Byte() {1}, 1, False))
        Dim iOffset As Integer = 4
        ' Only bytes 4 and 5 exist from offset 4, so the other two result bytes stay 0.
        Assert.Equal(New Byte() {5, 6, 0, 0}, Utilities.GetBytes({1, 2, 3, 4, 5, 6}, iOffset, 4))
    End Sub

End Class
