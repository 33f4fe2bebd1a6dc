''' <summary>
''' Shared state and helpers for turning an aircraft .mdl into a static model. The file is read as
''' RIFF sections and the BGL code inside them is walked by following its jumps and calls. The
''' module holds the opcode table and the section-navigation helpers. It also holds the control-flow
''' tracer, the bglcomp.exe wrapper, texture copying and in-place rescaling, plus the many
''' module-level fields these routines and the forms read and write. Initialize_OpCodes must run
''' before OpCodeSize or FindOpCode. Until it runs, every aOpCodes slot has size 0, so every opcode
''' counts as unknown.
''' </summary>
Module Common

#Region "       Declarations"

    ''' <summary>
    ''' One aOpCodes entry. A negative Size marks a variable-length opcode whose length OpCodeSize
    ''' works out from the instruction's own count field. A Size of 0 marks an opcode with no entry
    ''' in the table.
    ''' </summary>
    Public Structure SOPCODE
        Public Name As String
        Public Size As Short
        Friend Sub New(sName As String, nSize As Short)
            Name = sName
            Size = nSize
        End Sub
    End Structure

    Friend Const APP_THIS_VERSION = "1.1.12"
    Friend Const APP_NAME = "Static Aircraft .mdl Maker"
    Friend Const APP_TITLE = APP_NAME & " - Version " & APP_THIS_VERSION
    Friend Const APP_ABBREVIATION = "SAMM"

    Friend Const SUFFIX_STATIC = " (Static .mdl)"

    'Model-Related OpCodes (Known)
    Friend Const OPCODE_BGL_ANIMATE As Short = 173             '&HAD
    ''' <summary>
    ''' Each opcode value is below 256, so it can index aOpCodes directly. The hex comment on each
    ''' line gives the same number.
    ''' </summary>
    Friend Const OPCODE_BGL_ANIMATE_INDIRECT As Short = 195    '&HC3
    Friend Const OPCODE_BGL_BEGIN As Short = 188               '&HBC
    Friend Const OPCODE_BGL_CALL As Short = 35                 '&H23
    Friend Const OPCODE_BGL_CALL32 As Short = 138              '&H8A
    Friend Const OPCODE_BGL_CRASH_START As Short = 150         '&H96
    Friend Const OPCODE_BGL_DRAW_LINE_LIST As Short = 186      '&HBA
    Friend Const OPCODE_BGL_DRAW_POINT_LIST As Short = 187     '&HBB
    Friend Const OPCODE_BGL_DRAW_TRIANGLE_LIST As Short = 185  '&HB9
    Friend Const OPCODE_BGL_END As Short = 189                 '&HBD
    Friend Const OPCODE_BGL_IFIN1 As Short = 36                '&H24
    Friend Const OPCODE_BGL_IFIN2 As Short = 28                '&H1C
    Friend Const OPCODE_BGL_IFINF1 As Short = 179              '&HB3
    Friend Const OPCODE_BGL_IFMSK As Short = 57                '&H39
    Friend Const OPCODE_BGL_IFSIZEV As Short = 95              '&H5F
    Friend Const OPCODE_BGL_INTERPOLATE As Short = 158         '&H9E
    Friend Const OPCODE_BGL_JUMP As Short = 13                 '&HD
    Friend Const OPCODE_BGL_JUMP32 As Short = 136              '&H88
    Friend Const OPCODE_BGL_LIGHT As Short = 178               '&HB2
    Friend Const OPCODE_BGL_MATERIAL_LIST As Short = 182       '&HB6
    Friend Const OPCODE_BGL_MODWORD As Short = 194             '&HC2
    Friend Const OPCODE_BGL_NOOP As Short = 2                  '&H2
    Friend Const OPCODE_BGL_OVERRIDE As Short = 159            '&H9F
    Friend Const OPCODE_BGL_POINT_VICALL As Short = 70         '&H46
    Friend Const OPCODE_BGL_RESCALE As Short = 131             '&H83
    Friend Const OPCODE_BGL_RETURN As Short = 34               '&H22
    Friend Const OPCODE_BGL_SET_MATERIAL As Short = 184        '&HB8
    Friend Const OPCODE_BGL_SET_MATERIAL_ANIMATE As Short = 193    '&HC1
    Friend Const OPCODE_BGL_SET_MATRIX_INDIRECT As Short = 196 '&HC4
    Friend Const OPCODE_BGL_SHADOW_VICALL As Short = 65        '&H41
    Friend Const OPCODE_BGL_SHADOW_VPOSITION As Short = 64     '&H40
    Friend Const OPCODE_BGL_SUPER_SCALE As Short = 52          '&H34
    Friend Const OPCODE_BGL_TAG As Short = 177                 '&HB1
    Friend Const OPCODE_BGL_TEXTURE_LIST As Short = 183        '&HB7
    Friend Const OPCODE_BGL_TEXTURE_SIZE As Short = 180        '&HB4
    Friend Const OPCODE_BGL_TRANSFORM_END As Short = 174       '&HAE
    Friend Const OPCODE_BGL_TRANSFORM_INDIRECT As Short = 198  '&HC6
    Friend Const OPCODE_BGL_TRANSFORM_MATRIX As Short = 175    '&HAF
    Friend Const OPCODE_BGL_VAR_BASE32 As Short = 137          '&H89
    Friend Const OPCODE_BGL_VERTEX_LIST As Short = 181         '&HB5
    Friend Const OPCODE_BGL_VFILE_MARKER As Short = 142        '&H8E
    Friend Const OPCODE_BGL_VINSTANCE As Short = 59            '&H3B
    Friend Const OPCODE_BGL_VPOSITION As Short = 58            '&H3A
    Friend Const OPCODE_BGL_VSCALE As Short = 76               '&H4C
    Friend Const OPCODE_BGL_ZBIAS As Short = 172               '&HAC
    Friend Const OPCODE_BGL_MOUSERECT_LIST As Short = 191      '&HBF
    Friend Const OPCODE_BGL_SET_MOUSERECT As Short = 192       '&HC0
    'Other OpCodes
    Friend Const OPCODE_BGL_SETWRD As Short = 38               '&H26
    Friend Const OPCODE_BGL_DEFRES As Short = 14               '&HE
    ''' <summary>
    ''' Name given to every aOpCodes slot that Initialize_OpCodes does not fill from its table.
    ''' </summary>
    Friend Const BGL_ERROR = "!*"

    ''' <summary>
    ''' 256 slots, indexed by opcode value 0 to 255. Initialize_OpCodes fills them.
    ''' </summary>
    Friend aOpCodes(255) As SOPCODE

    'Aircraft Model (.mdl) Constants
    Friend Const OFFSET_RADIUS_AC = 28      'Radius starts 28 bytes from FS8/FS9 parameter block (FS8="BGL " section; FS9="EXTE")
    Friend Const OFFSET_RADIUS_STATIC = 32  'Radius starts 32 bytes from FS8/FS9 parameter block (FS8="BGL " section; FS9="EXTE")
    Friend Const PARBLOCK_LENGTH_OFFSET_AC = 40
    Friend Const PRODUCT_CODE_OFFSET_AC = 48

    'Parameter Block Constants
    Friend Const SIZE_HDR_FS8 = 32
    Friend Const SIZE_HDR_FS9 = 32
    ''' <summary>
    ''' Six 4-byte values at the BBOX_ offsets 0 to 20 make up the 24 bytes.
    ''' </summary>
    Friend Const SIZE_BBOX = 24
    Friend Const BBOX_Xmin = 0
    Friend Const BBOX_Ymin = 4
    Friend Const BBOX_Zmin = 8
    Friend Const BBOX_Xmax = 12
    Friend Const BBOX_Ymax = 16
    Friend Const BBOX_Zmax = 20
    Friend Const SIZE_MOUSERECT = 44
    Friend Const SIZE_TEXTURE = 80
    Friend Const SIZE_MATERIAL = 68
    ''' <summary>
    ''' Eight 4-byte values at the VERTEX_ offsets 0 to 28 make up the 32 bytes. The Vertex class
    ''' holds the same eight fields in the same order.
    ''' </summary>
    Friend Const SIZE_VERTEX = 32
    Friend Const SIZE_TRANSLATION = 64
    Friend Const SIZE_SCENE = 12
    Friend Const SIZE_DICTIONARY = 28
    Friend Const VERTEX_X = 0
    Friend Const VERTEX_Y = 4
    Friend Const VERTEX_Z = 8
    Friend Const VERTEX_nX = 12
    Friend Const VERTEX_nY = 16
    Friend Const VERTEX_nZ = 20
    Friend Const VERTEX_tU = 24
    Friend Const VERTEX_tV = 28
    Friend Const TEXTURE_AIRCRAFT = 1
    Friend Const TEXTURE_BUILDING = 6
    Friend Const TEXTURE_DAMAGE = 8
    ''' <summary>
    ''' Unlike the TEXTURE_ values above, these sit in the second byte: &amp;H100 to &amp;H400.
    ''' </summary>
    Friend Const TEXTURE2_NIGHT = &H100 '&H0100
    Friend Const TEXTURE2_REFLECT = &H200
    Friend Const TEXTURE2_LIGHTMAP = &H300
    Friend Const TEXTURE2_LIGHTMAP_A = &H400
    Friend Const TEXTURE_NONE = 0
    Friend Const ANIM_TRANS As Short = 1
    Friend Const ANIM_QUAT As Short = 3

    'Input/Output File (.mdl) Names
    Friend Const TEMPLATE_MDL = "MDL Files (*.mdl)|*.mdl"
    Friend Const DUMMY_XML As String = "_dummy.xml"

    'Paths
    Friend sPath_FS9 As String
    Friend sPath_FSX As String
    Friend bPosn_DDdddd As Boolean
    Friend bPosn_DDMMmm As Boolean
    Friend bPosn_DDMMSS As Boolean
    Friend bUnits_Alt_Ft As Boolean
    Friend bAccessAllDrives As Boolean = False
    Friend sPath_Folder_AC As String = ""
    Friend sPath_Static_Open As String = ""
    Friend sPath_Folder_Models As String = ""
    Friend sPath_Scenery_Save As String = ""
    Friend sPath_Library_Save As String = ""
    Friend sName_Static As String = ""
    Friend sName_Static_Base As String = ""
    Friend sName_Static_Base_Init As String = ""
    Friend sISFT As String
    Friend bModel_FS8 As Boolean
    Friend sPath_Textures_Source As String = ""
    Friend sPath_Textures_Aircraft As String = ""
    Friend sName_Mdl_AC As String = ""
    Friend sPath_Folder_Textures_All As String = ""
    Friend listMissingTextures As New List(Of String)
    Friend listAnimations_All As New List(Of String)
    Friend listAnimations_Selected As New List(Of String)
    Friend listUsedParameters As New List(Of Integer)
    Friend listTextureFilesUsed As New List(Of String)

    'Options
    Friend fIncludeAnimations As Integer = 0
    ''' <summary>
    ''' Divisor that RescaleSng, RescaleInt and RescaleShort apply to each value. A value of 1
    ''' leaves the data unchanged.
    ''' </summary>
    Friend nScale As Integer = 1
    Friend nStatic_cg_Height_M As Single = 0
    Friend nStatic_Pitch As Single = 0

    'Model-Related Info
    Friend nTriPolys As Integer
    Friend nModelRadius As Integer

    'File Processing Variables
    Friend data_AC(5000) As Byte
    Friend data_Static(5000) As Byte
    Friend aAddress_New() As Integer = {}
    Friend aAddress_Old() As Integer = {}
    Friend aAddress_Old2() As Integer = {}

    'Processing Variables
    Friend bAbort As Boolean = False
    ''' <summary>
    ''' bOverride and iOverride are read by JumpTo. While bOverride is set and iOverride is not -1,
    ''' every conditional jump is taken.
    ''' </summary>
    Friend iANIP As Integer = 0
    Friend iParamBlk As Integer = 0
    Friend iBGL_Static As Integer = -1
    Friend iOverride As Integer = 0
    Friend bOverride As Boolean = False
    Friend sTitle As String = ""
    Friend sTitle_Static As String = ""
    Friend bHas_CrashCode As Boolean = False
    Friend bHas_Decal As Boolean = False
    Friend bHas_Gear As Boolean = False
    Friend bHas_Engine As Boolean = False
    Friend bHas_FrontDoors As Boolean = False
    Friend bHas_RearDoors As Boolean = False
    Friend bHas_Spoilers As Boolean = False
    Friend bHas_Reversers As Boolean = False
    Friend bHas_Flaps_LE As Boolean = False
    Friend bHas_Flaps_TE As Boolean = False
    Friend bHas_WingFold As Boolean = False
    Friend bHas_TailHook As Boolean = False
    Friend bHas_DropNose As Boolean = False
    Friend bHas_CowlFlaps As Boolean = False
    Friend bHas_Pilot As Boolean = False
    Friend bHas_LODs As Boolean = False
    Friend nAnimations As Integer = 0
    ''' <summary>
    ''' FindOpCode uses these two. listBadOpcodes holds offsets already reported as unknown, and
    ''' bMsg_BadOpcode stops a second prompt until a known opcode resets it.
    ''' </summary>
    Friend bMsg_BadOpcode As Boolean = False
    Friend listBadOpcodes As New List(Of Integer)

    'Main Form Initializations
    Friend sNNumber_Old As String = ""

    'Traces (.ini)
    Friend bTraceTransforms As Boolean = False

    'Last Version Checked
    Friend sLastChecked_Version As String = ""
    Friend bNoUpdateOnStartup As Boolean = False

    'Scenery File Path
    Friend bEnableSaveScenery As Boolean = False

    'Textures
    Friend nTextureName_Len As Integer = 0

    'List Scenery Objects
    Friend nDefault_Lat As Double = 0.0
    Friend nDefault_Lon As Double = 0.0
    Friend nDefault_Hdg As Double = 0.0

    'Confirmation
    Friend bSomethingChanged As Boolean = False

    'Special Processing
    Friend bListing As Boolean = False
    Friend sMsg_Confirm As String = ""
    Friend Const CONFIRM_MESSAGE_DURATION = 3000

    'Scene Parameter Constants
    Friend Const LISTING_BOTH = 0
    Friend Const LISTING_AC = 1
    Friend Const LISTING_STATIC = 2
    Friend Const PARAMBLK_INDEX_DICT = 152

#End Region

#Region "       Constants"

    Friend Const STR_CONVERTED_WITH_SAMM = "(Converted with SAMM)"

    ''' <summary>
    ''' RIFF sections that hold other sections; the section walkers enter them.
    ''' </summary>
    Friend ReadOnly aContainerTags() As String = {"EXTE", "MDLD", "VERB", "VISL", "LODE", "LODT", "PLAL", "ANIB", "XANL", "REFL"}

#End Region

#Region "       bgl Routines"

    Friend Declare Function BringWindowToTop Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Friend Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' Fills aOpCodes: name and size in bytes of every opcode the models use; other values keep
    ''' BGL_ERROR and size 0, which the code walkers treat as unknown.
    ''' </summary>
    Friend Sub Initialize_OpCodes()
        ' Each row is opcode, name and size in bytes. A size of -1 marks the list and draw
        ' opcodes, plus CRASH_START, whose length depends on a count inside the instruction.
        Dim aKnown(,) As Object = {
            {OPCODE_BGL_NOOP, "NOOP", 2}, {OPCODE_BGL_JUMP, "JUMP", 4}, {OPCODE_BGL_DEFRES, "DEFRES", 4},
            {OPCODE_BGL_IFIN2, "IFIN2", 16}, {OPCODE_BGL_RETURN, "RETURN", 2}, {OPCODE_BGL_CALL, "CALL", 4},
            {OPCODE_BGL_IFIN1, "IFIN1", 10}, {OPCODE_BGL_SETWRD, "SETWRD", 6}, {OPCODE_BGL_SUPER_SCALE, "SUPER_SCALE", 10},
            {OPCODE_BGL_IFMSK, "IFMSK", 8}, {OPCODE_BGL_VPOSITION, "VPOSITION", 12}, {OPCODE_BGL_VINSTANCE, "VINSTANCE", 6},
            {OPCODE_BGL_SHADOW_VPOSITION, "SHADOW_VPOSITION", 12}, {OPCODE_BGL_SHADOW_VICALL, "SHADOW_VICALL", 6},
            {OPCODE_BGL_POINT_VICALL, "POINT_VICALL", 22}, {OPCODE_BGL_VSCALE, "VSCALE", 14}, {OPCODE_BGL_IFSIZEV, "IFSIZEV", 8},
            {OPCODE_BGL_RESCALE, "RESCALE", 14}, {OPCODE_BGL_JUMP32, "JUMP32", 6}, {OPCODE_BGL_VAR_BASE32, "VAR_BASE32", 6},
            {OPCODE_BGL_CALL32, "CALL32", 6}, {OPCODE_BGL_VFILE_MARKER, "VFILE_MARKER", 4}, {OPCODE_BGL_CRASH_START, "CRASH_START", -1},
            {OPCODE_BGL_INTERPOLATE, "INTERPOLATE", 20}, {OPCODE_BGL_OVERRIDE, "OVERRIDE", 4}, {OPCODE_BGL_ZBIAS, "ZBIAS", 4},
            {OPCODE_BGL_ANIMATE, "ANIMATE", 18}, {OPCODE_BGL_TRANSFORM_END, "TRANSFORM_END", 2},
            {OPCODE_BGL_TRANSFORM_MATRIX, "TRANSFORM_MATRIX", 66}, {OPCODE_BGL_TAG, "TAG", 22}, {OPCODE_BGL_LIGHT, "LIGHT", 42},
            {OPCODE_BGL_IFINF1, "IFINF1", 16}, {OPCODE_BGL_TEXTURE_SIZE, "TEXTURE_SIZE", 6}, {OPCODE_BGL_VERTEX_LIST, "VERTEX_LIST", -1},
            {OPCODE_BGL_MATERIAL_LIST, "MATERIAL_LIST", -1}, {OPCODE_BGL_TEXTURE_LIST, "TEXTURE_LIST", -1},
            {OPCODE_BGL_SET_MATERIAL, "SET_MATERIAL", 6}, {OPCODE_BGL_DRAW_TRIANGLE_LIST, "DRAW_TRIANGLE_LIST", -1},
            {OPCODE_BGL_DRAW_LINE_LIST, "DRAW_LINE_LIST", -1}, {OPCODE_BGL_DRAW_POINT_LIST, "DRAW_POINT_LIST", -1},
            {OPCODE_BGL_BEGIN, "BEGIN", 6}, {OPCODE_BGL_END, "END", 2}, {OPCODE_BGL_MOUSERECT_LIST, "MOUSERECT_LIST", -1},
            {OPCODE_BGL_SET_MOUSERECT, "SET_MOUSERECT", 4}, {OPCODE_BGL_SET_MATERIAL_ANIMATE, "SET_MATERIAL_ANIMATE", 10},
            {OPCODE_BGL_MODWORD, "MODWORD", 8}, {OPCODE_BGL_ANIMATE_INDIRECT, "ANIMATE_INDIRECT", 14},
            {OPCODE_BGL_SET_MATRIX_INDIRECT, "SET_MATRIX_INDIRECT", 4}, {OPCODE_BGL_TRANSFORM_INDIRECT, "TRANSFORM_INDIRECT", 14}}
        Dim i As Integer

        ' Resetting every slot first means opcodes missing from aKnown end with size 0. FindOpCode
        ' treats an opcode that does not move the offset forward as unknown.
        For i = 0 To aOpCodes.GetUpperBound(0)
            aOpCodes(i) = New SOPCODE(BGL_ERROR, 0)
        Next
        For i = 0 To aKnown.GetUpperBound(0)
            ' The Object cells convert implicitly: column 0 to the array index, column 1 to the
            ' name, column 2 to the Short size.
            aOpCodes(aKnown(i, 0)) = New SOPCODE(aKnown(i, 1), aKnown(i, 2))
        Next

    End Sub

    ''' <summary>
    ''' Returns the byte length of the instruction at iOffset. Fixed sizes come straight from
    ''' aOpCodes. Variable sizes are read from count fields in data. Opcodes above 255 give -1, and
    ''' opcodes not in the table give 0.
    ''' </summary>
    Friend Function OpCodeSize(nOpCode As Integer, ByRef data() As Byte, iOffset As Integer) As Integer

        Dim iSize As Integer
        Dim nQty As Integer

        If nOpCode >= 0 And nOpCode <= aOpCodes.GetUpperBound(0) Then
            iSize = aOpCodes(nOpCode).Size
            If iSize < 0 Then
                ' The draw lists keep a 16-bit index count at +6. Each index takes 2 bytes, after
                ' an 8-byte header.
                If nOpCode = OPCODE_BGL_DRAW_POINT_LIST _
                Or nOpCode = OPCODE_BGL_DRAW_LINE_LIST _
                Or nOpCode = OPCODE_BGL_DRAW_TRIANGLE_LIST Then
                    ' A count of 30 gives 2 × 30 + 8 = 68 bytes.
                    OpCodeSize = 2 * BitConverter.ToUInt16(data, iOffset + 6) + 8
                Else
                    ' The other lists keep their record count at +2 and have an 8-byte header.
                    ' MOUSERECT_LIST has a 4-byte header instead.
                    nQty = 8
                    Select Case nOpCode
                        Case OPCODE_BGL_MATERIAL_LIST
                            iSize = SIZE_MATERIAL
                        Case OPCODE_BGL_TEXTURE_LIST
                            iSize = SIZE_TEXTURE
                        Case OPCODE_BGL_VERTEX_LIST
                            iSize = SIZE_VERTEX
                        Case OPCODE_BGL_MOUSERECT_LIST
                            iSize = SIZE_MOUSERECT
                            nQty = 4
                        Case OPCODE_BGL_CRASH_START
                            ' With a multiplier of 1 and no header, CRASH_START's length is the
                            ' 16-bit value at +2 itself.
                            iSize = 1
                            nQty = 0
                        Case Else
                            MsgBox("Need OpCodeSize calculation for &H" & Format(nOpCode, "x2"), MsgBoxStyle.Critical)
                            iSize = 2
                            nQty = 0
                    End Select
                    ' A VERTEX_LIST with count 10 gives 32 × 10 + 8 = 328 bytes. A MOUSERECT_LIST
                    ' with count 2 gives 44 × 2 + 4 = 92.
                    OpCodeSize = iSize * BitConverter.ToUInt16(data, iOffset + 2) + nQty
                End If
            Else
                OpCodeSize = iSize
            End If
        Else
            OpCodeSize = -1
        End If

    End Function

    ''' <summary>
    ''' Evaluates the conditional opcode at iOffset against current parameter values. It returns the
    ''' branch target when the condition sends control away, and iNext otherwise. Branch offsets are
    ''' relative to the opcode's own start.
    ''' </summary>
    Friend Function JumpTo(ByRef data() As Byte, iOffset As Integer, iNext As Integer) As Integer

        Dim bJump As Boolean
        Dim iTest As Integer
        Dim iFlags As Integer
        Dim index As Integer
        Dim iParam As Integer
        Dim iOpCode As Integer
        Dim iMask As Integer
        Dim nValue As Single

        iOpCode = BitConverter.ToUInt16(data, iOffset)

        ' An active override takes every branch, whatever the opcode and its condition.
        If bOverride And iOverride <> -1 Then
            bJump = True
        ElseIf iOpCode = OPCODE_BGL_IFINF1 Then
            ' IFINF1 reads a parameter index at +6 and single-precision bounds at +8 and +12. A
            ' value of 5.0 against a range of 0 to 3 jumps; 2.0 falls through.
            nValue = ParamBlk.GetParameterValue_Sng(BitConverter.ToInt16(data, iOffset + 6))
            bJump = nValue < BitConverter.ToSingle(data, iOffset + 8) Or nValue > BitConverter.ToSingle(data, iOffset + 12)
        Else
            iParam = BitConverter.ToInt16(data, iOffset + 4)
            ' A parameter index at or beyond the parameter count cannot be tested, so the branch
            ' is taken.
            If iParam < ParamBlk.aParam.Count Then
                iTest = ParamBlk.GetParameterValue_Int(iParam)
                If iOpCode = OPCODE_BGL_IFMSK Then
                    iMask = BitConverter.ToUInt16(data, iOffset + 6)
                    '60000 80h and 8000 = flags&7
                    '40000 40h and 4000 = flags&6
                    '20000 20h and 2000 = flags&5
                    '10000 10h and 1000 = flags&4
                    'c000  08h and 800 = flags&3
                    '4000  04h and 400 = flags&2
                    '2000  02h and 200 = flags&1
                    '0 (ECO) 
                    '0 (POW)
                    '0 (MIX)
                    '8000 01h and 100 = not flags&7
                    If Not IsNothing(ParamBlk.aParam(iParam).Flags) Then
                        iFlags = 0
                        For index = 0 To ParamBlk.aParam(iParam).Flags.GetUpperBound(0)
                            iFlags += ParamBlk.aParam(iParam).Flags(index).Mask
                        Next
                        iMask = iFlags And iMask
                    End If
                    bJump = (iTest And iMask) = 0
                Else
                    ' Range tests use signed 16-bit bounds at +6 and +8, and jump when the value
                    ' falls outside them. IFIN2 tests a second parameter (index at +10, bounds at
                    ' +12 and +14) only when the first one is in range.
                    bJump = iTest < BitConverter.ToInt16(data, iOffset + 6) Or iTest > BitConverter.ToInt16(data, iOffset + 8)
                    If iOpCode = OPCODE_BGL_IFIN2 And Not bJump Then
                        iTest = ParamBlk.GetParameterValue_Int(BitConverter.ToInt16(data, iOffset + 10))
                        bJump = iTest < BitConverter.ToInt16(data, iOffset + 12) Or iTest > BitConverter.ToInt16(data, iOffset + 14)
                    End If
                End If
            Else
                bJump = True
            End If
        End If

        If bJump Then
            ' IFINF1 carries a 32-bit offset, the others a 16-bit signed one. With iOffset &H200
            ' and &H30 stored at +2, the target is &H230.
            If iOpCode = OPCODE_BGL_IFINF1 Then 'Long int
                JumpTo = iOffset + BitConverter.ToInt32(data, iOffset + 2)
            Else
                JumpTo = iOffset + BitConverter.ToInt16(data, iOffset + 2)
            End If
        Else
            JumpTo = iNext
        End If

    End Function

    ''' <summary>
    ''' Walks the BGL section by control flow, not byte order, and returns the offset of the
    ''' nOccurrence-th time opcode is met, or -1 if it is not met. vJumpOpCode is a queue of thread
    ''' start offsets, vCallOpCode a stack of return addresses, and bTraced marks offsets already
    ''' walked so loops end.
    ''' </summary>
    Friend Function FindOpCode(opcode As UInt16, ByRef data() As Byte, nOccurrence As Integer) As Integer
        Dim vCallOpCode As New List(Of Integer)
        Dim vJumpOpCode As New List(Of Integer)
        Dim bTraced() As Boolean
        Dim iOffset As Integer
        Dim nStart_BGL As Integer
        Dim nEnd_BGL As Integer
        Dim nNext As Integer
        Dim i As Integer
        Dim iPtr As Integer
        Dim nQty As Integer

        iPtr = -1
        nQty = 0
        iOffset = FindSectionInRIFF(data, 0, "BGL ")
        If iOffset > 0 Then
            ' The BGL code starts right after the 8-byte section header. SectionEnd gives the
            ' inclusive last byte, which also sizes bTraced.
            nStart_BGL = iOffset + 8 'Does not change
            nEnd_BGL = SectionEnd(data, iOffset) 'Does not change
            ReDim bTraced(nEnd_BGL) 'Does not change

            'For each thread...
            vJumpOpCode.Add(nStart_BGL)
            Do Until vJumpOpCode.Count = 0
                'Get next starting offset
                iOffset = vJumpOpCode(0)
                vJumpOpCode.RemoveAt(0)
                'Start tracing
                Do While iOffset < nEnd_BGL
                    i = BitConverter.ToUInt16(data, iOffset)
                    If i = opcode Then
                        nQty += 1
                        ' Exit Do leaves only the inner walk. Queued threads are still walked, but
                        ' nQty only grows, so iPtr keeps the first match.
                        If nQty = nOccurrence Then
                            iPtr = iOffset
                            Exit Do
                        End If
                    End If
                    ' The check comes after counting. An opcode reached again through a second
                    ' path is counted again before this thread stops.
                    If bTraced(iOffset) Then Exit Do 'Already processed
                    bTraced(iOffset) = True
                    nNext = iOffset + OpCodeSize(i, data, iOffset)
                    If nNext > iOffset Then
                        ' Each known opcode re-arms the prompt, so a later unknown opcode can
                        ' prompt again.
                        bMsg_BadOpcode = False
                        Select Case i
                            Case OPCODE_BGL_RETURN
                                ' With no pending CALL, RETURN ends this thread by moving nNext to
                                ' the section end.
                                If vCallOpCode.Count > 0 Then
                                    nNext = vCallOpCode(vCallOpCode.Count - 1)
                                    vCallOpCode.RemoveAt(vCallOpCode.Count - 1)
                                Else
                                    nNext = nEnd_BGL
                                End If
                            ' The walk goes on into the condition's true path, which follows
                            ' directly. The false target, relative to the opcode's start, is
                            ' queued as a new thread.
                            Case OPCODE_BGL_IFMSK, OPCODE_BGL_IFSIZEV, OPCODE_BGL_IFIN1, OPCODE_BGL_IFIN2 'JUMP on False
                                '02 (Last Instruction) 
                                '1D (Execute if in Range 1) 
                                'Intersection type	LONG 
                                'Parameter Index	SHORT
                                'Value (Lower Limit)  SHORT
                                'Value (Upper Limit)  SHORT 
                                'Value Modulo	SHORT
                                '02 (Last Instruction)
                                '(ELSE) 
                                '07 (RETURN)
                                '13 (EIF) 
                                vJumpOpCode.Add(iOffset + BitConverter.ToInt16(data, iOffset + 2)) 'JUMP to (False), after condition
                            Case OPCODE_BGL_IFINF1
                                '02 (Last Instruction)
                                '3F (Execute if in Range 1) 
                                'Intersection type	LONG 
                                'Parameter Index	SHORT
                                'Dummy       SHORT
                                'Value (Lower Limit)  SINGLE
                                'Value (Upper Limit)  SINGLE
                                vJumpOpCode.Add(iOffset + BitConverter.ToInt32(data, iOffset + 2)) 'JUMP to (False), after condition
                            Case OPCODE_BGL_JUMP 'JUMP
                                nNext = iOffset + BitConverter.ToInt16(data, iOffset + 2)
                            Case OPCODE_BGL_JUMP32
                                '88
                                '6 bytes/6 bytes
                                '00 00
                                'SPARE
                                'TARGET ADDRESS
                                nNext = iOffset + BitConverter.ToInt32(data, iOffset + 2)
                            ' The return address is the instruction after the call. Control then
                            ' moves to the relative target at +2, which is 16-bit here and 32-bit
                            ' for CALL32.
                            Case OPCODE_BGL_CALL, OPCODE_BGL_POINT_VICALL, OPCODE_BGL_VINSTANCE 'CALL (Insert BGL Code)
                                vCallOpCode.Add(iOffset + OpCodeSize(i, data, iOffset))
                                nNext = iOffset + BitConverter.ToInt16(data, iOffset + 2)
                            Case OPCODE_BGL_CALL32
                                vCallOpCode.Add(iOffset + OpCodeSize(i, data, iOffset))
                                nNext = iOffset + BitConverter.ToInt32(data, iOffset + 2)
                        End Select
                    Else
                        ' At the first visit an offset is recorded and reported, and Cancel ends
                        ' the application. With a size of 0, nNext equals iOffset, and since
                        ' bTraced is already set there, the next pass ends the thread.
                        If Not listBadOpcodes.Contains(iOffset) Then
                            listBadOpcodes.Add(iOffset)
                            If Not bMsg_BadOpcode Then
                                If MsgBox("Unknown opcode (""" & i.ToString("x2") & """) at address 0h" & iOffset.ToString("x8") & ".", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                                    End
                                End If
                                bMsg_BadOpcode = True
                            End If
                        Else
                            'Let it run out
                            nNext += 2
                        End If
                    End If
                    iOffset = nNext
                Loop
            Loop

            'Return if found
            FindOpCode = iPtr

        End If

    End Function

#End Region

#Region "           FSX .mdl Routines"

    ''' <summary>
    ''' Searches a RIFF image starting at iOffset_RIFF for a section tag and returns its offset, or
    ''' -1. The search skips over plain sections and descends into any tag listed in aContainerTags,
    ''' so nested sections are found. A tag only matches at a section boundary.
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte, iOffset_RIFF As Integer, sSection As String) As Integer

        Dim nNextSection As Integer
        Dim sTag As String
        Dim index As Integer

        If iOffset_RIFF >= 0 AndAlso iOffset_RIFF < data.GetUpperBound(0) _
        AndAlso GetStringFromBytes(data, iOffset_RIFF, 4).Equals("RIFF", StringComparison.OrdinalIgnoreCase) Then
            ' The tag is padded and cut to four characters: "BGL" becomes "BGL " and "EXTENT"
            ' becomes "EXTE". Matching ignores case.
            sSection = (sSection & " ").Substring(0, 4)
            ' The end is taken as the RIFF start plus its size field. The first 12 bytes (tag,
            ' size, form type) are then skipped to reach the first child.
            nNextSection = iOffset_RIFF + BitConverter.ToInt32(data, iOffset_RIFF + 4)
            iOffset_RIFF += 12
            ' Stopping 7 bytes short keeps a full 8-byte tag and size header inside the range.
            Do While iOffset_RIFF > 0 And iOffset_RIFF < nNextSection - 7
                For index = 0 To aContainerTags.Length - 1
                    ' Comparing the first byte first avoids building a string for most positions.
                    If aContainerTags(index).StartsWith(Chr(data(iOffset_RIFF))) Then
                        sTag = GetStringFromBytes(data, iOffset_RIFF, 4)
                        If sTag.Equals(aContainerTags(index), StringComparison.OrdinalIgnoreCase) Then
                            If sTag.Equals(sSection, StringComparison.OrdinalIgnoreCase) Then
                                FindSectionInRIFF = iOffset_RIFF
                                Exit Function
                            Else
                                ' Stepping over only the 8-byte header makes the next pass read
                                ' the container's first child instead of skipping its contents.
                                iOffset_RIFF += 8
                                Continue Do
                            End If
                            Exit For
                        End If
                    End If
                Next
                If sSection.StartsWith(Chr(data(iOffset_RIFF))) Then
                    If GetStringFromBytes(data, iOffset_RIFF, 4).Equals(sSection, StringComparison.OrdinalIgnoreCase) Then
                        FindSectionInRIFF = iOffset_RIFF
                        Exit Function
                    End If
                End If
                ' A plain section is skipped whole: its size field plus the 8-byte header.
                iOffset_RIFF += BitConverter.ToInt32(data, iOffset_RIFF + 4) + 8
            Loop
        End If
        FindSectionInRIFF = -1

    End Function

    Friend Function SectionSize(ByRef data() As Byte, iOffset As Integer) As Integer
        ' Size field at +4 plus the 8-byte tag and size header. A field of &H100 gives 264.
        Return BitConverter.ToUInt32(data, iOffset + 4) + 8
    End Function

    Friend Function SectionEnd(ByRef data() As Byte, iOffset As Integer) As Integer
        ' Inclusive last byte: at offset 100 with a size field of 16, 100 + 24 − 1 = 123.
        Return iOffset + SectionSize(data, iOffset) - 1
    End Function

    ''' <summary>
    ''' Builds a one-line listing: offset in 8 hex digits, tag, and total size in hex and decimal.
    ''' When nSize is positive, it adds how many sItem records the body holds.
    ''' </summary>
    Friend Function SectionHeader(ByRef data() As Byte, iOffset As Integer, nSize As Integer, sItem As String) As String

        Dim nByteSize As Integer = SectionSize(data, iOffset)

        SectionHeader = Format(iOffset, "x8") & "   " & GetStringFromBytes(data, iOffset, 4) & ": 0x" & nByteSize.ToString("x") & " / " & nByteSize.ToString & " bytes"
        If nSize > 0 Then
            ' Integer division drops partial records. A body of 320 bytes with 32-byte records
            ' reports 10.
            SectionHeader &= "   (" & ((nByteSize - 8) \ nSize).ToString & " " & sItem & ")"
        End If

    End Function

    ''' <summary>
    ''' Copies a whole section, header included, from the source offset to the destination offset.
    ''' data_Dest is ByRef so that when ReDim Preserve grows it, the caller sees the new array. It
    ''' returns False only when the source offset lies beyond the source array.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte, ByRef data_Dest() As Byte, iOffset_Source As Integer, iOffset_Dest As Integer) As Boolean

        Dim iSize As Integer

        If iOffset_Source <= data_Source.GetUpperBound(0) Then
            iSize = BitConverter.ToInt32(data_Source, iOffset_Source + 4) + 8
            If data_Dest.GetUpperBound(0) < iOffset_Dest + iSize - 1 Then ReDim Preserve data_Dest(iOffset_Dest + iSize - 1)
            CopyBytes(data_Source, data_Dest, iOffset_Source, iOffset_Dest, iSize)
            CopySection = True
        Else
            CopySection = False
        End If

    End Function

#End Region

#Region "       Static Aircraft Model"

    ''' <summary>
    ''' Runs bglcomp.exe from the application folder on the quoted XML path. It returns True when
    ''' the compiler's output has no "ERROR" and the process started without an exception.
    ''' </summary>
    Friend Function CompileBGL(sPath_XML As String) As Boolean
        'Return = Success

        Dim sErrMsg As String
        Dim oBGLComp As Process = Nothing
        Dim s As String = ""

        oBGLComp = New Process
        Try
            oBGLComp.StartInfo.FileName = Application.StartupPath & "\bglcomp.exe"
            oBGLComp.StartInfo.Arguments = Chr(&H22) & sPath_XML & Chr(&H22)
            oBGLComp.StartInfo.UseShellExecute = False
            oBGLComp.StartInfo.RedirectStandardOutput = True

            'Compile the file
            oBGLComp.Start()
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe while this thread waits.
            s = oBGLComp.StandardOutput.ReadToEnd()
            oBGLComp.WaitForExit()

            ' The match is case-sensitive. Output with "ERROR" anywhere becomes the message in
            ' full.
            If s.IndexOf("ERROR") >= 0 Then
                sErrMsg = s
            Else
                sErrMsg = ""
            End If

        Catch ex As Exception
            sErrMsg = "Unable to compile """ & sName_Static & """." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf
        Finally
            oBGLComp.Dispose()
        End Try

        If sErrMsg <> "" Then
            ' sErrMsg is non-empty only when it holds "ERROR" or the catch text, so Substring(4)
            ' has enough characters. Multi-paragraph or long messages go to the report window,
            ' short ones to a message box.
            If sErrMsg.Substring(4).IndexOf(vbCrLf & vbCrLf) >= 0 OrElse sErrMsg.Length > 256 Then
                Report.ShowReport(sErrMsg, "", "Compiler Error Output")
            Else
                MsgBox(sErrMsg, MsgBoxStyle.Critical)
            End If
        End If

        Return sErrMsg = ""

    End Function

    ''' <summary>
    ''' Copies texture files from each subfolder of the model's texture folder into the scenery
    ''' texture folder. It returns -1 if any copy fails or an exception occurs, 0 if a single-level
    ''' target already existed, and 1 otherwise. Files lying directly in the texture folder itself
    ''' are not copied.
    ''' </summary>
    Friend Function SaveTexturesForUse(sPath_Folder_Model As String, sPath_Folder_Scenery As String, bSingleLevel As Boolean) As Integer

        Dim bBreakOut As Boolean
        Dim bMissing As Boolean
        ' This local list shadows the module-level listTextureFilesUsed, and only the local one is
        ' filled and checked here.
        Dim listTextureFilesUsed As New List(Of String)
        bBreakOut = False
        bMissing = False
        Dim sPath_To As String
        Dim sPath_Folder_To As String
        Dim sPath_Folder_Texture As String
        Dim sPath_From As String

        Try
            ReadTextFile_List(sPath_Folder_Model & "\TextureFilesUsed.txt", listTextureFilesUsed)
            ' A model folder with no texture folder has nothing to copy.
            If Not FolderExists(sPath_Folder_Model & "\texture", False) Then Exit Try
            For Each sPath_Folder_Texture In My.Computer.FileSystem.GetDirectories(sPath_Folder_Model & "\texture")
                sPath_Folder_To = sPath_Folder_Scenery & "\texture"
                If Not bSingleLevel Then
                    sPath_Folder_To &= "\" & GetLastPathElement(sPath_Folder_Texture)
                    CreateFolder(sPath_Folder_To)
                End If
                For Each sPath_From In My.Computer.FileSystem.GetFiles(sPath_Folder_Texture, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                    ' An empty list copies everything. Otherwise entries must match the lowercase
                    ' "subfolder\file" form.
                    If listTextureFilesUsed.Count = 0 Or listTextureFilesUsed.Contains((GetLastPathElement(sPath_Folder_Texture) & "\" & GetLastPathElement(sPath_From)).ToLower) Then
                        sPath_To = "\" & GetLastPathElement(sPath_From)
                        If bSingleLevel Then
                            ' Single level flattens the subfolder into the name: texture\A\b.bmp
                            ' is written as texture\A%b.bmp in the scenery folder.
                            sPath_To = sPath_Folder_To & "\" & GetLastPathElement(sPath_Folder_Texture) & "%" & sPath_From.Substring(sPath_Folder_Texture.Length + 1)
                            bMissing = bMissing Or FileExists(sPath_To, False)
                        Else
                            sPath_To = sPath_Folder_To & "\" & GetLastPathElement(sPath_From)
                        End If
                        ' A CopyFile result of zero or less counts as failure. The remaining files
                        ' in this subfolder are still tried before the outer loop stops.
                        bBreakOut = bBreakOut Or CopyFile(sPath_From, sPath_To, True) <= 0
                    End If
                Next
                If bBreakOut Then Exit For
            Next
        Catch ex As Exception
            MsgBox("Unable to copy texture files." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            bBreakOut = True
        End Try
        If bBreakOut Then
            SaveTexturesForUse = -1
        ElseIf bMissing Then
            SaveTexturesForUse = 0
        Else
            SaveTexturesForUse = 1
        End If

    End Function

    ''' <summary>
    ''' Uses a dedicated folder, models\base\texture\name, when the base name differs from its
    ''' initial value or the dedicated-textures box is checked. Otherwise it uses the source texture
    ''' path.
    ''' </summary>
    Friend Function GetTexturePath() As String

        If sName_Static_Base <> sName_Static_Base_Init _
        Or SAMM.chkDedicatedTextures.Checked Then
            GetTexturePath = sPath_Folder_Models & "\" & sName_Static_Base & "\texture\" & sName_Static
        Else
            GetTexturePath = sPath_Textures_Source
        End If

    End Function

    ''' <summary>
    ''' Divides nCount consecutive 4-byte singles by nScale in place, starting at iOffset.
    ''' </summary>
    Friend Sub RescaleSng(ByRef data() As Byte, iOffset As Integer, nCount As Integer)

        Dim i As Integer

        ' CopyBytes takes iOffset ByRef and moves it past the bytes written, so each pass reads and
        ' rescales the next value.
        For i = 0 To nCount - 1
            CopyBytes(BitConverter.GetBytes(BitConverter.ToSingle(data, iOffset) / nScale), data, 0, iOffset, 4)
        Next

    End Sub

    ''' <summary>
    ''' Same walk as RescaleSng for 32-bit integers. The division is done in floating point, and
    ''' CInt rounds half to even: 7 / 2 gives 4, and 5 / 2 gives 2.
    ''' </summary>
    Friend Sub RescaleInt(ByRef data() As Byte, iOffset As Integer, nCount As Integer)

        Dim i As Integer

        For i = 0 To nCount - 1
            CopyBytes(BitConverter.GetBytes(CInt(BitConverter.ToInt32(data, iOffset) / nScale)), data, 0, iOffset, 4)
        Next

    End Sub

    ''' <summary>
    ''' 16-bit version of RescaleInt, with the same half-to-even rounding through CShort and a
    ''' 2-byte step.
    ''' </summary>
    Friend Sub RescaleShort(ByRef data() As Byte, iOffset As Integer, nCount As Integer)

        Dim i As Integer

        For i = 0 To nCount - 1
            CopyBytes(BitConverter.GetBytes(CShort(BitConverter.ToInt16(data, iOffset) / nScale)), data, 0, iOffset, 2)
        Next

    End Sub

#End Region

    ''' <summary>
    ''' In-memory form of one vertex record. The fields follow the order of the VERTEX_ byte
    ''' offsets.
    ''' </summary>
    Friend Class Vertex
        Friend X As Single
        Friend Y As Single
        Friend Z As Single
        Friend nX As Single
        Friend nY As Single
        Friend nZ As Single
        Friend tU As Single
        Friend tV As Single
    End Class

End Module
