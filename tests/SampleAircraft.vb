Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Make_Static_Model

''' <summary>
''' Makes the sample aircraft folder (aircraft.cfg with two titles, model\Model.cfg, the model
''' .mdl and two texture folders), shared by the tests and the simulator stand-in in stubs/fs9.
''' The model's DICT takes its GUIDs from the program's own parameter dictionary.
''' </summary>
Public Module SampleAircraft
    ''' <summary>
    ''' The second title holds double quotes, which the saved folder name drops.
    ''' </summary>
    Public ReadOnly Titles As String() = {"Sample Jet Blue", "Sample Jet Red ""Heavy"""}
    ''' <summary>
    ''' Index 2 is the decal texture. WriteFolder writes neither it nor MISSING_TEXTURE to disk, so
    ''' both are referenced but absent.
    ''' </summary>
    Public ReadOnly Textures As String() = {"sample_body.bmp", "sample_wing.bmp", "DECAL_NNUMBER.BMP", "sample_body_lm.bmp", "sample_gear.bmp"}
    Public Const MISSING_TEXTURE As String = "sample_gear.bmp"

    ''' <summary>
    ''' Shared between calls: MakeModel clears code at its start, and offsets maps each parameter
    ''' name to its DICT byte offset.
    ''' </summary>
    Private code As New List(Of Byte)
    Private offsets As New Dictionary(Of String, Integer)

    Public Sub WriteFolder(ByVal sFolder As String, Optional ByVal bPoseSlots As Boolean = True, Optional ByVal bGearEngineDecal As Boolean = True)
        Directory.CreateDirectory(Path.Combine(sFolder, "model"))
        ' The two titles take texture folders 1 and 2. static_cg_height is in feet: 6.56 ft is
        ' about 2.0 m.
        File.WriteAllText(Path.Combine(sFolder, "aircraft.cfg"),
            "[fltsim.0]" & vbCrLf & "title=Sample Jet Blue" & vbCrLf & "model=" & vbCrLf & "texture=1" & vbCrLf & "atc_id=N123SA" & vbCrLf & vbCrLf &
            "[fltsim.1]" & vbCrLf & "title=Sample Jet Red ""Heavy""" & vbCrLf & "model=" & vbCrLf & "texture=2" & vbCrLf & "atc_id=N456SA" & vbCrLf & vbCrLf &
            "[general]" & vbCrLf & "category=airplane" & vbCrLf & vbCrLf &
            "[contact_points]" & vbCrLf & "static_cg_height=6.56" & vbCrLf & "static_pitch=2.5" & vbCrLf)
        ' The program looks for Aircraft.cfg and reads aircraft.cfg: on a case-sensitive file system both are there.
        File.Copy(Path.Combine(sFolder, "aircraft.cfg"), Path.Combine(sFolder, "Aircraft.cfg"))
        ' normal=sample_jet names the .mdl written next.
        File.WriteAllText(Path.Combine(sFolder, "model", "Model.cfg"), "[models]" & vbCrLf & "normal=sample_jet" & vbCrLf)
        File.WriteAllBytes(Path.Combine(sFolder, "model", "sample_jet.mdl"), MakeModel(bPoseSlots, bGearEngineDecal))
        For Each sTexture As String In New String() {"texture.1", "texture.2"}
            Directory.CreateDirectory(Path.Combine(sFolder, sTexture))
            For Each sName As String In Textures
                If sName <> MISSING_TEXTURE And sName <> Textures(2) Then
                    Using bmp As New Bitmap(8, 8)
                        ' One pixel is set blue in texture.1 and red in texture.2, so the two
                        ' folders' bitmaps differ.
                        bmp.SetPixel(1, 1, If(sTexture.EndsWith("1"), Color.Blue, Color.Red))
                        bmp.Save(Path.Combine(sFolder, sTexture, sName), Imaging.ImageFormat.Bmp)
                    End Using
                End If
            Next
        Next
    End Sub

    Private Function GuidOf(ByVal sName As String) As Byte()
        ' aDict is a non-public static field on the type declaring SDICT and is read by
        ' reflection.
        Dim aDict As Array = CType(GetType(ParamBlk.SDICT).DeclaringType.GetField("aDict", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Array)
        For Each entry As ParamBlk.SDICT In aDict
            If entry.Name = sName Then Return New Guid(entry.Guid).ToByteArray()
        Next
        ' A name not in the dictionary gets a new random GUID, which matches no dictionary entry.
        Return Guid.NewGuid().ToByteArray()
    End Function

    ''' <summary>
    ''' Each part is appended by its type: Short 2 bytes, Integer 4, Single 4, String a zero-padded
    ''' 64-byte field. A bare literal such as 0 or -1 is Integer, so two-byte fields need CShort; a
    ''' string over 64 bytes makes CopyTo throw.
    ''' </summary>
    Private Sub Emit(ParamArray parts() As Object)
        For Each part As Object In parts
            Select Case True
                Case TypeOf part Is Short : code.AddRange(BitConverter.GetBytes(CShort(part)))
                Case TypeOf part Is Integer : code.AddRange(BitConverter.GetBytes(CInt(part)))
                Case TypeOf part Is Single : code.AddRange(BitConverter.GetBytes(CSng(part)))
                Case TypeOf part Is String
                    Dim name(63) As Byte
                    System.Text.Encoding.ASCII.GetBytes(CStr(part)).CopyTo(name, 0)
                    code.AddRange(name)
            End Select
        Next
    End Sub

    ' A forward displacement: the opcode at nFrom gets at +2 the distance to here.
    Private Sub Land(ByVal nFrom As Integer)
        ' The displacement is measured from the opcode start. For example, the crash IFMSK (8
        ' bytes) followed by the 12-byte &H96 gets 20, landing just past the block.
        Dim disp() As Byte = BitConverter.GetBytes(CShort(code.Count - nFrom))
        code(nFrom + 2) = disp(0)
        code(nFrom + 3) = disp(1)
    End Sub

    Private Sub Triangle()
        ' An &HB8 of 6 bytes, then an &HB9 with count 3 and indexes 0, 1 and 2 (14 bytes).
        Emit(CShort(&HB8), CShort(0), CShort(0), CShort(&HB9), CShort(0), CShort(3), CShort(3), CShort(0), CShort(1), CShort(2))
    End Sub

    Private Sub Animate(ByVal sName As String)
        ' The 18-byte ANIMATE takes the parameter's offset from offsets; &HAE below closes it.
        Emit(CShort(&HAD), -1, offsets(sName), 0, 0)
        Triangle()
        Emit(CShort(&HAE))
    End Sub

    ''' <summary>Without bPoseSlots the DICT leaves out static_cg_height, static_pitch and model_scale;
    ''' without bGearEngineDecal it leaves out the gear and engine0, and the decal texture is a plain one.</summary>
    Public Function MakeModel(Optional ByVal bPoseSlots As Boolean = True, Optional ByVal bGearEngineDecal As Boolean = True) As Byte()
        Dim dict As New List(Of Byte)
        ' Each row is name, DICT type code, byte offset and size; type 1 reads back as Float32.
        Dim aParams(,) As Object = {{"gen_model", 2, 4, 4}, {"crash_check", 6, 8, 2}, {"parts_visible", 6, 10, 2},
            {"l_gear", 1, 12, 4}, {"r_gear", 1, 16, 4}, {"c_gear", 1, 20, 4}, {"l_spoiler", 1, 24, 4}, {"r_spoiler", 1, 28, 4},
            {"Door_Passenger", 1, 32, 4}, {"engine0", 2, 36, 4}, {"static_cg_height", 1, 44, 4}, {"static_pitch", 1, 48, 4},
            {"l_aileron", 1, 52, 4}, {"nnumber", 3, 56, 12}, {"light_states", 6, 68, 2}, {"custom_lever", 1, 72, 4}, {"model_scale", 2, 146, 4}}
        Dim nFrom, nCrash, nEngine, nCall, nJump As Integer

        ParamBlk.InitParams(True)
        code.Clear()
        For i As Integer = 0 To aParams.GetUpperBound(0)
            ' The offset is recorded before the skips, so IFMSK, IFIN1 and ANIMATE can still
            ' address a slot left out of the DICT.
            offsets(aParams(i, 0)) = aParams(i, 2)
            If Not bPoseSlots And {44, 48, 146}.Contains(aParams(i, 2)) Then Continue For
            If Not bGearEngineDecal And {12, 16, 20, 36}.Contains(aParams(i, 2)) Then Continue For
            ' Each DICT entry is three Int32s (type, offset, size) and a 16-byte GUID: 28 bytes.
            dict.AddRange(BitConverter.GetBytes(CInt(aParams(i, 1))))
            dict.AddRange(BitConverter.GetBytes(CInt(aParams(i, 2))))
            dict.AddRange(BitConverter.GetBytes(CInt(aParams(i, 3))))
            ' custom_lever is not in the dictionary: its GUID is new and its name comes from a name record.
            dict.AddRange(If(aParams(i, 0) = "custom_lever", Guid.NewGuid().ToByteArray(), GuidOf(aParams(i, 0))))
            If aParams(i, 0) = "custom_lever" Then
                ' The 28-byte name record follows custom_lever's entry, with the name at +4.
                Dim record(27) As Byte
                System.Text.Encoding.ASCII.GetBytes("custom_lever#1").CopyTo(record, 4)
                dict.AddRange(record)
            End If
        Next

        nFrom = code.Count
        ' The outside test comes at code offset 0; Land(nFrom) later points it at the first &H22,
        ' so drawing is skipped when the bit is clear.
        Emit(CShort(&H39), CShort(0), CShort(offsets("gen_model")), CShort(ParamBlk.GEN_MODEL_OUTSIDE))
        Emit(CShort(&HB7), CShort(Textures.Length), 0)
        For Each sName As String In Textures
            ' Each entry is 80 bytes: Int32 type (&H101 for the _lm night texture, else 1), two
            ' Int32 zeros, Single 1.0 and the 64-byte name.
            Emit(If(sName.EndsWith("_lm.bmp"), &H101, 1), 0, 0, 1.0F, If(bGearEngineDecal Or sName <> Textures(2), sName, "sample_tail.bmp"))
        Next
        Emit(CShort(&HB6), CShort(1), 0)
        For i As Integer = 1 To 17
            Emit(1.0F)
        Next
        Emit(CShort(&HB5), CShort(3), 0)
        ' These are three vertices of eight Singles each, matching &HB5's 3 × 32 + 8.
        For Each nValue As Single In New Single() {0, 0, 0, 0, 1, 0, 0, 0, 10, 0, 0, 0, 1, 0, 1, 0, 0, 0, 10, 0, 1, 0, 0, 1}
            Emit(nValue)
        Next
        Triangle()
        nCrash = code.Count
        ' A mask of -1 tests every bit of crash_check, and Land makes a clear value skip the
        ' 12-byte &H96.
        Emit(CShort(&H39), CShort(0), CShort(offsets("crash_check")), CShort(-1))
        Emit(CShort(&H96), CShort(12), 0, 0)
        Land(nCrash)
        nEngine = code.Count
        ' IFIN1 tests the word two bytes into engine0's four-byte slot (offset 38) against
        ' 1..32767, guarding the engine animation.
        Emit(CShort(&H24), CShort(0), CShort(offsets("engine0") + 2), CShort(1), CShort(32767))
        Animate("engine0")
        Land(nEngine)
        nCall = code.Count
        Emit(CShort(&H23), CShort(0))
        nJump = code.Count
        ' Land(nJump) sets this jump's displacement to 6, its own size, so it lands on the next
        ' instruction.
        Emit(CShort(&HD), CShort(0), CShort(2))
        Land(nJump)
        Land(nFrom)
        Emit(CShort(&H22))
        ' The call lands just past the first return, on the animation list that ends with its own
        ' &H22.
        Land(nCall)
        For Each sName As String In New String() {"l_gear", "r_gear", "c_gear", "l_spoiler", "r_spoiler", "Door_Passenger", "l_aileron"}
            Animate(sName)
        Next
        Emit(CShort(&H22))

        ' The layout is RIFF{MDL8, MDLH, ISFT, EXTE{BGL {code}}, DICT, CRAS}, with no SHAD
        ' section; Section puts each body after its tag and Int32 length.
        Dim bgl As Byte() = Section("BGL ", code.ToArray())
        Dim header(31) As Byte
        ' The 32-byte header is zero except the Int32 20 at +8.
        BitConverter.GetBytes(20).CopyTo(header, 8)
        Dim body As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("MDL8"))
        body.AddRange(Section("MDLH", header))
        body.AddRange(Section("ISFT", System.Text.Encoding.ASCII.GetBytes("Sample aircraft" & Chr(0))))
        body.AddRange(Section("EXTE", bgl))
        body.AddRange(Section("DICT", dict.ToArray()))
        body.AddRange(Section("CRAS", New Byte(15) {}))
        Return Section("RIFF", body.ToArray())
    End Function

    Private Function Section(ByVal sTag As String, ByVal body() As Byte) As Byte()
        Dim result As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes(sTag))
        result.AddRange(BitConverter.GetBytes(body.Length))
        result.AddRange(body)
        Return result.ToArray()
    End Function

End Module
