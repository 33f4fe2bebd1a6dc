Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Make_Static_Model

Public Class ModelTests
    ''' <summary>
    ''' Save writes the model, its aircraft copy, TextureFilesUsed.txt and the texture folder under
    ''' this title's folder.
    ''' </summary>
    Private Shared ReadOnly sModels As String = Path.Combine(Application.StartupPath, "Models", "Sample Jet Blue")

    Private Shared Sub Click(ByVal chk As CheckBox)
        Raise(chk, "Click")
    End Sub

    Private Shared Sub OpenStatic(ByVal sPath As String)
        Main.tbPath_Static_Open.Text = sPath
        ' The handler is non-public on SAMM, so it is called by reflection on Main with no sender,
        ' after the path box is filled.
        GetType(SAMM).GetMethod("btnSelect_Static_Open_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' FindOpCode takes an occurrence number starting at 1 and returns -1 when there is no such
    ''' occurrence. Occurrences are counted until one is missing: with seven ANIMATEs, n = 8 fails
    ''' and 7 is returned.
    ''' </summary>
    Private Shared Function CountAnimations(ByVal data() As Byte) As Integer
        Dim n As Integer = 1
        While Common.FindOpCode(Common.OPCODE_BGL_ANIMATE, data, n) > 0
            n += 1
        End While
        Return n - 1
    End Function

    Private Shared Sub SaveSample(ByVal sVersion As String)
        ' The folder is deleted first so the texture-folder assertions see only what this save
        ' made.
        If Directory.Exists(sModels) Then Directory.Delete(sModels, True)
        PickTitle(SampleFolder(), 0)
        Click(Main.chkGearUp)
        ' Enable Decal is ticked while the version box is still empty; the following test checks
        ' that this leaves no folder for the unversioned name.
        Click(Main.chkDecal)
        Main.tbVersion.Text = sVersion
        ' LostFocus is raised so the typed version is taken before the save.
        Raise(Main.tbVersion, "LostFocus")
        Main.btnSave_mdl.PerformClick()
    End Sub

    <Fact>
    Public Sub SaveWritesTheModelItsAircraftTheTextureListAndTextures()
        Run(Sub()
                Messages.Clear()
                SaveSample("2")
                ' A saved model is named "<title>;<version>.mdl".
                Dim data() As Byte = File.ReadAllBytes(Path.Combine(sModels, "Sample Jet Blue;2.mdl"))
                Assert.True(File.Exists(Path.Combine(sModels, "ACFile;sample_jet.mdl")))
                Assert.Equal({"sample jet blue;2\sample_body.bmp", "sample jet blue;2\sample_wing.bmp", "sample jet blue;2\decal_user_decal.bmp", "sample jet blue;2\sample_gear.bmp"},
                             File.ReadAllLines(Path.Combine(sModels, "TextureFilesUsed.txt")))
                Assert.True(File.Exists(Path.Combine(sModels, "texture", "Sample Jet Blue;2", "sample_wing.bmp")))
                Assert.True(File.Exists(Path.Combine(sModels, "texture", "Sample Jet Blue;2", "Decal_User_Decal.bmp")))
                ' Enable Decal ticked before the version was typed leaves no folder for the unsaved name.
                Assert.Equal({"Sample Jet Blue;2"}, Directory.GetDirectories(Path.Combine(sModels, "texture")).Select(Function(s) Path.GetFileName(s)))
                Assert.Contains(Messages, Function(s) s.Contains("sample_gear.bmp"))
                ' The saved block holds the pose: gear up is 0, and the cg height is in metres.
                Dim iBGL As Integer = Common.FindSectionInRIFF(data, 0, "BGL ")
                ' The static model's first opcode carries an Int32 displacement at +2 (from opcode
                ' start to the parameter block). Data offsets are then added to iBlock: 12 is
                ' l_gear, 44 static_cg_height, 48 static_pitch.
                Dim iBlock As Integer = iBGL + 8 + BitConverter.ToInt32(data, iBGL + 10)
                Assert.Equal(0.0F, BitConverter.ToSingle(data, iBlock + 12))
                ' aircraft.cfg gives static_cg_height=6.56 feet; 6.56 × 0.3048 ≈ 2.0 m, checked to
                ' two decimal places.
                Assert.Equal(2.0F, BitConverter.ToSingle(data, iBlock + 44), 2)
                Assert.Equal(2.5F, BitConverter.ToSingle(data, iBlock + 48))
            End Sub)
    End Sub

    <Fact>
    Public Sub ReopeningASavedModelBringsBackNameVersionOptionsAnimationsAndTheSameModel()
        Run(Sub()
                SaveSample("3")
                Click(Main.chkKillShadow)
                Click(Main.chkKeepCrash)
                listAnimations_Selected.Remove("l_spoiler")
                ' Removing l_spoiler from the list directly raises no event, so ParameterChanged
                ' is called to rebuild the static model before the second save.
                Main.ParameterChanged()
                Main.btnSave_mdl.PerformClick()
                Dim sPath As String = Path.Combine(sModels, "Sample Jet Blue;3.mdl")
                Dim saved() As Byte = File.ReadAllBytes(sPath)

                ' The other title is selected first, so the name and options asserted below can
                ' only come from the reopened file.
                Main.cbAircraft.SelectedIndex = 1
                OpenStatic(sPath)
                Assert.Equal("Sample Jet Blue", Main.tbName_Static.Text)
                Assert.Equal("3", Main.tbVersion.Text)
                Assert.True(Main.chkGearUp.Checked And Main.chkDecal.Checked And Main.chkKillShadow.Checked And Main.chkKeepCrash.Checked)
                Assert.False(Main.chkSpoilers.Checked Or Main.chkEngineOn.Checked)
                Assert.True(Main.rbAnimations_Custom.Checked)
                Assert.DoesNotContain("l_spoiler", listAnimations_Selected)
                ' Reopening must rebuild byte for byte the model that was saved.
                Assert.Equal(saved, data_Static)
                ' Saved again without Enable Decal, the texture folder holds no decal bitmap.
                Click(Main.chkDecal)
                Main.btnSave_mdl.PerformClick()
                Assert.False(File.Exists(Path.Combine(sModels, "texture", "Sample Jet Blue;3", "Decal_User_Decal.bmp")))
            End Sub)
    End Sub

    <Fact>
    Public Sub AReopenedModelKeepsLiftPitchAndScaleThatTheAircraftsDictLeavesOut()
        Run(Sub()
                If Directory.Exists(sModels) Then Directory.Delete(sModels, True)
                ' The positional False is bPoseSlots, so the aircraft's DICT lacks
                ' static_cg_height, static_pitch and model_scale (offsets 44, 48 and 146).
                PickTitle(SampleFolder(False), 0)
                Main.btnSave_mdl.PerformClick()
                ' With no version typed the file name has no ";<version>" part.
                Dim sPath As String = Path.Combine(sModels, "Sample Jet Blue.mdl")
                Dim saved() As Byte = File.ReadAllBytes(sPath)
                OpenStatic(sPath)
                Main.btnSave_mdl.PerformClick()
                ' A save after reopening must give the same bytes, so those three slots have to
                ' come back from the saved model itself.
                Assert.Equal(saved, File.ReadAllBytes(sPath))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheStaticModelKeepsExactlyTheChosenAnimationsCrashCodeAndShadowSections()
        Run(Sub()
                PickTitle(SampleFolder(), 0)
                ' The defaults give seven of eight animations, no crash code, and neither a CRAS
                ' nor a SHAD section, although the sample model has a CRAS section.
                Assert.Equal(7, CountAnimations(data_Static))
                Assert.Equal(-1, Common.FindOpCode(Common.OPCODE_BGL_CRASH_START, data_Static, 1))
                Assert.Equal(-1, Common.FindSectionInRIFF(data_Static, 0, "CRAS"))
                Assert.Equal(-1, Common.FindSectionInRIFF(data_Static, 0, "SHAD"))
                Main.rbAnimations_All.Checked = True
                ' Setting Checked alone is not enough; the Click handler is what rebuilds the
                ' model.
                Raise(Main.rbAnimations_All, "Click")
                Click(Main.chkKeepCrash)
                Click(Main.chkKillShadow)
                Assert.Equal(8, CountAnimations(data_Static))
                Assert.True(Common.FindOpCode(Common.OPCODE_BGL_CRASH_START, data_Static, 1) > 0)
                Assert.True(Common.FindSectionInRIFF(data_Static, 0, "CRAS") > 0)
                Assert.True(Common.FindSectionInRIFF(data_Static, 0, "SHAD") > 0)
                ' Night textures are referenced only with their option; names are "<folder>\<file>".
                Assert.DoesNotContain("sample jet blue\sample_body_lm.bmp", listTextureFilesUsed)
                Click(Main.chkNightTextures)
                Assert.Contains("sample jet blue\sample_body_lm.bmp", listTextureFilesUsed)
                ' The 19 characters are "\" plus sample_body_lm.bmp, the longest such name among
                ' the textures now listed; the decal is off here.
                Assert.Equal("\sample_body_lm.bmp".Length, nTextureName_Len)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheNonModalBoxOpensOnceForTwoRequestsAndAnEarlierAutoCloseLeavesTheNextBoxOpen()
        Run(Sub()
                Main.Show()
                MessageBox_NonModal.MsgBox_NonModal("first", 10, -1, False)
                ' A second request made before the first box is shown must not open a second box.
                MessageBox_NonModal.MsgBox_NonModal("second", 10, -1, False)
                Wait(200)
                MessageBox_NonModal.CloseMsgBox()
                Wait(200)
                Assert.Empty(Application.OpenForms.OfType(Of MessageBox_NonModal)())
                ' A save's confirmation closes by itself; a box opened after it stays.
                MessageBox_NonModal.MsgBox_NonModal("saved", 0, 300, False)
                Wait(100)
                MessageBox_NonModal.CloseMsgBox()
                MessageBox_NonModal.MsgBox_NonModal("stays", 0, -1, False)
                Wait(500)
                Assert.Equal("stays", Application.OpenForms.OfType(Of MessageBox_NonModal)().Single().lblMsg.Text)
                MessageBox_NonModal.CloseMsgBox()
            End Sub)
    End Sub

    <Fact>
    Public Sub OpeningAModelNotConvertedOrWithoutItsAircraftCopyIsRefused()
        Run(Sub()
                SaveSample("4")
                Messages.Clear()
                ' The aircraft's own .mdl has not been through a save, so it is refused.
                OpenStatic(Path.Combine(SampleFolder(), "model", "sample_jet.mdl"))
                Assert.Contains("This file does not appear to have been converted with SAMM.", Messages)
                ' Without the "ACFile;" copy beside it, a saved model cannot be reopened, and
                ' saving stays disabled.
                File.Delete(Path.Combine(sModels, "ACFile;sample_jet.mdl"))
                OpenStatic(Path.Combine(sModels, "Sample Jet Blue;4.mdl"))
                Assert.Contains("Original aircraft model file not found", Messages)
                Assert.False(Main.btnSave_mdl.Enabled)
            End Sub)
    End Sub

End Class
