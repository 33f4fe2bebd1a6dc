Imports System.IO
Imports System.Windows.Forms
Imports Make_Static_Model

Public Class SceneryTests
    Private Shared ReadOnly sModels As String = Path.Combine(Application.StartupPath, "Models")

    Private Shared Function SavedModel(ByVal sTitle As String, ByVal nTitle As Integer) As String
        ' The title's folder is deleted first so the save starts from nothing; with no version the
        ' files are named after the title alone.
        If Directory.Exists(Path.Combine(sModels, sTitle)) Then Directory.Delete(Path.Combine(sModels, sTitle), True)
        PickTitle(SampleFolder(), nTitle)
        Main.btnSave_mdl.PerformClick()
        Return Path.Combine(sModels, sTitle)
    End Function

    Private Shared Function NewFolder() As String
        ' Eight hex characters of a new GUID give a scenery folder no other run uses.
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "samm-scenery-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    Private Shared Sub ChooseFolder(ByVal frm As Form)
        ' Registered as the DialogForm handler: setting DialogResult to OK closes the folder
        ' dialog as accepted.
        frm.DialogResult = DialogResult.OK
    End Sub

    <Fact>
    Public Sub SaveBglPlacesTheModelCompilesItAndCopiesItAndItsTexturesIntoTheSceneryFolder()
        Dim sScenery As String = NewFolder()
        Run(Sub()
                Messages.Clear()
                Dim sModel As String = SavedModel("Sample Jet Blue", 0)
                Common.sPath_Scenery_Save = sScenery
                Handlers("DialogForm") = AddressOf ChooseFolder
                ' The placement dialog is scripted: N95 00 is refused first, then N47 30 (47.5°)
                ' and W122 18 (-122.3°) are entered, with 328 feet that reach the XML as 100.00M.
                Handlers("SaveScenery") = Sub(frm)
                                              Dim dlg As SaveScenery = CType(frm, SaveScenery)
                                              dlg.rbDDMMmm.Checked = True
                                              dlg.tbLat.Text = "N95 00"
                                              Raise(dlg.tbLat, "LostFocus")
                                              dlg.tbLat.Text = "N47 30"
                                              Raise(dlg.tbLat, "LostFocus")
                                              dlg.tbLon.Text = "W122 18"
                                              Raise(dlg.tbLon, "LostFocus")
                                              dlg.rbFt.Checked = True
                                              dlg.tbAlt.Text = "328"
                                              Raise(dlg.tbAlt, "LostFocus")
                                              ' The default button keeps the position, which is
                                              ' checked through nDefault_Lat.
                                              dlg.btnDefault.PerformClick()
                                              dlg.chkUseMain.Checked = True
                                              dlg.btnGo.PerformClick()
                                          End Sub
                Main.btnSave_bgl.PerformClick()
                Assert.Contains("Latitude is invalid", Messages)
                Dim sXml As String = File.ReadAllText(Path.Combine(sModel, "Sample Jet Blue.xml"))
                Assert.Contains("lat = ""47.5""", sXml)
                Assert.Contains("lon = ""-122.3""", sXml)
                Assert.Contains("alt = ""100.00M""", sXml)
                Assert.Equal(47.5, Common.nDefault_Lat)
                Assert.True(Common.bPosn_DDMMmm And Common.bUnits_Alt_Ft)
                Dim bgl() As Byte = File.ReadAllBytes(Path.Combine(sScenery, "scenery", "Sample Jet Blue.bgl"))
                Assert.Contains("Sample Jet Blue%sample_body.bmp", System.Text.Encoding.ASCII.GetString(bgl))
                Assert.True(File.Exists(Path.Combine(sScenery, "texture", "Sample Jet Blue%sample_body.bmp")))
                Assert.Contains(Messages, Function(s) s.StartsWith("Static aircraft scenery model and textures saved"))
            End Sub)
    End Sub

    <Fact>
    Public Sub MakeLibraryCompilesTheChosenModelFoldersIntoOneBglWithNamesAndTextures()
        Dim sScenery As String = NewFolder()
        Run(Sub()
                SavedModel("Sample Jet Blue", 0)
                ' The title Sample Jet Red "Heavy" gives a name without quotes, which the XML can hold.
                SavedModel("Sample Jet Red Heavy", 1)
                ' A model folder without a texture folder still goes into the library.
                Directory.CreateDirectory(Path.Combine(sModels, "Bare"))
                ' Bare gets a copy of the Blue model and no texture folder.
                File.Copy(Path.Combine(sModels, "Sample Jet Blue", "Sample Jet Blue.mdl"), Path.Combine(sModels, "Bare", "Bare.mdl"), True)
                Dim sLibrary As String = Path.Combine(Application.StartupPath, "Libraries", "Jets")
                ' The library folder is deleted so Jets.xml and textures.txt come from this run
                ' only.
                If Directory.Exists(sLibrary) Then Directory.Delete(sLibrary, True)
                Common.sPath_Library_Save = sScenery
                Handlers("DialogForm") = AddressOf ChooseFolder
                Handlers("MakeLibrary") = Sub(frm)
                                              Dim dlg As MakeLibrary = CType(frm, MakeLibrary)
                                              dlg.lbBaseFolders.SelectedItems.Add("Sample Jet Blue")
                                              dlg.lbBaseFolders.SelectedItems.Add("Sample Jet Red Heavy")
                                              dlg.lbBaseFolders.SelectedItems.Add("Bare")
                                              dlg.tbLibraryName.Focus()
                                              dlg.tbLibraryName.Text = "Jets"
                                              ' Leaving the new name by a click on the check box: the box loses focus
                                              ' to it, then the click ticks it.
                                              dlg.chkSaveAsScenery.Focus()
                                              Raise(dlg.tbLibraryName, "LostFocus")
                                              Raise(dlg.chkSaveAsScenery, "Click")
                                              dlg.btnGo.PerformClick()
                                          End Sub
                Main.btnMakeLibrary.PerformClick()
                Assert.Contains("Models\Sample Jet Red Heavy\Sample Jet Red Heavy.mdl", File.ReadAllText(Path.Combine(sLibrary, "Jets.xml")))
                ' Bare has no texture folder, so only two lines are listed; separators are turned
                ' into "/" before comparing.
                Assert.Equal({"Sample Jet Blue/texture/Sample Jet Blue", "Sample Jet Red Heavy/texture/Sample Jet Red Heavy"}, File.ReadAllLines(Path.Combine(sLibrary, "textures.txt")).Select(Function(s) s.Replace("\", "/")))
                Dim names() As String = File.ReadAllLines(Path.Combine(sScenery, "scenery", "Jets.txt"))
                ' Jets.txt holds one line per model folder, Bare included, each ending with the
                ' model's name.
                Assert.Equal(3, names.Length)
                Assert.Contains(names, Function(s) s.EndsWith(" Sample Jet Red Heavy"))
                Dim bgl As String = System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(sScenery, "scenery", "Jets.bgl")))
                Assert.Contains("Sample Jet Red Heavy\sample_wing.bmp", bgl)
                Assert.True(File.Exists(Path.Combine(sScenery, "texture", "Sample Jet Blue", "sample_body.bmp")))
                Assert.True(File.Exists(Path.Combine(sScenery, "texture", "Sample Jet Red Heavy", "sample_wing.bmp")))
            End Sub)
    End Sub

    <Fact>
    Public Sub SingleLayerTexturesRenamesTheTexturesOfEveryModelInABgl()
        Dim model() As Byte = SampleAircraft.MakeModel()
        ' The first concatenation is replaced below once the model holds the edited name.
        Dim bgl() As Byte = System.Text.Encoding.ASCII.GetBytes("SBGL").Concat(model).Concat(model).ToArray()
        Dim iName As Integer = System.Text.Encoding.ASCII.GetString(model).IndexOf("sample_wing.bmp")
        ' "jet\sample_wing.bmp" overwrites the first texture name from its start; the 64-byte
        ' field leaves room for the four extra characters.
        System.Text.Encoding.ASCII.GetBytes("jet\sample_wing.bmp").CopyTo(model, iName)
        bgl = bgl.Take(4).Concat(model).Concat(model).ToArray()
        Dim sPath As String = Path.Combine(NewFolder(), "two.bgl")
        File.WriteAllBytes(sPath, bgl)
        Common.Initialize_OpCodes()
        MakeStaticMDL.SingleLayerTextures(sPath)
        Dim sResult As String = System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(sPath))
        ' Both copies must be renamed, "\" becoming "%", and the file length must stay the same.
        Assert.Equal(2, sResult.Split({"jet%sample_wing.bmp"}, StringSplitOptions.None).Length - 1)
        Assert.DoesNotContain("jet\sample_wing.bmp", sResult)
        Assert.Equal(bgl.Length, sResult.Length)
    End Sub

    <Fact>
    Public Sub ACompilerErrorIsShownAndALongOneInTheReportWindow()
        Dim sFolder As String = NewFolder()
        File.WriteAllText(Path.Combine(sFolder, "bad.mdl"), "not a model")
        ' The LibraryObject names "b", but the only ModelData is "a".
        Dim sXml As String = "<FSData version=""9.0""><ModelData name=""a"" sourceFile=""bad.mdl"" /><SceneryObject lat=""1"" lon=""2""><LibraryObject name=""b"" /></SceneryObject></FSData>"
        File.WriteAllText(Path.Combine(sFolder, "bad.xml"), sXml)
        Run(Sub()
                Messages.Clear()
                Assert.False(Common.CompileBGL(Path.Combine(sFolder, "bad.xml")))
                ' A second report before the first window opens makes one window, once.
                Assert.False(Common.CompileBGL(Path.Combine(sFolder, "bad.xml")))
                Wait(200)
                Dim report As Report = Application.OpenForms.OfType(Of Report)().Single()
                Assert.Contains("is not a model file", report.tbReport.Text)
                Assert.Contains("LibraryObject ""b"" names no ModelData", report.tbReport.Text)
                report.Close()
                Wait(100)
                Assert.Empty(Application.OpenForms.OfType(Of Report)())
                File.WriteAllText(Path.Combine(sFolder, "bad.xml"), "<FSData version=""9.0""><ModelData name=""a"" sourceFile=""gone.mdl"" /></FSData>")
                Assert.False(Common.CompileBGL(Path.Combine(sFolder, "bad.xml")))
                ' A missing source file yields a message naming it with "ERROR".
                Assert.Contains(Messages, Function(s) s.Contains("ERROR") And s.Contains("gone.mdl"))
            End Sub)
    End Sub

End Class
