Imports System.IO

''' <summary>
''' Builds the static model (data_Static) from the aircraft model (data_AC), the parameter values
''' that UpdateParamBlk set and the options on the main form.
''' </summary>
Module MakeStaticMDL

    ''' <summary>
    ''' Texture name in the aircraft's list that, with Enable Decal checked, is pointed at
    ''' DECAL_USER; it is compared without regard to case.
    ''' </summary>
    Friend Const DECAL_NNUMBER As String = "DECAL_NNUMBER.BMP"
    Friend Const DECAL_USER As String = "Decal_User_Decal.bmp"

    ''' <summary>
    ''' The static model holds the aircraft's header (radius moved to the scenery place), an ISFT
    ''' naming the aircraft model, title and texture folder, and a "BGL " section: VAR_BASE32 to the
    ''' parameter block, a transform that lifts and pitches the model, the aircraft's code (left out
    ''' parts filled with NOOPs so every displacement lands where it did), then the block itself.
    ''' </summary>
    Friend Function MakeStaticModel() As Boolean
        Dim iBGL As Integer = FindSectionInRIFF(data_AC, 0, "BGL ")
        Dim iMDLH As Integer = FindSectionInRIFF(data_AC, 0, "MDLH")
        Dim iOffset As Integer, nOpCode As Integer, nSize As Integer, iEntry As Integer
        Dim code() As Byte
        Dim listPushed As New List(Of Boolean)
        Dim bKeep As Boolean
        Dim sTextureFolder As String = GetLastPathElement(GetTexturePath())
        Dim sName As String
        ' MakeDummyParamBlk fills block and leaves iOffset at its end; the ReDim after it cuts
        ' block to exactly iOffset bytes.
        Dim block(0) As Byte

        If data_AC(0) = 0 Or iBGL < 0 Or iMDLH < 0 Then
            MsgBox("The aircraft model has no header or code to convert.", MsgBoxStyle.Critical)
            Return False
        End If

        ' These lists and the name length are reset on each run, so they describe only the model
        ' made now.
        listMissingTextures.Clear()
        listTextureFilesUsed.Clear()
        nTextureName_Len = 0
        iOffset = iBGL + 8
        ' The code is copied out of data_AC, so the NOOP edits below leave the aircraft model
        ' unchanged and a later run can start again from it.
        code = GetBytes(data_AC, iOffset, SectionSize(data_AC, iBGL) - 8)

        iOffset = 0
        Do While iOffset < code.Length - 1
            nOpCode = BitConverter.ToUInt16(code, iOffset)
            nSize = OpCodeSize(nOpCode, code, iOffset)
            ' An unknown opcode gives no size to step by, so the run ends before data_Static is
            ' touched; the address is given in data_AC's offsets.
            If nSize <= 0 Then
                MsgBox("Unknown opcode (""" & nOpCode.ToString("x2") & """) at address 0h" & (iBGL + 8 + iOffset).ToString("x8") & ". The static model cannot be made.", MsgBoxStyle.Critical)
                Return False
            End If
            Select Case nOpCode
                Case OPCODE_BGL_ANIMATE
                    ' An animation is kept only when its parameter name is among the selected
                    ' ones; its choice is pushed so the TRANSFORM_END that closes it can follow
                    ' it.
                    bKeep = listAnimations_Selected.Contains(GetParameterName(code, iOffset + 6, BitConverter.ToInt32(code, iOffset + 2)))
                    listPushed.Add(bKeep)
                    If Not bKeep Then FillNoops(code, iOffset, nSize)
                Case OPCODE_BGL_TRANSFORM_MATRIX, OPCODE_BGL_TRANSFORM_INDIRECT, OPCODE_BGL_ANIMATE_INDIRECT
                    ' These transforms are always kept, but are still pushed so each TRANSFORM_END
                    ' pops the transform it closes.
                    listPushed.Add(True)
                Case OPCODE_BGL_TRANSFORM_END
                    ' The end of a left-out animation's transform goes with it.
                    If listPushed.Count > 0 Then
                        ' For example, a dropped ANIMATE wrapping a TRANSFORM_MATRIX: the inner
                        ' END pops True and stays, and the outer one pops False and becomes NOOPs;
                        ' an END with nothing pushed is left alone.
                        If Not listPushed(listPushed.Count - 1) Then FillNoops(code, iOffset, nSize)
                        listPushed.RemoveAt(listPushed.Count - 1)
                    End If
                Case OPCODE_BGL_CRASH_START
                    If Not SAMM.chkKeepCrash.Checked Then FillNoops(code, iOffset, nSize)
                Case OPCODE_BGL_SHADOW_VPOSITION, OPCODE_BGL_SHADOW_VICALL
                    ' Kill Shadow also clears nothing else here; the same box sets the gen_model
                    ' flag and adds the SHAD section further down.
                    If SAMM.chkKillShadow.Checked Then FillNoops(code, iOffset, nSize)
                Case OPCODE_BGL_TEXTURE_LIST
                    For iEntry = iOffset + 8 To iOffset + nSize - SIZE_TEXTURE Step SIZE_TEXTURE
                        sName = GetStringFromBytes(code, iEntry + 16, 64)
                        If sName = "" Then Continue For
                        ' Bits &HF00 of the entry's first Int32 give its kind; the comparison
                        ' binds tighter than And, so both tests must hold.
                        If (BitConverter.ToInt32(code, iEntry) And &HF00) = TEXTURE2_NIGHT And Not SAMM.chkNightTextures.Checked Then
                            ' A night texture left out is no longer referenced at all.
                            CopyBytes(New Byte(SIZE_TEXTURE - 1) {}, code, 0, (iEntry), SIZE_TEXTURE)
                            Continue For
                        End If
                        If sName.Equals(DECAL_NNUMBER, StringComparison.OrdinalIgnoreCase) Then
                            ' With Enable Decal unchecked, the decal entry stays as it is, with no
                            ' folder prefix, and is not counted as used.
                            If Not SAMM.chkDecal.Checked Then Continue For
                            sName = DECAL_USER
                        ElseIf Not FileExists(sPath_Textures_Source & "\" & sName, False) AndAlso Not listMissingTextures.Contains(sName) Then
                            listMissingTextures.Add(sName)
                        End If
                        sName = sTextureFolder & "\" & sName
                        CopyBytes(GetBytesFromString_ASCII(sName), code, 0, iEntry + 16, 64)
                        If Not listTextureFilesUsed.Contains(sName.ToLower()) Then listTextureFilesUsed.Add(sName.ToLower())
                        ' The longest name without the folder, backslash included: folder "tex"
                        ' and "tex\a.bmp" give 9 - 3 = 6.
                        nTextureName_Len = Math.Max(nTextureName_Len, sName.Length - sTextureFolder.Length)
                    Next
            End Select
            iOffset += nSize
        Loop

        ' The pose slots read back on reopen, and the shadow flag of gen_model.
        aParam(OFFSET_PARAM_STATIC_CG_HEIGHT) = New SPARAM(STR_PARAM_STATIC_CG_HEIGHT, "Float32", Nothing, nStatic_cg_Height_M, 4)
        aParam(OFFSET_PARAM_STATIC_PITCH) = New SPARAM(STR_PARAM_STATIC_PITCH, "Float32", Nothing, nStatic_Pitch, 4)
        aParam(OFFSET_PARAM_SCALE) = New SPARAM("model_scale", "Int32", Nothing, nScale, 4)
        iOffset = GetParameterIndex("gen_model")
        If iOffset >= 0 Then
            ' Only the NOSHADOW bit changes: OUTSIDE or NOSHADOW with Kill Shadow unchecked
            ' becomes OUTSIDE alone.
            aParam(iOffset).Value = (CType(aParam(iOffset).Value, UInt32) And Not CUInt(GEN_MODEL_NOSHADOW)) Or CUInt(IIf(SAMM.chkKillShadow.Checked, GEN_MODEL_NOSHADOW, 0))
        End If
        iOffset = 0
        MakeDummyParamBlk(block, iOffset)
        ReDim Preserve block(iOffset - 1)

        Using ms As New MemoryStream(), bw As New BinaryWriter(ms)
            bw.Write(GetBytes(data_AC, 0, 12))
            iOffset = iMDLH
            Dim header() As Byte = GetBytes(data_AC, iOffset, SectionSize(data_AC, iMDLH))
            nModelRadius = BitConverter.ToInt32(data_AC, OFFSET_RADIUS_AC)
            ' The header section is written right after the 12-byte RIFF header, so a file offset
            ' in the static model is 12 more than the index in header.
            CopyBytes(BitConverter.GetBytes(nModelRadius), header, 0, OFFSET_RADIUS_STATIC - 12, 4)
            bw.Write(header)
            ' The ISFT text holds the marker, the aircraft model name, the title (or the static
            ' name when there is no title) and the texture folder, split by "|" and ended by a
            ' zero byte.
            WriteSection(bw, "ISFT", GetBytesFromString_ASCII(STR_CONVERTED_WITH_SAMM & " " & sName_Mdl_AC & "|" &
                         If(Common.sTitle <> "", Common.sTitle, sName_Static) & "|" & sTextureFolder & Chr(0)))
            Using msBGL As New MemoryStream(), bwBGL As New BinaryWriter(msBGL)
                bwBGL.Write(OPCODE_BGL_VAR_BASE32)
                ' The block's distance from VAR_BASE32: 6 for the VAR_BASE32 itself, 66 for the
                ' matrix (opcode and sixteen Singles), the code, then 4 for TRANSFORM_END and
                ' RETURN.
                bwBGL.Write(6 + 66 + code.Length + 4)
                bwBGL.Write(OPCODE_BGL_TRANSFORM_MATRIX)
                Dim nPitch As Double = nStatic_Pitch * Math.PI / 180
                ' Rows of a 4x4 matrix: a rotation about the X axis by the pitch, and a last row
                ' that lifts the model by the cg height; at pitch 0 only the lift remains.
                For Each nValue As Single In New Single() {1, 0, 0, 0, 0, Math.Cos(nPitch), Math.Sin(nPitch), 0, 0, -Math.Sin(nPitch), Math.Cos(nPitch), 0, 0, nStatic_cg_Height_M, 0, 1}
                    bwBGL.Write(nValue)
                Next
                bwBGL.Write(code)
                bwBGL.Write(OPCODE_BGL_TRANSFORM_END)
                ' RETURN ends the code before the block, so the block's bytes are never run as
                ' instructions.
                bwBGL.Write(OPCODE_BGL_RETURN)
                bwBGL.Write(block)
                WriteSection(bw, "EXTE", MakeSection("BGL ", msBGL.ToArray()))
            End Using
            If SAMM.chkKillShadow.Checked Then WriteSection(bw, "SHAD", BitConverter.GetBytes(1))
            iOffset = FindSectionInRIFF(data_AC, 0, "CRAS")
            ' A CRAS section at offset 0 would be the RIFF header itself, so only a positive
            ' offset copies the whole section.
            If SAMM.chkKeepCrash.Checked And iOffset > 0 Then bw.Write(GetBytes(data_AC, iOffset, SectionSize(data_AC, iOffset)))
            bw.Flush()
            data_Static = ms.ToArray()
        End Using
        ' The RIFF size field counts everything after its first 8 bytes.
        CopyBytes(BitConverter.GetBytes(data_Static.Length - 8), data_Static, 0, 4, 4)

        Return True
    End Function

    Private Sub FillNoops(ByRef code() As Byte, ByVal iOffset As Integer, ByVal nSize As Integer)
        ' Each 2-byte step gets one NOOP: a 6-byte instruction becomes NOOPs at iOffset, iOffset +
        ' 2 and iOffset + 4.
        For iOffset = iOffset To iOffset + nSize - 2 Step 2
            CopyBytes(BitConverter.GetBytes(OPCODE_BGL_NOOP), code, 0, (iOffset), 2)
        Next
    End Sub

    Private Function MakeSection(ByVal sTag As String, ByVal body() As Byte) As Byte()
        Dim section() As Byte = GetBytesFromString_ASCII(sTag)

        ' Sections keep an even length.
        If body.Length Mod 2 = 1 Then ReDim Preserve body(body.Length)
        CopyBytes(BitConverter.GetBytes(body.Length), section, 0, 4, 4)
        CopyBytes(body, section, 0, 8, body.Length)
        ' This fixes the section at its tag, size field and padded body, 8 + body length bytes in
        ' all.
        ReDim Preserve section(body.Length + 7)
        Return section
    End Function

    Private Sub WriteSection(ByVal bw As BinaryWriter, ByVal sTag As String, ByVal body() As Byte)
        bw.Write(MakeSection(sTag, body))
    End Sub

    ''' <summary>
    ''' With Enable Decal, draws the registration (the nnumber parameter) on a bitmap in the
    ''' model's texture folder; without it, no such file stays there.
    ''' </summary>
    Friend Sub MakeDecal(ByVal sPath As String, ByVal bDecal As Boolean)
        Dim iParam As Integer = GetParameterIndex("nnumber")
        ' Without an nnumber parameter the registration falls back to sNNumber_Old.
        Dim sNNumber As String = If(iParam >= 0, CStr(aParam(iParam).Value), sNNumber_Old)

        If Not bDecal Then
            If FileExists(sPath, False) Then DeleteFile(sPath)
            Exit Sub
        End If
        ' The folder is made before the FileStream opens; FileMode.Create overwrites an older
        ' decal.
        CreateFolder(GetFolder(sPath))
        Using bmp As New Bitmap(256, 64), g As Graphics = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, 28, FontStyle.Bold, GraphicsUnit.Pixel),
              fs As New FileStream(sPath, FileMode.Create)
            g.Clear(Color.White)
            ' Black bold 28-pixel text at (4, 12) on a white 256 by 64 bitmap.
            g.DrawString(sNNumber, font, Brushes.Black, 4, 12)
            bmp.Save(fs, Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    ''' <summary>
    ''' In a compiled .bgl, every texture name "folder\file" of every model stored in it becomes
    ''' "folder%file", the names SaveTexturesForUse gives the files in a single texture folder.
    ''' </summary>
    Friend Sub SingleLayerTextures(ByVal sPathBgl As String)
        Dim data(0) As Byte
        Dim model() As Byte
        Dim nBytes As Integer = GetMdlFile(sPathBgl, data, True)
        Dim iModel As Integer, iOffset As Integer, iList As Integer, iEntry As Integer, nOccurrence As Integer
        Dim sName As String

        ' Each byte is tested for "RIFF" with "MDL" eight bytes on, so every model stored in the
        ' file is found wherever it lies.
        For iModel = 0 To nBytes - 12
            If GetStringFromBytes(data, iModel, 4) = "RIFF" AndAlso GetStringFromBytes(data, iModel + 8, 3) = "MDL" Then
                iOffset = iModel
                ' The model is its RIFF size plus the 8 bytes of tag and size field.
                model = GetBytes(data, iOffset, BitConverter.ToInt32(data, iModel + 4) + 8)
                nOccurrence = 1
                ' FindOpCode takes the occurrence number, so counting up visits each texture list
                ' in turn until it returns 0 or less.
                iList = FindOpCode(OPCODE_BGL_TEXTURE_LIST, model, nOccurrence)
                Do While iList > 0
                    For iEntry = iList + 8 To iList + OpCodeSize(OPCODE_BGL_TEXTURE_LIST, model, iList) - SIZE_TEXTURE Step SIZE_TEXTURE
                        sName = GetStringFromBytes(model, iEntry + 16, 64)
                        ' Only names with a backslash after the first character change; the swap
                        ' keeps the length, so the name still fits its 64 bytes.
                        If sName.IndexOf("\") > 0 Then CopyBytes(GetBytesFromString_ASCII(sName.Replace("\", "%")), model, 0, iEntry + 16, 64)
                    Next
                    nOccurrence += 1
                    iList = FindOpCode(OPCODE_BGL_TEXTURE_LIST, model, nOccurrence)
                Loop
                ' The edited model goes back where it was found before the whole file is saved.
                CopyBytes(model, data, 0, (iModel), model.Length)
            End If
        Next
        SaveMdlFile(sPathBgl, data, nBytes, False)
    End Sub

End Module
