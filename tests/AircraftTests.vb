Imports System.IO
Imports Make_Static_Model

''' <summary>
''' A second PickTitle on a folder whose model has no gear, engine or decal must turn those options
''' off again, not keep them from the first aircraft.
''' </summary>
Public Class AircraftTests

    <Fact>
    Public Sub PickingATitleNamesParametersFromDictAndOffersThePoseOptionsTheModelSupports()
        Dim sFolder As String = SampleFolder()
        Run(Sub()
                PickTitle(sFolder, 0)
                ' The two entries are the [fltsim.0] and [fltsim.1] sections that
                ' SampleAircraft.WriteFolder puts in aircraft.cfg.
                Assert.Equal(2, Main.cbAircraft.Items.Count)
                Assert.Equal("Sample Jet Blue", Main.tbName_Static.Text)
                ' The index equals l_gear's byte offset in the sample DICT row {"l_gear", 1, 12,
                ' 4}.
                Assert.Equal(12, ParamBlk.GetParameterIndex("l_gear"))
                ' N123SA is the atc_id of [fltsim.0], the title picked at index 0.
                Assert.Equal("N123SA", ParamBlk.aParam(ParamBlk.GetParameterIndex("nnumber")).Value)
                Assert.True(Main.chkGearUp.Enabled And Main.chkEngineOn.Enabled And Main.chkFrontDoors.Enabled And Main.chkSpoilers.Enabled)
                Assert.True(Main.chkKeepCrash.Enabled And Main.chkDecal.Enabled)
                ' The sample DICT names no slot for rear doors, reversers, folded wings or flaps,
                ' so these controls must stay disabled.
                Assert.False(Main.chkRearDoors.Enabled Or Main.chkReversers.Enabled Or Main.chkWingsFolded.Enabled Or Main.tbFlaps_TE.Enabled)
                ' These are the eight ANIMATE targets of MakeModel: engine0 plus the seven in its
                ' loop. They are sorted without regard to case, so "Door_Passenger" sits between
                ' "c_gear" and "engine0".
                Assert.Equal({"c_gear", "Door_Passenger", "engine0", "l_aileron", "l_gear", "l_spoiler", "r_gear", "r_spoiler"}, listAnimations_All.ToArray())
                Assert.DoesNotContain("l_aileron", listAnimations_Selected)
                ' The default selection is all eight animations less l_aileron.
                Assert.Equal(7, listAnimations_Selected.Count)
                ' An aircraft picked next without gear, engines or decal is not offered them.
                PickTitle(SampleFolder(bGearEngineDecal:=False), 0)
                ' With bGearEngineDecal False the DICT drops offsets 12, 16, 20 and 36, and the
                ' decal texture is named sample_tail.bmp.
                Assert.False(Main.chkGearUp.Enabled Or Main.chkEngineOn.Enabled Or Main.chkDecal.Enabled)
                Assert.True(Main.chkSpoilers.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub AFolderWithoutAircraftOrWithABadModelIsRefusedWithItsMessage()
        Dim sEmpty As String = Path.Combine(Path.GetTempPath(), "samm-empty-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sEmpty)
        Dim sFolder As String = SampleFolder()
        File.WriteAllText(Path.Combine(sFolder, "model", "sample_jet.mdl"), "this is not a model file")
        Run(Sub()
                Messages.Clear()
                Main.Show()
                Main.tbACFolder.Text = sEmpty
                Raise(Main.tbACFolder, "LostFocus")
                Assert.Contains("The selected folder does not contain any AI aircraft.", Messages)
                PickTitle(sFolder, 1)
                Assert.Contains("Not a FS8 or FS9 .mdl file.", Messages)
                Assert.False(Main.btnSave_mdl.Enabled)
            End Sub)
    End Sub

End Class
