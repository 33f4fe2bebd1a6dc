' Builds and uses a parameter table, aParam, whose index is a parameter's byte offset inside a
' parameter block. InitParamBlk must run first: it walks the DICT section of data_AC record by
' record and matches each record's GUID against aDict to fill the entry at that offset. Slots
' covered by a multi-byte parameter stay untyped, and several readers map such a slot to the entry
' two slots earlier. The lookup and formatting functions read the table, and UpdateParamBlk
' changes values for one form control. MakeDummyParamBlk writes the values out and RestoreParamBlk
' reads them back, both with the same offset layout.
Partial Module ParamBlk
    '=========================================================================================================================
    'Argument block
    '=========================================================================================================================
    Public Structure SDICT
        ''' <summary>
        ''' Dictionary name of the parameter; InitParamBlk copies it into the SPARAM it builds.
        ''' </summary>
        Public Name As String
        Public Type As String
        Public Value As Object
        ''' <summary>
        ''' Compared case-insensitively against the record's GUID written in "{...}" form, so it
        ''' must carry the braces.
        ''' </summary>
        Public Guid As String
        ''' <summary>
        ''' Flag definitions that GetParameterMask uses to turn a 16-bit mask into names.
        ''' </summary>
        Public Flags() As SFLAGS
        Friend Sub New(ByVal sName As String, ByVal sType As String, ByVal sGuid As String, ByVal aFlags() As SFLAGS, ByVal nValue As Object)
            Name = sName
            Type = sType
            Guid = sGuid
            Flags = aFlags
            Value = nValue
        End Sub
    End Structure

    Public Structure SPARAM
        Public Name As String
        Public Type As String
        Public Flags() As SFLAGS
        Public Value As Object
        ''' <summary>
        ''' Byte size read from the DICT record; for CHAR types it is the buffer length, and strings
        ''' are read back as Size - 1 characters.
        ''' </summary>
        Public Size As Integer
        Friend Sub New(ByVal sName As String, ByVal sType As String, ByVal aFlags() As SFLAGS, ByVal nValue As Object, ByVal nSize As Integer)
            Name = sName
            Type = sType
            Flags = aFlags
            Value = nValue
            Size = nSize
        End Sub
    End Structure

    Public Structure SFLAGS
        ''' <summary>
        ''' A single flag whose Mask is &amp;HFFFF is treated as a boolean by GetParameterMask
        ''' rather than as a bit.
        ''' </summary>
        Public Mask As UInt16
        Public Name As String
        Friend Sub New(ByVal nMask As UInt16, ByVal sName As String)
            Mask = nMask
            Name = sName
        End Sub
    End Structure

    Friend Const STR_PARAM_STATIC_CG_HEIGHT As String = "static_cg_height"
    Friend Const STR_PARAM_STATIC_PITCH As String = "static_pitch"

    Friend Const OFFSET_PARAM_STATIC_CG_HEIGHT As Integer = 44
    Friend Const OFFSET_PARAM_STATIC_PITCH As Integer = 48

    Friend Const OFFSET_PARAM_SCALE As Integer = 146

    'SimObject flags
    Friend Const GEN_MODEL_INSIDE As UShort = &H1
    ''' <summary>
    ''' GEN_MODEL_ONGROUND (&amp;H2000) is the bit UpdateParamBlk clears and sets for the gear-up
    ''' checkbox.
    ''' </summary>
    Friend Const GEN_MODEL_OUTSIDE As UShort = &H2
    Friend Const GEN_MODEL_DOWNWARD As UShort = &H8
    Friend Const GEN_MODEL_FRONT As UShort = &H10
    Friend Const GEN_MODEL_REAR As UShort = &H20
    Friend Const GEN_MODEL_NOSHADOW As UShort = &H1000
    Friend Const GEN_MODEL_ONGROUND As UShort = &H2000
    Friend Const GEN_MODEL_HARDWARE As UShort = &H4000
    Friend Const GEN_MODEL_DISPLAY As UShort = &H8000

    'New model part visibility flags
    Friend Const VISIBLE_RIGHTWING As UShort = &H1
    Friend Const VISIBLE_LEFTWING As UShort = &H2
    Friend Const VISIBLE_TAIL As UShort = &H4
    Friend Const VISIBLE_ALLOTHER As UShort = &H8
    Friend Const VISIBLE_ENDCAP_LEFT As UShort = &H10
    Friend Const VISIBLE_ENDCAP_RIGHT As UShort = &H20
    Friend Const VISIBLE_ENDCAP_TAIL As UShort = &H40
    ''' <summary>
    ''' VISIBLE_PILOT (&amp;H80) is toggled in parts_visible by UpdateParamBlk.
    ''' </summary>
    Friend Const VISIBLE_PILOT As UShort = &H80
    Friend Const VISIBLE_LEFTWINGTIP As UShort = &H100
    Friend Const VISIBLE_RIGHTWINGTIP As UShort = &H200
    Friend Const VISIBLE_NOSE As UShort = &H800
    Friend Const VISIBLE_ENGINE_0 As UShort = &H1000
    Friend Const VISIBLE_ENGINE_1 As UShort = &H2000
    Friend Const VISIBLE_ENGINE_2 As UShort = &H4000
    Friend Const VISIBLE_ENGINE_3 As UShort = &H8000
    ''' <summary>
    ''' &amp;H80F is &amp;H800 plus &amp;HF, i.e. RIGHTWING, LEFTWING, TAIL, ALLOTHER and NOSE
    ''' combined.
    ''' </summary>
    Friend Const VISIBLE_ALLPARTS As UShort = &H80F

    ''' <summary>
    ''' Byte length of the index word plus the mask word that GetParameterMask reads.
    ''' </summary>
    Friend Const PARBLK_OFFSET_DUMMY_INPUT = 4
    Friend Const PARBLK_OFFSET_DUMMY_OUTPUT = 8

    '=========================================================================================================================
    'DICT
    '=========================================================================================================================
    Private aDict(108) As SDICT
    ''' <summary>
    ''' Upper bounds are fixed here; these arrays are referenced only through the SDICT Flags
    ''' fields.
    ''' </summary>
    Private aFlags_g_LightStates(8) As SFLAGS
    Private aFlags_EndCaps1(15) As SFLAGS
    Private aFlags_EndCaps2(13) As SFLAGS
    Private aFlags_Damaged0(3) As SFLAGS
    Private aFlags_Crash_Check(0) As SFLAGS

    '=========================================================================================================================
    'PARAM
    '=========================================================================================================================
    Friend aParam() As SPARAM

    '==========================================================================================================================
    Friend Sub InitParamBlk(ByVal bFullInit As Boolean)
        Dim iOffset_AC As Integer, iPrior As Integer, iOffset As Integer,
            sName As String = "", sType As String = "", nSize As Integer
        ' Indexed by the record's leading Int32 type code; code 0 marks a name-text record, so
        ' slot 0 is never used as a type.
        Dim aTypes() As String = {"", "Float32", "UInt32", "String", "UInt16", "Guid", "Flags16", "Angl16"}
        Dim sParam As New SPARAM("", "", Nothing, 0, 0)

        'Initialize structures
        InitParams(bFullInit)

        ' FindSectionInRIFF returns -1 when there is no DICT section, and then the table is left
        ' as InitParams set it.
        iOffset_AC = FindSectionInRIFF(data_AC, 0, "DICT")
        If iOffset_AC <> -1 Then
            Dim iEnd As Integer = SectionEnd(data_AC, iOffset_AC)
            ' Skips the 8-byte section header so the offset points at the first record.
            iOffset_AC += 8
            While iOffset_AC <= iEnd
                iPrior = BitConverter.ToInt32(data_AC, iOffset_AC)
                ' A zero type code means the record carries 24 characters of name text at +4,
                ' which are appended to sName.
                If iPrior = 0 Then
                    sName &= GetStringFromBytes(data_AC, iOffset_AC + 4, 24)
                Else
                    ' Pending name text belongs to the previous typed record, whose offset is
                    ' still in iOffset, so name records follow the record they name.
                    If sName <> "" Then
                        ' Text from the first "#" on is dropped unless the name starts with "#";
                        ' for example, "flaps#2" becomes "flaps".
                        If Not sName.StartsWith("#") Then sName = sName.Substring(0, (sName & "#").IndexOf("#"))
                        aParam(iOffset).Name = sName
                    End If
                    ' Codes 1 to 7 map to aTypes; anything else becomes "Unknown". This type is
                    ' only used when no aDict GUID matches.
                    If iPrior > 0 And iPrior <= aTypes.GetUpperBound(0) Then
                        sType = aTypes(iPrior)
                    Else
                        sType = "Unknown"
                    End If
                    ' Searches aDict from the top down and stops at the first GUID match; iPrior
                    ' ends at -1 if nothing matches.
                    iPrior = aDict.GetUpperBound(0)
                    While iPrior >= 0
                        If ("{" & MakeGuidFromBytes(data_AC, iOffset_AC + 12).ToString() & "}").Equals(aDict(iPrior).Guid, StringComparison.OrdinalIgnoreCase) Then Exit While
                        iPrior -= 1
                    End While
                    nSize = BitConverter.ToInt32(data_AC, iOffset_AC + 8)
                    If iPrior >= 0 Then
                        ' The NNumber entry takes sNNumber_Old as its value when that is
                        ' non-empty, otherwise the dictionary default.
                        If aDict(iPrior).Name.Equals("NNumber", StringComparison.OrdinalIgnoreCase) AndAlso sNNumber_Old <> "" Then
                            sParam = New SPARAM(aDict(iPrior).Name, aDict(iPrior).Type, aDict(iPrior).Flags, sNNumber_Old, nSize)
                        Else
                            sParam = New SPARAM(aDict(iPrior).Name, aDict(iPrior).Type, aDict(iPrior).Flags, aDict(iPrior).Value, nSize)
                        End If
                    Else
                        ' An unmatched record gets an empty name and no flags, so the name-based
                        ' functions skip it unless a following name record names it.
                        sParam = New SPARAM("", sType, Nothing, 0, nSize)
                    End If
                    ' The Int32 at +4 is the parameter's byte offset and becomes its index in
                    ' aParam.
                    iOffset = BitConverter.ToInt32(data_AC, iOffset_AC + 4)
                    If iOffset >= aParam.Count() Then
                        ' Grows the table so the parameter's bytes fit; for example, offset 44
                        ' with size 4 gives upper bound 47, and Count is 48. Entry 0's Value is
                        ' then set to that count.
                        ReDim Preserve aParam(iOffset + nSize - 1)
                        aParam(0).Value = aParam.Count
                    End If
                    aParam(iOffset) = sParam
                    sName = ""
                End If
                ' Every record, name or typed, takes SIZE_DICTIONARY bytes.
                iOffset_AC += SIZE_DICTIONARY
            End While
            ' Applies name text that followed the last typed record, with the same "#" rule.
            If sName <> "" Then aParam(iOffset).Name = If(sName.StartsWith("#"), sName, sName.Substring(0, (sName & "#").IndexOf("#")))
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterIndex(ByVal sName As String) As Integer
        ' Scans from the last entry down, so with duplicate names the highest index wins; -1 means
        ' not found.
        GetParameterIndex = aParam.Count() - 1
        While GetParameterIndex >= 0
            If aParam(GetParameterIndex).Name IsNot Nothing AndAlso aParam(GetParameterIndex).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then Exit Function
            GetParameterIndex -= 1
        End While
        Return GetParameterIndex
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function ParameterValueSet(ByVal sName As String) As Integer
        ' Returns 1 if the value is set, 0 if it is not, and -1 if the name is missing or the
        ' check below cannot be made.
        Dim i As Integer = -1

        For iParam As Integer = 0 To aParam.Count() - 1
            If aParam(iParam).Name IsNot Nothing AndAlso aParam(iParam).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
                Dim sType As String = aParam(iParam).Type
                If sType IsNot Nothing Then
                    If sType.ToUpper().StartsWith("CHAR") Then
                        ' VB converts True to -1, so the negation gives 1 for a non-empty string
                        ' or a non-zero number.
                        i = -CInt(aParam(iParam).Value.ToString() <> "")
                    Else
                        i = -CInt(CType(aParam(iParam).Value, Int32) <> 0)
                    End If
                    Exit For
                End If
                ' An untyped slot is treated as the upper half of the 32-bit entry two slots back.
                If aParam(iParam - 2).Type Is Nothing Then Exit For
                ' For example, &H7FFF0000 \ 65536 is 32767, which is non-zero, so the result is 1.
                i = -CInt((CType(aParam(iParam - 2).Value, Int32) \ 65536) <> 0)
                Exit For
            End If
        Next
        Return i
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterValue_Obj_Int(ByVal sName As String) As Integer
        Dim Value As Object
        Try
            Value = 0
            ' Uses the first match in ascending order, unlike GetParameterIndex. Not found or an
            ' error while searching gives 0.
            For iParam As Integer = 0 To aParam.Count() - 1
                If aParam(iParam).Name IsNot Nothing AndAlso aParam(iParam).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
                    Value = aParam(iParam).Value
                    Exit Try
                End If
            Next
        Catch ex As Exception
            Value = 0
        End Try
        ' The Object value is converted to Integer here.
        Return Value
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterValue_Int(ByVal iParam As Integer) As Integer
        ' Gives 0 for an out-of-range index or when the bOverride/iOverride test fails.
        If iParam >= 0 AndAlso
           iParam < aParam.Count() AndAlso
           (Not bOverride Or iOverride = -1) Then
            Dim sType As String = aParam(iParam).Type
            If sType IsNot Nothing Then
                If sType.ToUpper().StartsWith("CHAR") Then
                    ' The Boolean converts to Integer, so a non-empty string returns -1 and an
                    ' empty one returns 0.
                    Return (aParam(iParam).Value.ToString() <> "")
                Else
                    Return (CType(aParam(iParam).Value, Int32))
                End If
            ElseIf aParam(iParam - 2).Type IsNot Nothing Then
                ' An untyped slot reads as the high 16 bits of the Int32 two slots back;
                ' &H7FFF0000 gives 32767.
                Return (CType(aParam(iParam - 2).Value, Int32) \ 65536)
            End If
        End If
        Return 0
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterValue_Sng(ByVal iParam As Integer) As Single
        ' Index 0 and untyped slots return 0.
        If iParam > 0 AndAlso
           iParam < aParam.Count() AndAlso
           (Not bOverride Or iOverride = -1) AndAlso
           (aParam(iParam).Type IsNot Nothing) Then
            Return (CType(aParam(iParam).Value, Single))
        End If
        Return 0
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterMask(ByRef data() As Byte, ByVal iOffset As Integer) As String
        Dim iIndex As Integer, iMask As UInt16, iFlag As Integer, sName As String, sMask As String, sIndex As String
        ' Requires data's upper bound to exceed iOffset + 4 before reading the index and mask
        ' words; otherwise the result is BGL_ERROR.
        If data.GetUpperBound(0) > (iOffset + PARBLK_OFFSET_DUMMY_INPUT) Then
            iIndex = BitConverter.ToUInt16(data, iOffset)
            iMask = BitConverter.ToUInt16(data, iOffset + 2)
            iOffset += PARBLK_OFFSET_DUMMY_INPUT
            ' An unnamed index shows as decimal and hex; 300 gives "300/0x12c", followed by the
            ' mask, e.g. "   0x0010".
            sIndex = iIndex & "/0x" & Format(iIndex, "x")
            sMask = "   0x" & Format(iMask, "x4")
            If iIndex < aParam.Count() Then
                sName = aParam(iIndex).Name
                If sName <> "" Then
                    sIndex = sName
                    If aParam(iIndex).Flags IsNot Nothing Then
                        ' Several flags, or one flag that is not &HFFFF, are treated as bit flags.
                        ' A single &HFFFF flag is treated as a boolean.
                        If aParam(iIndex).Flags.GetUpperBound(0) > 0 Or aParam(iIndex).Flags(0).Mask <> UShort.MaxValue Then
                            sName = ""
                            For iFlag = 0 To aParam(iIndex).Flags.GetUpperBound(0)
                                ' Every flag whose bits overlap iMask contributes its name; with
                                ' masks &H1 and &H2 and iMask &H3, both names are joined with "/".
                                If (iMask And aParam(iIndex).Flags(iFlag).Mask) Then
                                    If sName <> "" Then sName &= "/"
                                    sName &= aParam(iIndex).Flags(iFlag).Name
                                End If
                            Next
                            sMask = sName
                        Else
                            ' A flag named "True" shows "True" for a non-zero mask. Any other name
                            ' inverts this, showing "True" only for a zero mask.
                            If aParam(iIndex).Flags(0).Name = "True" Then
                                sMask = CType(iMask <> 0, String)
                            Else
                                sMask = CType(iMask = 0, String)
                            End If
                        End If
                        ' The result then reads as the parameter name, ".", and the flag text.
                        sMask = "." & sMask
                    End If
                End If
            End If
        Else
            sIndex = BGL_ERROR
            sMask = ""
        End If
        Return (sIndex & sMask)
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function GetParameterName(ByRef data() As Byte, ByVal iOffset As Integer, ByVal iVarBase As Integer) As String
        Dim iIndex As Integer, sTemp As String
        ' Needs iOffset of at least 2 and an index word within data; otherwise the result is
        ' BGL_ERROR.
        If iOffset >= 2 And data.GetUpperBound(0) > iOffset Then
            iIndex = BitConverter.ToUInt16(data, iOffset)
            GetParameterName = iIndex & "/0x" & Format(iIndex, "x")
            ' iVarBase 0 means a global variable, which is not looked up in aParam; 300 gives
            ' "Global Var: 300/0x12c".
            If iVarBase = 0 Then
                GetParameterName = "Global Var: " & GetParameterName
            ElseIf (Not bOverride Or iOverride = 1) And iIndex < (aParam.Count() - 1) Then
                sTemp = aParam(iIndex).Name
                If sTemp <> "" Then
                    GetParameterName = sTemp
                Else
                    ' An unnamed slot takes the name of the entry two slots back with " (UB)",
                    ' matching the upper-half rule used by the value readers; if that name is also
                    ' empty, the numeric form stays.
                    sTemp = aParam(iIndex - 2).Name
                    If sTemp <> "" Then GetParameterName = sTemp & " (UB)"
                End If
            Else
                GetParameterName &= " (Unrecognized)"
            End If
        Else
            GetParameterName = BGL_ERROR
        End If
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Friend Function SetParameterValue(ByVal sName As String, ByVal oValue As Object) As Boolean
        Dim iIndex As Integer, sType As String

        SetParameterValue = False
        Try
            ' Uses the first matching name; if none matches, the result is False and no message is
            ' shown.
            For iIndex = 0 To aParam.Count - 1
                If aParam(iIndex).Name IsNot Nothing AndAlso aParam(iIndex).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
                    sType = aParam(iIndex).Type.ToUpper()
                    If sType.StartsWith("CHAR") Then
                        ' A string must be shorter than Size characters, as only Size - 1 are read
                        ' back. A longer one returns False without a message.
                        SetParameterValue = (CType(oValue, String).Length() < aParam(iIndex).Size)
                        If Not SetParameterValue Then Exit Try
                    ElseIf sType.EndsWith("16") Then
                        oValue = CType(oValue, Int16)
                    ElseIf sType.Equals("FLOAT32") Then
                        oValue = CType(oValue, Single)
                    Else
                        oValue = CType(oValue, Int32)
                    End If
                    SetParameterValue = True
                    ' Exit Try leaves the loop with iIndex still on the matched entry, which the
                    ' assignment below relies on.
                    Exit Try
                End If
            Next
        Catch ex As Exception
            MsgBox("Invalid entry", MsgBoxStyle.Critical)
        End Try
        ' The value is stored only after conversion succeeded, so a failed entry leaves the old
        ' value.
        If SetParameterValue Then
            aParam(iIndex).Value = oValue
        End If
    End Function

    '------------------------------------------------------------------------------
    Friend Sub UpdateParamBlk(ByRef control As Object)
        Dim value As Object, iIndex As Integer = 0
        ' Every named entry is written back, but only entries tied to the passed control change;
        ' the others keep their own value.
        For iIndex = 0 To aParam.Count() - 1
            If aParam(iIndex).Name <> "" Then
                value = aParam(iIndex).Value
                ' Name tests here are case-sensitive, except crash_check. For gen_model,
                ' &HFFFFDFFF clears GEN_MODEL_ONGROUND, which is set again only when the gear box
                ' is unchecked; &H2001 with the box checked becomes &H0001.
                If aParam(iIndex).Name.Equals("gen_model") And control Is SAMM.chkGearUp Then
                    value = CType(value, UInt32) And &HFFFFDFFF
                    value = CType(value, UInt32) Or CType(IIf(CType(control, CheckBox).Checked, 0, GEN_MODEL_ONGROUND), UInt32)
                ElseIf aParam(iIndex).Name.Equals("l_gear") Or aParam(iIndex).Name.Equals("r_gear") Or aParam(iIndex).Name.Equals("c_gear") Or aParam(iIndex).Name.Equals("aux_gear") Then
                    If control Is SAMM.chkGearUp Then
                        ' Gear up gives 0 and gear down gives 150.
                        value = CType(IIf(CType(control, CheckBox).Checked, 0, 150), Single)
                    End If
                ElseIf aParam(iIndex).Name.Contains("_spoiler") Then
                    If control Is SAMM.chkSpoilers Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.StartsWith("thrust_rev") Or aParam(iIndex).Name.Equals("l_thrust_rev") Or aParam(iIndex).Name.Equals("r_thrust_rev") Then
                    If control Is SAMM.chkReversers Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.Equals("Door_Passenger") Or aParam(iIndex).Name.Equals("f_canopy") Then
                    If control Is SAMM.chkFrontDoors Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.Equals("Door_Cargo") Or aParam(iIndex).Name.Equals("r_canopy") Then
                    If control Is SAMM.chkRearDoors Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.Equals("nnumber") Then
                    If control Is SAMM.chkDecal Then
                        value = CType(IIf(CType(control, CheckBox).Checked, sNNumber_Old, ""), String)
                    End If
                ElseIf aParam(iIndex).Name.Contains("_wingfold") Then
                    If control Is SAMM.chkWingsFolded Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.Equals("tailhook") Then
                    If control Is SAMM.chkTailHook Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.Equals("concorde_nose") Then
                    If control Is SAMM.chkNoseDropped Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.StartsWith("cowl_flaps") Then
                    If control Is SAMM.chkCowlFlaps Then
                        value = CType(IIf(CType(control, CheckBox).Checked, 100, 0), Single)
                    End If
                ElseIf aParam(iIndex).Name.StartsWith("parts_visible") Then
                    If control Is SAMM.chkPilot Then
                        ' Clears the pilot bit &H80 and sets it again only when the box is
                        ' checked; the other visibility bits are kept.
                        value = (CType(value, UInt16) And Not VISIBLE_PILOT) Or CType(IIf(CType(control, CheckBox).Checked, VISIBLE_PILOT, 0), Int16)
                    End If
                ElseIf aParam(iIndex).Name.StartsWith("engine") And "0123".IndexOf(aParam(iIndex).Name(aParam(iIndex).Name.Length - 1)) >= 0 Then
                    If control Is SAMM.chkEngineOn Then
                        ' &H7FFF0000 puts 32767 in the upper half, the half that ParameterValueSet
                        ' and GetParameterValue_Int read through the untyped slot.
                        value = CType(IIf(CType(control, CheckBox).Checked, &H7FFF0000, 0), Int32)
                    End If
                ElseIf aParam(iIndex).Name.Contains("_pct_lead_edge_flap") Then
                    If control Is SAMM.tbFlaps_LE Then
                        ' Val reads the leading number of the text, so "25abc" gives 25 and
                        ' non-numeric text gives 0.
                        value = CSng(Val(CType(control, TextBox).Text))
                    End If
                ElseIf aParam(iIndex).Name.Contains("_pct_trail_edge_flap") Or aParam(iIndex).Name.Contains("_flap_key") Then
                    If control Is SAMM.tbFlaps_TE Then
                        value = CSng(Val(CType(control, TextBox).Text))
                    End If
                ElseIf aParam(iIndex).Name.Equals("crash_check", StringComparison.OrdinalIgnoreCase) Then
                    If control Is SAMM.chkKeepCrash Then
                        ' Gives 0 when unchecked and non-zero when checked, which
                        ' GetParameterMask's boolean form tests with "<> 0".
                        value = CType(CType(control, CheckBox).Checked, UShort)
                    End If
                End If
                aParam(iIndex).Value = value
            End If
        Next
    End Sub

    '------------------------------------------------------------------------------
    Friend Sub MakeDummyParamBlk(ByRef data() As Byte, ByRef iOffset As Integer)
        Dim bytesOut() As Byte = Nothing
        ' Each value is written at iOffset plus its table index, so the block keeps the DICT
        ' offsets.
        For iIndex As Integer = 0 To aParam.Count() - 1
            If aParam(iIndex).Name <> "" Then
                Dim sType As String = aParam(iIndex).Type.ToUpper()
                Select Case sType
                    Case "INT16", "ANGL16"
                        bytesOut = BitConverter.GetBytes(CType(aParam(iIndex).Value, Int16))
                    Case "UINT16", "FLAGS16"
                        bytesOut = BitConverter.GetBytes(CType(aParam(iIndex).Value, UInt16))
                    Case "INT32"
                        bytesOut = BitConverter.GetBytes(CType(aParam(iIndex).Value, Int32))
                    Case "UINT32", "FLAGS32"
                        bytesOut = BitConverter.GetBytes(CType(aParam(iIndex).Value, UInt32))
                    Case "FLOAT32"
                        bytesOut = BitConverter.GetBytes(CType(aParam(iIndex).Value, Single))
                    Case Else
                        If sType.StartsWith("CHAR") Then
                            bytesOut = Utilities.GetBytesFromString_ASCII(aParam(iIndex).Value.ToString())
                            ' CHAR values are cut or zero-padded to exactly Size bytes.
                            ReDim Preserve bytesOut(aParam(iIndex).Size - 1)
                        Else
                            ' Types outside the listed cases write nothing, leaving those bytes as
                            ' they were.
                            bytesOut = Nothing
                        End If
                End Select
                If bytesOut IsNot Nothing Then
                    Utilities.CopyBytes(bytesOut, data, 0, iOffset + iIndex, -1)
                End If
            End If
        Next
        ' Moves the caller's offset past the whole block, one byte per table slot.
        iOffset += aParam.Count()
    End Sub

    ''' <summary>
    ''' Reads values back from the layout MakeDummyParamBlk writes, entry i at the starting iOffset
    ''' plus i; the caller's offset is not moved.
    ''' </summary>
    Friend Sub RestoreParamBlk(ByRef data() As Byte, ByVal iOffset As Integer)
        For iParam As Integer = 0 To aParam.Count() - 1
            If aParam(iParam).Name <> "" Then
                Dim value As Object = Nothing, sType As String = aParam(iParam).Type
                Select Case sType.ToUpper()
                    Case "INT16", "ANGL16"
                        value = BitConverter.ToInt16(data, iOffset)
                    Case "UINT16", "FLAGS16"
                        value = BitConverter.ToUInt16(data, iOffset)
                    Case "INT32"
                        value = BitConverter.ToInt32(data, iOffset)
                    Case "UINT32", "FLAGS32"
                        value = BitConverter.ToUInt32(data, iOffset)
                    Case "FLOAT32"
                        value = BitConverter.ToSingle(data, iOffset)
                    Case Else
                        If sType.StartsWith("CHAR") Then
                            ' Reads Size - 1 characters, which is why SetParameterValue needs
                            ' strings shorter than Size.
                            value = GetStringFromBytes(data, iOffset, aParam(iParam).Size - 1)
                        Else
                            ' Unrecognised types get Nothing as their value.
                            value = Nothing
                        End If
                End Select
                aParam(iParam).Value = value
            End If
            ' Advances one byte per slot, named or not, so each entry's position stays equal to
            ' its index.
            iOffset += 1
        Next
    End Sub
End Module
