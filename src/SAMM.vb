' Builds a static version of an aircraft model from the aircraft's folder, or reopens a static
' model saved earlier, and saves it with its textures. Load creates the working folders, reads
' SAMM.ini into shared settings, finds the simulator paths in the registry and leaves the listing
' window and update check to a timer. Choosing a title loads the aircraft .mdl into data_AC, walks
' its code with GetCapabilities, sets the pose options with InitPoseOptions and builds data_Static
' through MakeStaticModel. Option, name and version edits go through UpdateParamBlk and
' ParameterChanged, and EnableControls works out every control's state again from shared flags
' after each step. A zero first byte in data_AC or data_Static means no model is loaded, and
' scenery save stays disabled until a model save or a reopen succeeds.
Option Strict Off
Option Explicit On
Imports System.IO

Public Class SAMM

    Private Const VERSION As String = "1.0"
    ''' <summary>
    ''' Placeholder shown in red in cbAircraft while a folder offers several titles and none is
    ''' chosen yet; the DropDown handlers switch its colour.
    ''' </summary>
    Private Const MESSAGE_SELECT As String = "Select Aircraft Title"


    ''' <summary>
    ''' Each INI key is written as "key=value" on close and looked up again at Load through
    ''' GetIniVar, which matches the start of a line ignoring case, so renaming a key leaves the
    ''' saved value unread and that setting falls back to its empty or False default.
    ''' </summary>
    Private Const INI_DEFAULT_IS_FS9 As String = "Default Version is FS9"                      'Boolean
    Private Const INI_DEFAULT_IS_FSX As String = "Default Version is FSX"                      'Boolean
    Private Const INI_DEFAULT_DIST_FT As String = "Default Units(Alt) is Ft"
    Private Const INI_DEFAULT_POSN_IS_DDdddd As String = "Default Units(Posn) is DDdddd"
    Private Const INI_DEFAULT_POSN_IS_DDMMmm As String = "Default Units(Posn) is DDMMmm"
    Private Const INI_DEFAULT_POSN_IS_DDMMSS As String = "Default Units(Posn) is DDMMSS"
    Private Const INI_LAST_SCENERY_SAVE As String = "Last Folder - Scenery Save"
    Private Const INI_LAST_LIBRARY_SAVE As String = "Last Folder - Library Save"
    Private Const INI_LISTINGS As String = "Listings and Tools"
    Private Const INI_NO_AUTOMATIC_UPDATES As String = "No Automatic Updates"
    Private Const INI_LAST_UPDATE_CHECKED As String = "Last Update Checked"
    Private Const INI_DEFAULT_LAT As String = "Default Model Posn - Lat"
    Private Const INI_DEFAULT_LON As String = "Default Model Posn - Lon"
    Private Const INI_DEFAULT_HDG As String = "Default Model Posn - Hdg"
    Private Const INI_DEDICATED_TEXTURES As String = "Dedicated Textures"


    ''' <summary>
    ''' Lines of the aircraft.cfg found by GetAircraftData; later read for titles, contact point
    ''' values and the atc_id of the chosen title.
    ''' </summary>
    Private listAircraftCfg As New List(Of String)
    ''' <summary>
    ''' Last aircraft folder chosen for each simulator option, used as the tree view's starting
    ''' folder; these are kept only for the session and are not written to the INI file.
    ''' </summary>
    Private sLastACFolder_FS9 As String = ""
    Private sLastACFolder_FSX As String = ""
    Private sLastACFolder_Other As String = ""


    ''' <summary>
    ''' Number of titles found in the aircraft.cfg; a value of exactly 1 shows the read-only
    ''' tbAircraft in place of the combo box.
    ''' </summary>
    Private nCount_Variations As Integer = 0
    ''' <summary>
    ''' One-shot timer: StartByTimer stops it on its first tick.
    ''' </summary>
    Private tmrStartUp As New Timer()
    ''' <summary>
    ''' Path of the last .mdl written by SaveModelFile; saving again to this path skips the
    ''' overwrite prompt.
    ''' </summary>
    Private sPath_LastSavedMdl As String = ""
    ''' <summary>
    ''' The bEnable_ flags are set by InitPoseOptions: a flag is True only when the aircraft has the
    ''' feature and the parts that exist share one controlling value, so one checkbox can pose them
    ''' together.
    ''' </summary>
    Private bEnable_Gear As Boolean
    Private bEnable_Engines As Boolean
    Private bEnable_FrontDoors As Boolean
    Private bEnable_RearDoors As Boolean
    Private bEnable_Spoilers As Boolean
    Private bEnable_Reversers As Boolean
    Private bEnable_WingFold As Boolean
    Private bEnable_CowlFlaps As Boolean
    Private bEnable_TailHook As Boolean
    Private bEnable_DropNose As Boolean
    Private bEnable_Pilot As Boolean
    Private bEnable_Flaps_LE As Boolean
    Private bEnable_Flaps_TE As Boolean
    ''' <summary>
    ''' Both values are captured on GotFocus and compared on LostFocus to tell whether the user
    ''' edited the field.
    ''' </summary>
    Private sName_Static_Prev As String
    Private sVersion_Prev As String
    ''' <summary>
    ''' Successful model saves since the current aircraft or static model was loaded; reset by both
    ''' load paths and read by the textures-from-previous-save warning.
    ''' </summary>
    Private nSaveCount As Integer
    ''' <summary>
    ''' Folders are created before anything reads or writes them, and the INI is read before
    ''' ConfigurePanel and EnableControls so their results can rely on the restored settings.
    ''' </summary>
    Private Sub MakeStaticAircraft_Load(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles Me.Load
        Dim sFolder As String
        Dim listSaved As New List(Of String)


        sPath_Folder_Models = Application.StartupPath & "\Models"
        If Not FolderExists(sPath_Folder_Models, False) Then
            CreateFolder(sPath_Folder_Models)
        End If

        sFolder = Application.StartupPath & "\Libraries"
        If Not FolderExists(sFolder, False) Then
            CreateFolder(sFolder)
        End If

        sFolder = Application.StartupPath & "\Listings"
        If Not FolderExists(sFolder, False) Then
            CreateFolder(sFolder)
        End If


        ' Runs before any model bytes are parsed by GetCapabilities or the load handlers.
        Initialize_OpCodes()


        Me.Text = APP_TITLE


        rbAnimations_Auto.Checked = True            'avoids False-->True
        ' A zero first byte marks an empty model buffer; EnableControls, SaveModelFile and the
        ' pose controls test exactly this byte.
        data_AC(0) = 0
        data_Static(0) = 0


        'Read INI file
        If ReadTextFile_List(Application.StartupPath & "\SAMM.ini", listSaved) Then
            ' ConfigurePanel, called below, sets the three simulator radio buttons again from the
            ' detected install paths.
            rbFS9.Checked = GetIniVar(INI_DEFAULT_IS_FS9, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            rbFSX.Checked = GetIniVar(INI_DEFAULT_IS_FSX, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            bPosn_DDdddd = GetIniVar(INI_DEFAULT_POSN_IS_DDdddd, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            bPosn_DDMMmm = GetIniVar(INI_DEFAULT_POSN_IS_DDMMmm, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            bPosn_DDMMSS = GetIniVar(INI_DEFAULT_POSN_IS_DDMMSS, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            bUnits_Alt_Ft = GetIniVar(INI_DEFAULT_DIST_FT, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            chkListings.Checked = GetIniVar(INI_LISTINGS, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            sPath_Scenery_Save = GetIniVar(INI_LAST_SCENERY_SAVE, listSaved)
            sPath_Library_Save = GetIniVar(INI_LAST_LIBRARY_SAVE, listSaved)
            bNoUpdateOnStartup = GetIniVar(INI_NO_AUTOMATIC_UPDATES, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            sLastChecked_Version = GetIniVar(INI_LAST_UPDATE_CHECKED, listSaved)
            nDefault_Lat = Val(GetIniVar(INI_DEFAULT_LAT, listSaved))
            nDefault_Lon = Val(GetIniVar(INI_DEFAULT_LON, listSaved))
            nDefault_Hdg = Val(GetIniVar(INI_DEFAULT_HDG, listSaved))
            chkDedicatedTextures.Checked = GetIniVar(INI_DEDICATED_TEXTURES, listSaved).Equals("True", StringComparison.InvariantCultureIgnoreCase)
        End If


        ' Places the read-only title box exactly over the combo box so EnableControls can swap
        ' them in the same spot.
        tbAircraft.Location = New Point(cbAircraft.Location.X, cbAircraft.Location.Y)


        ConfigurePanel()


        EnableControls()

        'Open listings window if selected and check version. Must be done from the GUI thread.

        AddHandler tmrStartUp.Tick, AddressOf StartByTimer
        ' The tick is handled through the form's message loop after Load has returned, so the main
        ' window exists before the listing window opens and the update check starts.
        tmrStartUp.Interval = 100
        tmrStartUp.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer first so this work runs once; Me.Activate hands focus back to the main form
    ''' after the listing window opens.
    ''' </summary>
    Private Sub StartByTimer(ByVal sender As System.Object, ByVal e As System.EventArgs)
        tmrStartUp.Stop()

        If chkListings.Checked Then
            Listing.Open()
            Me.Activate()
        End If

        If Not bNoUpdateOnStartup Then
            CheckForUpdate.Start(False)
        End If
    End Sub

    ''' <summary>
    ''' A registry path is kept only if the simulator's executable is found in it, otherwise it
    ''' becomes empty and its option is disabled. The selection order is FS9, then FSX, then Other:
    ''' with no FS9.exe and an FSX.exe present, rbFSX is checked; with neither, rbOther is.
    ''' </summary>
    Private Sub ConfigurePanel()
        sPath_FS9 = GetRegItem("9.0", "EXE Path", True)
        If Not My.Computer.FileSystem.FileExists(sPath_FS9 & "\FS9.exe") Then
            sPath_FS9 = ""
        End If
        sPath_FSX = GetRegItem("10.0", "SetupPath", True)
        If Not My.Computer.FileSystem.FileExists(sPath_FSX & "\FSX.exe") Then
            sPath_FSX = ""
        End If
        rbFS9.Enabled = sPath_FS9 <> ""
        rbFSX.Enabled = sPath_FSX <> ""
        rbFS9.Checked = sPath_FS9 <> ""
        rbFSX.Checked = sPath_FS9 = "" And sPath_FSX <> ""
        rbOther.Checked = sPath_FS9 = "" And sPath_FSX = ""
    End Sub

    ''' <summary>
    ''' Rewrites the whole INI file on every close from the current control and variable values,
    ''' then closes the listing window.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                             Handles Me.FormClosing
        Dim listSave As New List(Of String)


        ' Boolean values are written as "True" or "False", which is what the reader compares
        ' against.
        listSave.Add(INI_DEFAULT_IS_FS9 & "=" & rbFS9.Checked.ToString)
        listSave.Add(INI_DEFAULT_IS_FSX & "=" & rbFSX.Checked.ToString)
        listSave.Add(INI_DEFAULT_POSN_IS_DDdddd & "=" & bPosn_DDdddd.ToString)
        listSave.Add(INI_DEFAULT_POSN_IS_DDMMmm & "=" & bPosn_DDMMmm.ToString)
        listSave.Add(INI_DEFAULT_POSN_IS_DDMMSS & "=" & bPosn_DDMMSS.ToString)
        listSave.Add(INI_DEFAULT_DIST_FT & "=" & bUnits_Alt_Ft.ToString)
        ' Under Option Strict Off the Boolean is turned into "True" or "False" by the
        ' concatenation, the same text ToString gives on the other lines.
        listSave.Add(INI_LISTINGS & "=" & chkListings.Checked)
        listSave.Add(INI_LAST_SCENERY_SAVE & "=" & sPath_Scenery_Save)
        listSave.Add(INI_LAST_LIBRARY_SAVE & "=" & sPath_Library_Save)
        listSave.Add(INI_NO_AUTOMATIC_UPDATES & "=" & bNoUpdateOnStartup.ToString)
        listSave.Add(INI_LAST_UPDATE_CHECKED & "=" & sLastChecked_Version)
        listSave.Add(INI_DEFAULT_LAT & "=" & nDefault_Lat.ToString)
        listSave.Add(INI_DEFAULT_LON & "=" & nDefault_Lon.ToString)
        listSave.Add(INI_DEFAULT_HDG & "=" & nDefault_Hdg.ToString)
        listSave.Add(INI_DEDICATED_TEXTURES & "=" & chkDedicatedTextures.Checked)
        WriteTextFile_List(Application.StartupPath & "\SAMM.ini", listSave)


        'Close listing if it is open
        Call Listing.CloseForm()
    End Sub

    ''' <summary>
    ''' Scans the lines in order and returns the trimmed text after the first "=" of the first line
    ''' that starts with sField (ignoring case) and has "=" as its next non-blank character; returns
    ''' "" when no line matches. Example: "Last Folder - Scenery Save = D:\Out" gives "D:\Out". The
    ''' list is not changed.
    ''' </summary>
    Friend Function GetIniVar(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Dim nIndex As Integer
        Dim sVar As String


        For nIndex = 0 To listVar.Count - 1
            sVar = listVar(nIndex)
            If sVar.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) Then
                ' Requiring "=" right after the key stops a key from matching a longer key that
                ' merely starts with the same text.
                If sVar.Substring(sField.Length).Trim()(0) = "=" Then
                    ' The keys contain no "=", so the first "=" in the line is the separator and a
                    ' value may itself contain "=".
                    Return sVar.Substring(sVar.IndexOf("=") + 1).Trim()
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' The listing is refreshed and the pending confirmation shown only when the scenery-save
    ''' button does not have focus; the rest works out every control's Enabled or Visible state
    ''' again from shared flags and can be called after any change.
    ''' </summary>
    Private Sub EnableControls()

        If Not btnSave_bgl.Focused Then            'Does not work if listing window has focus
            If bListing Then
                btnSave_mdl.Focus()
                Listing.UpdateForm()
                Listing.RefreshAndWait(0)            'Allow form to update
                bListing = False
                ' Lets the listing window paint before focus returns to the main form.
                Application.DoEvents()
                Me.Activate()
            End If
            ' sMsg_Confirm is a queued message set by other handlers; it is shown non-modally once
            ' and then cleared.
            If sMsg_Confirm <> "" Then
                MsgBox_NonModal(sMsg_Confirm, 0, CONFIRM_MESSAGE_DURATION, False)
                sMsg_Confirm = ""
            End If
        End If

        ' With exactly one title the fixed text box is shown in place of the combo box.
        tbAircraft.Visible = nCount_Variations = 1
        cbAircraft.Visible = nCount_Variations <> 1

        Dim bEnable As Boolean = cbAircraft.Items.Count > 0
        lblAircraft.Enabled = bEnable
        cbAircraft.Enabled = bEnable

        ' LOD choice needs a loaded aircraft model.
        bEnable = data_AC(0) <> 0
        rbHasLODs.Enabled = bEnable

        ' Pose and option controls need a built static model and a non-empty name; each option
        ' further needs its own bEnable_ or bHas_ flag from the aircraft scan.
        bEnable = data_Static(0) <> 0 And tbName_Static.Text <> ""
        lblAnimations.Enabled = bEnable
        gbAnimations.Enabled = bEnable
        lblOptions_Pose.Enabled = bEnable
        lblOptions_Other.Enabled = bEnable


        chkKillShadow.Enabled = bEnable
        chkNightTextures.Enabled = bEnable
        ' Crash code and decal use the bHas_ flags directly since they have no left/right parts
        ' that must agree.
        chkKeepCrash.Enabled = bEnable And bHas_CrashCode
        chkGearUp.Enabled = bEnable And bEnable_Gear
        chkEngineOn.Enabled = bEnable And bEnable_Engines
        chkDecal.Enabled = bEnable And bHas_Decal
        chkFrontDoors.Enabled = bEnable And bEnable_FrontDoors
        chkRearDoors.Enabled = bEnable And bEnable_RearDoors
        ' The "deploy" label is enabled when at least one of the deployable options it groups is
        ' available.
        lblDeploy.Enabled = bEnable And (bEnable_Spoilers Or bEnable_Reversers Or bEnable_TailHook Or bEnable_CowlFlaps)
        chkSpoilers.Enabled = bEnable And bEnable_Spoilers
        chkReversers.Enabled = bEnable And bEnable_Reversers
        chkWingsFolded.Enabled = bEnable And bEnable_WingFold
        chkTailHook.Enabled = bEnable And bEnable_TailHook
        chkNoseDropped.Enabled = bEnable And bEnable_DropNose
        chkCowlFlaps.Enabled = bEnable And bEnable_CowlFlaps
        chkPilot.Enabled = bEnable And bEnable_Pilot
        lblFlaps_LE.Enabled = bEnable And bEnable_Flaps_LE
        tbFlaps_LE.Enabled = bEnable And bEnable_Flaps_LE
        lblFlaps_TE.Enabled = bEnable And bEnable_Flaps_TE
        tbFlaps_TE.Enabled = bEnable And bEnable_Flaps_TE

        lblStaticModel.Enabled = bEnable
        ' The name field is locked while a static model opened from disk is loaded
        ' (sPath_Static_Open not empty); choosing an aircraft title clears that path.
        lblName_Static.Enabled = bEnable And sPath_Static_Open = ""
        tbName_Static.Enabled = bEnable And sPath_Static_Open = ""
        lblVersion.Enabled = bEnable And tbName_Static.Text.Trim() <> ""
        tbVersion.Enabled = bEnable And tbName_Static.Text.Trim() <> ""
        lblTextureFolder.Enabled = bEnable
        ' The label is centred again on the form using its width after the new text is set.
        lblTextureFolder.Text = "This model uses (will use) texture folder """ & GetLastPathElement(GetTexturePath()) & """"
        lblTextureFolder.Location = New Point((Me.Width - lblTextureFolder.Width) \ 2, lblTextureFolder.Location.Y)
        chkDedicatedTextures.Enabled = bEnable


        ' The full name, version included, must be shorter than 64 minus nTextureName_Len
        ' characters. Example: with nTextureName_Len at 10, a 53-character name passes and a
        ' 54-character name does not.
        btnSave_mdl.Enabled = (data_Static(0) <> 0 And sName_Static_Base <> "") And (sName_Static.Length < 64 - nTextureName_Len)         'Saves text file with textures used, too
        ' bEnableSaveScenery is set only by a successful model save or reopen and cleared by name
        ' or version edits, so scenery save follows a model save.
        btnSave_bgl.Enabled = bEnableSaveScenery And btnSave_mdl.Enabled


        ' Library building is disabled only while a built model has changes that are not yet
        ' saved.
        btnMakeLibrary.Enabled = Not (bEnable And bSomethingChanged)


    End Sub

    ''' <summary>
    ''' Must run after GetCapabilities has set the bHas_ flags for data_AC and after InitParamBlk,
    ''' since both the feature flags and the parameter values are read here. For each feature, the
    ''' parts that are present must share the first part's value for the pose option to be offered;
    ''' parts whose GetParameterIndex is negative are left out. The checkboxes are then set from the
    ''' current parameter values.
    ''' </summary>
    Friend Sub InitPoseOptions()
        Dim nValue As Integer

        'Gear
        If bHas_Gear Then                       'If has gear and any part of the assembly is NOT retractable, controller must be disabled
            nValue = GetParameterValue_Obj_Int("l_gear")              'Force an error if not present, since required

            ' Example: l_gear and r_gear both 3, c_gear absent, aux_gear 5 gives False, so the
            ' gear option stays disabled.
            bEnable_Gear = GetParameterValue_Obj_Int("r_gear") = nValue AndAlso _
                           (GetParameterIndex("c_gear") < 0 OrElse GetParameterValue_Obj_Int("c_gear") = nValue) AndAlso _
                           (GetParameterIndex("aux_gear") < 0 OrElse GetParameterValue_Obj_Int("aux_gear") = nValue)
        Else
            bEnable_Gear = False
        End If

        'Engines
        If bHas_Engine Then
            nValue = GetParameterValue_Obj_Int("engine0")              'Not sure this is required?

            bEnable_Engines = (GetParameterIndex("engine1") < 0 OrElse GetParameterValue_Obj_Int("engine1") = nValue) AndAlso _
                              (GetParameterIndex("engine2") < 0 OrElse GetParameterValue_Obj_Int("engine2") = nValue) AndAlso _
                              (GetParameterIndex("engine3") < 0 OrElse GetParameterValue_Obj_Int("engine3") = nValue)
        Else
            bEnable_Engines = False
        End If

        'Front Doors
        If bHas_FrontDoors Then
            ' Without a Door_Passenger parameter the option is offered without further checks;
            ' otherwise f_canopy, if present, must match it.
            If GetParameterIndex("Door_Passenger") >= 0 Then
                nValue = GetParameterValue_Obj_Int("Door_Passenger")

                bEnable_FrontDoors = GetParameterIndex("f_canopy") < 0 OrElse GetParameterValue_Obj_Int("f_canopy") = nValue
            Else
                bEnable_FrontDoors = True
            End If
        Else
            bEnable_FrontDoors = False
        End If

        'Cargo Doors
        If bHas_RearDoors Then
            ' Same rule as the front doors, using Door_Cargo and r_canopy.
            If GetParameterIndex("Door_Cargo") >= 0 Then
                nValue = GetParameterValue_Obj_Int("Door_Cargo")

                bEnable_RearDoors = GetParameterIndex("r_canopy") < 0 OrElse GetParameterValue_Obj_Int("r_canopy") = nValue
            Else
                bEnable_RearDoors = True
            End If
        Else
            bEnable_RearDoors = False
        End If

        'Spoilers
        If bHas_Spoilers Then
            ' Left and right spoilers must share one controlling value.
            bEnable_Spoilers = GetParameterValue_Obj_Int("l_spoiler") = GetParameterValue_Obj_Int("r_spoiler")
        Else
            bEnable_Spoilers = False
        End If

        'Reversers
        If bHas_Reversers Then
            ' A single thrust_rev parameter is enough; otherwise the left and right reversers must
            ' match.
            bEnable_Reversers = (GetParameterIndex("thrust_rev") >= 0) OrElse _
                                GetParameterValue_Obj_Int("l_thrust_rev") = GetParameterValue_Obj_Int("r_thrust_rev")
        Else
            bEnable_Reversers = False
        End If

        'Wings
        If bHas_WingFold Then
            bEnable_WingFold = GetParameterValue_Obj_Int("l_wingfold") = GetParameterValue_Obj_Int("r_wingfold")
        Else
            bEnable_WingFold = False
        End If

        'Cowl Flaps
        If bHas_CowlFlaps Then
            nValue = GetParameterValue_Obj_Int("cowl_flaps0")              'Not sure this is required?

            bEnable_CowlFlaps = (GetParameterIndex("cowl_flaps1") < 0 OrElse GetParameterValue_Obj_Int("cowl_flaps1") = nValue) AndAlso _
                                (GetParameterIndex("cowl_flaps2") < 0 OrElse GetParameterValue_Obj_Int("cowl_flaps2") = nValue) AndAlso _
                                (GetParameterIndex("cowl_flaps3") < 0 OrElse GetParameterValue_Obj_Int("cowl_flaps3") = nValue)

        Else
            bEnable_CowlFlaps = False
        End If

        ' Tail hook and drop nose have a single part each, so having the animation is enough.
        bEnable_TailHook = bHas_TailHook
        bEnable_DropNose = bHas_DropNose


        'Flaps
        If bHas_Flaps_LE Then
            bEnable_Flaps_LE = GetParameterValue_Obj_Int("l_pct_lead_edge_flap") = GetParameterValue_Obj_Int("r_pct_lead_edge_flap")
        Else
            bEnable_Flaps_LE = False
        End If

        If bHas_Flaps_TE Then
            If GetParameterIndex("l_pct_trail_edge_flap") >= 0 Then
                'SAMM 1.1.4 could have r_pct_trail_edge_flap and r_flap_key <> l_pct_trail_edge_flap
                bEnable_Flaps_TE = GetParameterValue_Obj_Int("l_pct_trail_edge_flap") = GetParameterValue_Obj_Int("r_pct_trail_edge_flap")
            Else
                ' Without the percentage parameters, the left and right flap keys must match.
                bEnable_Flaps_TE = GetParameterValue_Obj_Int("l_flap_key") = GetParameterValue_Obj_Int("r_flap_key")
            End If
        Else
            bEnable_Flaps_TE = False
        End If


        'Pilot
        bEnable_Pilot = bHas_Pilot


        'Initialize the animation options.
        'Gear is "down" if all are at zero
        chkGearUp.Checked = bEnable_Gear AndAlso _
                            (ParameterValueSet("l_gear") = 0 And ParameterValueSet("r_gear") = 0 And _
                             ParameterValueSet("c_gear") <= 0 And ParameterValueSet("aux_gear") <= 0)
        ' Engines count as running when engine0 is positive and each of the other three engine
        ' values is non-zero.
        chkEngineOn.Checked = bEnable_Engines AndAlso _
                              (ParameterValueSet("engine0") > 0 And _
                               ParameterValueSet("engine1") <> 0 And ParameterValueSet("engine2") <> 0 And ParameterValueSet("engine3") <> 0)
        chkFrontDoors.Checked = bEnable_FrontDoors AndAlso _
                                (ParameterValueSet("Door_Passenger") <> 0 And ParameterValueSet("f_canopy") <> 0)
        chkRearDoors.Checked = bEnable_RearDoors AndAlso _
                               (ParameterValueSet("Door_Cargo") <> 0 And ParameterValueSet("r_canopy") <> 0)
        chkSpoilers.Checked = bEnable_Spoilers AndAlso _
                              (ParameterValueSet("l_spoiler") > 0 And ParameterValueSet("r_spoiler") > 0)
        ' This option reads the raw parameter values: it is checked when neither the left nor the
        ' right reverser value is 100.
        chkReversers.Checked = bEnable_Reversers AndAlso _
                               (GetParameterValue_Obj_Int("l_thrust_rev") <> 100 And GetParameterValue_Obj_Int("r_thrust_rev") <> 100)

        chkWingsFolded.Checked = bEnable_WingFold AndAlso _
                                 (ParameterValueSet("l_wingfold") > 0 And ParameterValueSet("r_wingfold") > 0)
        chkTailHook.Checked = bEnable_TailHook AndAlso _
                              ParameterValueSet("tailhook") > 0
        chkNoseDropped.Checked = bEnable_DropNose AndAlso _
                                 ParameterValueSet("concorde_nose") > 0
        chkCowlFlaps.Checked = bEnable_CowlFlaps AndAlso _
                               (ParameterValueSet("cowl_flaps0") > 0 And _
                                ParameterValueSet("cowl_flaps1") <> 0 And _
                                ParameterValueSet("cowl_flaps2") <> 0 And _
                                ParameterValueSet("cowl_flaps3") <> 0)

        ' The pilot is shown when bit 7 (value 128) of parts_visible is set; example:
        ' parts_visible = 130 has that bit, so the box is checked.
        chkPilot.Checked = bEnable_Pilot AndAlso _
                           (CType(GetParameterValue_Int(GetParameterIndex("parts_visible")), UInt16) And (1 << 7)) <> 0

        'Flaps are expressed as the front edge and rear edge
        Dim nPctFlaps As Single

        ' The left leading-edge percentage is shown only when the right one equals it; otherwise 0
        ' is shown.
        If bEnable_Flaps_LE Then
            nPctFlaps = GetParameterValue_Sng(GetParameterIndex("l_pct_lead_edge_flap"))
            tbFlaps_LE.Text = IIf(GetParameterValue_Sng(GetParameterIndex("r_pct_lead_edge_flap")) = nPctFlaps, nPctFlaps, 0)
        Else
            tbFlaps_LE.Text = ""
        End If
        ' The left trailing-edge percentage is shown only when the right percentage and both flap
        ' keys equal it; otherwise 0.
        If bEnable_Flaps_TE Then
            nPctFlaps = GetParameterValue_Sng(GetParameterIndex("l_pct_trail_edge_flap"))
            tbFlaps_TE.Text = IIf(GetParameterValue_Sng(GetParameterIndex("r_pct_trail_edge_flap")) = nPctFlaps AndAlso _
                                GetParameterValue_Sng(GetParameterIndex("l_flap_key")) = nPctFlaps AndAlso _
                                GetParameterValue_Sng(GetParameterIndex("r_flap_key")) = nPctFlaps, nPctFlaps, 0)
        Else
            tbFlaps_TE.Text = ""
        End If


    End Sub

    ''' <summary>
    ''' Opens or closes the listing window with the checkbox; the listing is filled only once a
    ''' static model name exists.
    ''' </summary>
    Private Sub chkListing_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles chkListings.Click


        If chkListings.Checked Then
            Listing.Open()
            If sName_Static <> "" Then
                Listing.UpdateForm()
            End If

        Else
            Listing.CloseForm()
        End If


    End Sub

    ''' <summary>
    ''' Drops any loaded aircraft and static model, reads the aircraft.cfg of the folder in
    ''' tbACFolder and fills the title list. Returns True only when at least one title is found; the
    ''' folder is then remembered for the current simulator choice. Ends with EnableControls so the
    ''' controls reflect the emptied models.
    ''' </summary>
    Private Function GetAircraftData() As Boolean
        Dim sTitles As New List(Of String)
        Dim nIndex As Integer
        Dim sSelected As String = ""


        GetAircraftData = False             'Not set up

        data_AC(0) = 0
        data_Static(0) = 0

        Listing.CloseShowWindow("*")           '2020-05-22

        tbName_Static.Text = ""


        bEnableSaveScenery = False

        ' An empty folder box leaves everything cleared and returns False.
        If tbACFolder.Text <> "" Then
            GetAircraftCfgByPath(tbACFolder.Text, listAircraftCfg)
            sTitles.Clear()
            If listAircraftCfg.Count > 0 Then
                GetAITitles(listAircraftCfg, sTitles)
                nCount_Variations = sTitles.Count
                If nCount_Variations > 0 Then
                    sPath_Folder_AC = tbACFolder.Text

                    'Populate the combo box
                    cbAircraft.Items.Clear()
                    ' Several titles: the combo box is filled in sorted order and, when nothing is
                    ' selected, shows the red placeholder until the user picks one.
                    If nCount_Variations > 1 Then
                        For nIndex = 0 To sTitles.Count - 1
                            sTitles.Sort(New AsciiCompare)
                            cbAircraft.Items.Add(sTitles(nIndex))
                            If sTitles(nIndex).Equals(sSelected, StringComparison.InvariantCultureIgnoreCase) Then
                                cbAircraft.SelectedIndex = nIndex
                            End If
                        Next

                        'Set up to select aircraft
                        If cbAircraft.SelectedIndex = -1 Then
                            cbAircraft.ForeColor = Color.Red
                            cbAircraft.Text = MESSAGE_SELECT
                        End If

                    Else                                        ' Do not display the combo box if only one aircraft title
                        ' One title: selecting it raises SelectedIndexChanged, which loads the
                        ' model straight away.
                        cbAircraft.Items.Add(sTitles(0))
                        cbAircraft.SelectedIndex = 0
                        tbAircraft.Text = sTitles(0)

                    End If

                    If rbFS9.Checked Then
                        sLastACFolder_FS9 = sPath_Folder_AC
                    ElseIf rbFSX.Checked Then
                        sLastACFolder_FSX = sPath_Folder_AC
                    Else
                        sLastACFolder_Other = sPath_Folder_AC
                    End If

                    GetAircraftData = True      'Now set up
                End If
            Else
                ' Shown when no aircraft.cfg lines were found; a cfg with no titles returns False
                ' without a message.
                MsgBox("The selected folder does not contain any AI aircraft.", MsgBoxStyle.Critical)
            End If
        End If


        EnableControls()

    End Function

    ''' <summary>
    ''' Also handles the simulator radio buttons, so changing simulator clears the current aircraft
    ''' and opens the folder tree again. The tree starts at the last folder used for that simulator,
    ''' or at the first top folder GetAircraftTopFolders returns.
    ''' </summary>
    Private Sub GetAircraftFolder_Click(ByVal sender As Object,
                                        ByVal e As System.EventArgs) Handles btnSelect_AC.Click,
                                                                             rbFS9.Click, rbFSX.Click, rbOther.Click
        Dim sFolder As String = ""
        Dim listShow As New List(Of String)

        'Clear out old aircraft loaded; get new
        tbACFolder.Text = ""
        cbAircraft.Items.Clear()
        cbAircraft.Text = ""
        tbAircraft.Text = ""


        If rbOther.Checked Then
            sFolder = sLastACFolder_Other
        ElseIf rbFS9.Checked Then
            sFolder = sLastACFolder_FS9
        Else
            sFolder = sLastACFolder_FSX
        End If
        If sFolder = "" Then
            If GetAircraftTopFolders(rbFSX.Checked, listShow) Then
                sFolder = listShow(0)
            Else
                MsgBox("Unable to locate aircraft folders")
            End If
        End If

        ' Initialize runs before the options are set, and the picker is driven entirely by these
        ' shared fields; IsAircraftFolder decides which folders count as aircraft folders.
        TreeView.Initialize()
        TreeView.bTree_Path = True
        TreeView.sTitle = "Select Aircraft Folder"
        TreeView.sInstructions = "Click on a folder to expand; double-click an aircraft to select"
        TreeView.bExitOnDblClick = True
        TreeView.sOpenAtPath = sFolder
        TreeView.bFolders = True
        TreeView.pQualify_Dir = AddressOf IsAircraftFolder
        TreeView.ShowTree()

        ' A cancelled tree leaves listSelected empty, so the fields cleared above stay empty and
        ' nothing is loaded.
        If TreeView.listSelected.Count > 0 Then
            tbACFolder.Text = TreeView.listSelected(0)

            GetAircraftData()
        End If

    End Sub

    ''' <summary>
    ''' Every time focus leaves the folder box the folder is read again and both models are cleared.
    ''' </summary>
    Private Sub tbACFolder_LostFocus(ByVal sender As Object,
                                     ByVal e As System.EventArgs) Handles tbACFolder.LostFocus

        GetAircraftData()
    End Sub


    ''' <summary>
    ''' The text turns black while the list is open or the mouse is over the title box; the closing
    ''' handler turns it red again if nothing was chosen.
    ''' </summary>
    Private Sub cbAircraft_DropDown(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles cbAircraft.DropDown,
                                                                         tbAircraft.MouseEnter
        cbAircraft.ForeColor = Color.Black

    End Sub


    Private Sub cbAircraft_DropDownClosed(ByVal sender As System.Object,
                                          ByVal e As System.EventArgs) Handles cbAircraft.DropDownClosed,
                                                                               tbAircraft.MouseLeave
        If cbAircraft.Items.Count > 0 And cbAircraft.SelectedIndex = -1 Then
            cbAircraft.ForeColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Accepts only data starting with "RIFF" whose type at byte 8 is "MDL8" or "MDL9", ignoring
    ''' case. bModel_FS8 is set from the type before the check, so it changes even when the header
    ''' is rejected.
    ''' </summary>
    Private Function CheckMdlHeader(ByRef data() As Byte) As Boolean
        Dim sType As String = GetStringFromBytes(data, 8, 4)

        bModel_FS8 = sType.Equals("MDL8", StringComparison.OrdinalIgnoreCase)

        If (Not GetStringFromBytes(data, 0, 4).Equals("RIFF", StringComparison.OrdinalIgnoreCase)) OrElse
           (Not (bModel_FS8 Or sType.Equals("MDL9", StringComparison.OrdinalIgnoreCase))) Then

            MsgBox("Not a FS8 or FS9 .mdl file.", MsgBoxStyle.Critical)
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Loads the chosen title in order: texture folder, model file, header check, ISFT chunk,
    ''' aircraft.cfg values, parameter block, capability scan, pose options, file-safe name, then
    ''' the static model build. A failed step shows one message and leaves the names empty and the
    ''' models cleared, so the save buttons stay disabled.
    ''' </summary>
    Private Sub cbAircraft_SelectedIndexChanged(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) Handles cbAircraft.SelectedIndexChanged
        Dim sTitle As String
        Dim sSourcePath As String
        Dim nLoc_AC As Integer
        Dim sMsg_ErrStep As String = ""
        Dim bFocusName As Boolean
        Dim chInvalid() As Char
        Dim nIndex As Integer


        listMissingTextures.Clear()
        nSaveCount = 0

        bFocusName = False

        'Initialize the model aircraft images
        data_AC(0) = 0
        data_Static(0) = 0          '2020-05-22 MAke SURE there is no open static model

        If cbAircraft.SelectedIndex >= 0 Then                 'Proceed only if an aircraft has been selected


            sTitle = cbAircraft.Items(cbAircraft.SelectedIndex).ToString()              'Not trimmed
            sTitle = sTitle.Trim()                  'Apparently adding a title with a leading or trailing space does work (but not double spaces). Trim.

            ' Names are cleared first so a failure part-way leaves no stale title.
            Common.sTitle = ""
            sTitle_Static = ""
            sName_Static = ""
            sName_Static_Base = ""
            sNNumber_Old = ""
            sPath_Textures_Source = ""

            ' 1) Pick up indicated aircraft texture folder
            sSourcePath = GetTextureFilePath(sPath_Folder_AC, sTitle)
            If FolderExists(sSourcePath, False) Then
                sPath_Textures_Aircraft = sSourcePath
                sPath_Textures_Source = sSourcePath

                ' 2) Pick up indicated the associated model file
                sSourcePath = GetModelFilePath(tbACFolder.Text, sTitle)
                If FileExists(sSourcePath, False) Then
                    ' The header is checked only once the file has been read; a failed read or
                    ' header leaves data_AC marked empty.
                    If GetMdlFile(sSourcePath, data_AC, False) > 0 AndAlso CheckMdlHeader(data_AC) Then
                        sName_Mdl_AC = GetLastPathElement(sSourcePath)

                        ' The ISFT chunk holds a 32-bit length at offset 4 and the text at offset
                        ' 8; its text is kept only if it contains the STR_CONVERTED_WITH_SAMM
                        ' marker.
                        nLoc_AC = FindSectionInRIFF(data_AC, 0, "ISFT")
                        If nLoc_AC <> -1 Then
                            sISFT = GetStringFromBytes(data_AC, nLoc_AC + 8, BitConverter.ToInt32(data_AC, nLoc_AC + 4))        '2020-06-21
                            If sISFT.IndexOf(STR_CONVERTED_WITH_SAMM) < 0 Then
                                sISFT = ""
                            End If
                        Else
                            sISFT = ""
                        End If

                        'Aircraft Model Geometry
                        nStatic_cg_Height_M = Val(GetAircraftCfgItem(listAircraftCfg, "[contact_points]", "static_cg_height")) / 3.28
                        nStatic_Pitch = Val(GetAircraftCfgItem(listAircraftCfg, "[contact_points]", "static_pitch"))


                        'Get the data from the aircraft.cfg
                        sNNumber_Old = GetAIDataItem(listAircraftCfg, sTitle, "atc_id")

                        ' GetCapabilities has to run before InitPoseOptions, which reads the bHas_
                        ' flags it sets.
                        InitParamBlk(True)

                        ' Make pitch and/or ground check hot buttons active if parameters gen_model and pitch_down and/or crash_check
                        GetCapabilities(data_AC)
                        InitPoseOptions()
                        rbHasLODs.Checked = bHas_LODs

                        chkKillShadow.Checked = False
                        chkKeepCrash.Checked = False
                        chkDecal.Checked = False

                        GetDefaultAnimations()                          'This just gets the list; it does not update the ParamBlk etc.
                        rbAnimations_Auto.Checked = True

                        aAddress_Old = New Integer() {}                         ' Clear the jump table
                        aAddress_New = New Integer() {}
                        bMsg_BadOpcode = False                                  ' Reset the first-bad-opcode trap
                        listBadOpcodes.Clear()

                        'Remove quotes; use "_" for "/" and "^" for other invalid file characters.
                        chInvalid = Path.GetInvalidFileNameChars().Union("""<>|:*?\").ToArray()              '2020-05-01
                        sName_Static = sTitle
                        nIndex = 0
                        Do While nIndex < sName_Static.Length
                            If chInvalid.Contains(sName_Static(nIndex)) Then
                                If sName_Static(nIndex) = """" Then
                                    sName_Static = sName_Static.Replace("""", "")
                                ElseIf sName_Static(nIndex) = "/" Then
                                    sName_Static = sName_Static.Replace("/", "_")
                                Else
                                    sName_Static = sName_Static.Replace(CStr(sName_Static(nIndex)), "^")
                                End If
                            End If
                            nIndex += 1
                        Loop

                        sName_Static_Base = sName_Static                                                                                    'Same until versioning
                        sName_Static_Base_Init = ""


                        ' The shared title is set only when the static model builds.
                        If MakeStaticModel() Then                '2020-05-25 Must be true for title to be valid
                            Common.sTitle = sName_Static
                            sTitle_Static = Common.sTitle & SUFFIX_STATIC

                            ' Same length limit as EnableControls; the name field gets focus after
                            ' the message so the user can shorten it.
                            If sName_Static.Length >= 64 - nTextureName_Len Then
                                bFocusName = True
                                sMsg_ErrStep = "The aircraft title is too long to be used as a static model name. Please enter a shorter name in the STATIC MODEL Name field."
                            End If
                        End If
                        ' Makes the next EnableControls refresh the listing window.
                        bListing = True
                    Else
                        data_AC(0) = 0
                    End If
                Else
                    sMsg_ErrStep = "Aircraft model folder not found"
                End If
            Else
                sMsg_ErrStep = "Texture folder not found"
            End If

            'Show any error messages
            If sMsg_ErrStep <> "" Then
                MsgBox(sMsg_ErrStep, MsgBoxStyle.Critical)
            End If
        End If

        ' Clearing the opened-file path unlocks the name field in EnableControls.
        sPath_Static_Open = ""
        tbPath_Static_Open.Text = ""

        ' Changing the text raises tbName_Static_TextChanged, which rebuilds sName_Static and
        ' clears bEnableSaveScenery.
        tbName_Static.Text = sName_Static_Base

        tbVersion.Text = ""

        Listing.ClearForm()
        Listing.UpdateForm()

        EnableControls()

        If bFocusName Then                                            'Name too long; let the user shorten it
            tbName_Static.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Reopens a static model saved earlier: the file must have a valid header, an ISFT chunk with
    ''' the marker, the aircraft model saved beside it as "ACFile;&lt;name&gt;", a "BGL" section and
    ''' an existing texture folder. The saved parameter block then sets the options, the animation
    ''' mode is worked out from the saved animation list, and the model is rebuilt. The file dialog
    ''' opens only when the button is the sender; any other sender reloads the path already in
    ''' tbPath_Static_Open.
    ''' </summary>
    Private Sub btnSelect_Static_Open_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles btnSelect_Static_Open.Click
        Dim sISFT As String
        Dim nPos As Integer
        Dim nBar As Integer
        Dim nLoc_Static As Integer
        Dim listSaved As New List(Of String)
        Dim sSaved As String
        Dim nIndex As Integer


        If sender Is btnSelect_Static_Open Then
            GetFileToOpen(Me.tbPath_Static_Open, sPath_Static_Open, _
                          TEMPLATE_MDL & "|All files (*.*)|*.*", False, _
                          "Open Static Model")
        End If

        'Initialize the model aircraft images
        listMissingTextures.Clear()
        nSaveCount = 0
        data_AC(0) = 0
        data_Static(0) = 0                          'Will avoid prompt. Below reinitializes vars.

        'Separate out elements from title...

        sNNumber_Old = ""
        sName_Static_Base = ""
        sName_Static = ""

        sName_Mdl_AC = ""
        Common.sTitle = ""

        If GetMdlFile(tbPath_Static_Open.Text, data_Static, False) > 0 AndAlso CheckMdlHeader(data_Static) Then              'Has to be a valid FS9 model
            sPath_Static_Open = tbPath_Static_Open.Text             'Good to be read in

            nPos = FindSectionInRIFF(data_Static, 0, "ISFT")       'Look for AC identified in the .mdl

            If nPos <> -1 Then

                'Test for and parse out the AC file name and title
                sISFT = GetStringFromBytes(data_Static, nPos + 8, BitConverter.ToInt32(data_Static, nPos + 4))       '2020-06-23
                ' The text after the marker is "<aircraft mdl>|<title>", optionally followed by
                ' "|<texture folder>". Example: "plane.mdl|My Plane" gives sName_Mdl_AC
                ' "plane.mdl" and the title "My Plane".
                nPos = sISFT.IndexOf(STR_CONVERTED_WITH_SAMM)
                If nPos >= 0 Then
                    sISFT = sISFT.Substring(nPos + STR_CONVERTED_WITH_SAMM.Length).Trim()

                    nBar = sISFT.IndexOf("|")
                    ' A bar in position 0 (empty model name) leaves both names empty.
                    If nBar > 0 Then
                        sName_Mdl_AC = sISFT.Substring(0, nBar)                         'These should never be 0 given smart conversion
                        ' The added space keeps Substring in range when the bar is the last
                        ' character.
                        Common.sTitle = (sISFT & " ").Substring(nBar + 1).Trim()
                    End If

                    'Backwards compatibility: 0.1.3 and prior included architecture name in texture folder name 
                    nBar = Common.sTitle.IndexOf("|")
                    ' A third field names the texture folder under "texture" next to the opened
                    ' file, and the title is cut back to its first field.
                    If nBar > 0 Then
                        sPath_Textures_Source = GetFolder(sPath_Static_Open) & "\texture\" & (Common.sTitle & " ").Substring(nBar + 1).Trim()
                        sPath_Textures_Aircraft = ""                            '2020-05-27
                        Common.sTitle = Common.sTitle.Substring(0, nBar)
                    End If
                End If
            End If

            ' nPos is -1 here when the ISFT chunk or the marker is missing, and both cases end in
            ' the not-converted message.
            If nPos >= 0 Then
                ' The aircraft model is read from beside the static file, where SaveModelFile
                ' writes it as "ACFile;<name>".
                If GetMdlFile(GetFolder(tbPath_Static_Open.Text) & "\ACFile;" & sName_Mdl_AC, data_AC, False) > 0 Then   'This will be an error if no supporting ACFile in the same folder

                    'Test for and parse out the model file name and texture folder
                    nLoc_Static = FindSectionInRIFF(data_Static, 0, "BGL")            'Look for fingerprints of a SAMM-generated .mdl. "BGL " is a codeblock

                    If nLoc_Static > 0 Then                 'ISFT (with proper name and texture folder retrieved from data_Static) already verified
                        sPath_Static_Open = tbPath_Static_Open.Text             'Good to be read in

                        sName_Static = GetLastPathElement(sPath_Static_Open)
                        ' The extension is dropped, then the base name is the part before ";".
                        ' Example: "My Plane;2.mdl" gives sName_Static "My Plane;2" and base "My
                        ' Plane".
                        sName_Static = sName_Static.Substring(0, (sName_Static & ".").IndexOf("."))         '2020-05-30 to support other files
                        sName_Static_Base = sName_Static.Substring(0, (sName_Static & ";").IndexOf(";")).Trim() '2019-05-22 allows for backspaces

                        sName_Static_Base_Init = sName_Static_Base

                        If FolderExists(sPath_Textures_Source, False) Then
                            sTitle_Static = sName_Static & SUFFIX_STATIC
                            bListing = True

                            'Get parameters and options (and scale) associated with the model being opened
                            InitParamBlk(True)

                            'Get the opcodes used in the AC file
                            GetCapabilities(data_AC)
                            rbHasLODs.Checked = bHas_LODs


                            'Load the saved parameters
                            RestoreParamBlk(data_Static, nLoc_Static + 8 + BitConverter.ToInt32(data_Static, nLoc_Static + 10))

                            ' The restored block replaces the cfg-derived height, pitch and scale
                            ' with the saved ones.
                            nStatic_cg_Height_M = GetParameterValue_Sng(OFFSET_PARAM_STATIC_CG_HEIGHT)
                            nStatic_Pitch = GetParameterValue_Sng(OFFSET_PARAM_STATIC_PITCH)
                            nScale = GetParameterValue_Int(OFFSET_PARAM_SCALE)


                            'Set animations to default -- just to get the list; the old animations will be used
                            GetDefaultAnimations()
                            'Save the original animation, restore the new default
                            For Each sSaved In listAnimations_Selected
                                listSaved.Add(sSaved)
                            Next

                            GetCapabilities(data_Static)                        'This will just get the new list of animations
                            ' The saved model has as many animations as the aircraft, so "All" is
                            ' selected.
                            If listAnimations_Selected.Count = listAnimations_All.Count Then
                                rbAnimations_All.Checked = True
                            Else

                                ' nIndex stays 0 (Custom) unless the backward loop compares every
                                ' element and ends at -1. Example: defaults [a, b] and saved [a,
                                ' b] end at -1, giving Auto; saved [a, c] exits at 1, giving
                                ' Custom; different counts skip the loop and give Custom.
                                nIndex = 0                                      'default to Custom

                                'Cannot be auto if animation list differs from the saved file.
                                If listSaved.Count = listAnimations_Selected.Count Then

                                    For nIndex = listSaved.Count - 1 To 0 Step -1
                                        If nIndex >= listAnimations_Selected.Count Then
                                            Exit For
                                        ElseIf Not listSaved(nIndex).Equals(listAnimations_Selected(nIndex)) Then
                                            Exit For
                                        End If
                                    Next
                                End If

                                If nIndex < 0 Then
                                    rbAnimations_Auto.Checked = True
                                Else
                                    rbAnimations_Custom.Checked = True
                                End If

                            End If


                            'Reinitialize the checkboxes
                            InitPoseOptions()

                            ' The shadow and crash options follow whether the saved model has SHAD
                            ' and CRAS sections; the decal option follows whether the user decal
                            ' file is in the texture folder.
                            chkKillShadow.Checked = FindSectionInRIFF(data_Static, 0, "SHAD") > 0
                            chkKeepCrash.Checked = FindSectionInRIFF(data_Static, 0, "CRAS") > 0
                            chkDecal.Checked = FileExists(sPath_Textures_Source & "\" & DECAL_USER, False)


                            If MakeStaticModel() Then                   'Set new animations

                                ' A successful reopen counts as a saved model, so scenery save is
                                ' allowed without saving again.
                                bEnableSaveScenery = True
                                bListing = True
                                ' Warns when the file name does not start with the name of the
                                ' folder it sits in.
                                If Not sName_Static.StartsWith(GetLastPathElement(GetFolder(sPath_Static_Open)), StringComparison.InvariantCultureIgnoreCase) Then        '2020-06-05 Notify and do not allow re-save if location of mdl does not match model name
                                    MsgBox("This file does not appear to belong in this folder. It decompiles error-free, so you may continue to us it.  But, you " &
                                           "should ensure it uses the textures for """ & sName_Static_Base & """. You must change the static model Name to re-save to this folder.")
                                End If
                            End If
                        Else
                            MsgBox("Associated textures not found.", MsgBoxStyle.Critical)
                            sPath_Textures_Source = ""
                        End If

                    Else
                        MsgBox("Static model file is invalid.", MsgBoxStyle.Critical)
                    End If
                Else
                    MsgBox("Original aircraft model file not found", MsgBoxStyle.Critical)
                End If
            Else
                MsgBox("This file does not appear to have been converted with SAMM.", MsgBoxStyle.Critical)
            End If

        Else

            ' A file that fails to read or has a bad header clears the open path; sName_Static is
            ' empty, so the shared title is cleared below.
            sPath_Static_Open = ""

        End If

        'Initialize the AC control so that it can be selected
        If sName_Static <> "" Then
            cbAircraft.Items.Clear()
            cbAircraft.Text = ""
            tbACFolder.Text = ""
        Else
            Common.sTitle = ""
        End If

        ' The version is the text after ";" in sName_Static; the padding keeps Substring in range.
        ' Example: "Plane;2" gives "2" and "Plane" gives "".
        tbVersion.Text = (sName_Static & "  ").Substring((sName_Static & "; ").IndexOf(";") + 1).Trim()
        ' Both assignments can raise TextChanged, which rebuilds sName_Static from base and
        ' version.
        tbName_Static.Text = sName_Static_Base.Trim()

        Listing.ClearForm()
        Listing.UpdateForm()

        EnableControls()

    End Sub

    ''' <summary>
    ''' Handles option checkboxes and the flap boxes losing focus: the parameter block is updated
    ''' for the control that raised the event, then the model is rebuilt.
    ''' </summary>
    Private Sub chkOptions_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles chkGearUp.Click,
                                                                      chkEngineOn.Click,
                                                                      chkDecal.Click,
                                                                      chkFrontDoors.Click, chkRearDoors.Click,
                                                                      chkSpoilers.Click, chkReversers.Click,
                                                                      chkTailHook.Click,
                                                                      chkWingsFolded.Click, chkNoseDropped.Click,
                                                                      chkCowlFlaps.Click,
                                                                      chkKeepCrash.Click,
                                                                      tbFlaps_LE.LostFocus, tbFlaps_TE.LostFocus,
                                                                      chkNightTextures.Click,
                                                                      chkKillShadow.Click
        Call UpdateParamBlk(sender)
        Call ParameterChanged()
    End Sub

    ''' <summary>
    ''' Auto takes the default filter set, Custom opens the selection dialog, All copies every
    ''' animation found in the aircraft; the parameter block is updated and the model rebuilt either
    ''' way.
    ''' </summary>
    Private Sub rbAnimations_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles rbAnimations_All.Click,
                                                                        rbAnimations_Auto.Click,
                                                                        rbAnimations_Custom.Click
        Dim sName As String

        If sender Is rbAnimations_Auto Then
            GetDefaultAnimations()
        ElseIf sender Is rbAnimations_Custom Then
            Call SelectAnimations.Open()
        Else
            listAnimations_Selected.Clear()
            For Each sName In listAnimations_All
                listAnimations_Selected.Add(sName)
            Next
        End If
        UpdateParamBlk(sender)

        Call ParameterChanged()
    End Sub

    ''' <summary>
    ''' Marks unsaved changes, rebuilds the static model and refreshes the listing and controls;
    ''' called after any option edit.
    ''' </summary>
    Friend Sub ParameterChanged()
        bSomethingChanged = True

        MakeStaticModel()

        bListing = True

        EnableControls()
    End Sub

    ''' <summary>
    ''' Rebuilds the full name as base and version joined by ";". Example: base "Plane" and version
    ''' "2" give "Plane;2". Any edit disables scenery save until the next model save.
    ''' </summary>
    Private Sub tbName_Static_TextChanged(ByVal sender As System.Object,
                                          ByVal e As System.EventArgs) Handles tbName_Static.TextChanged,
                                                                               tbVersion.TextChanged

        If sender Is tbName_Static Then
            sName_Static_Base = tbName_Static.Text.Trim()
        End If

        'Version
        If tbVersion.Text.Trim() <> "" Then
            sName_Static = sName_Static_Base & ";" & tbVersion.Text.Trim()
        Else
            sName_Static = sName_Static_Base
        End If

        'Disable Scenery Save until a Model save is successful
        bEnableSaveScenery = False

        EnableControls()
    End Sub

    Private Sub tbVersion_GotFocus(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles tbVersion.GotFocus
        'To compare to see if something changed
        sVersion_Prev = tbVersion.Text.Trim()
    End Sub

    Private Sub tbName_Static_GotFocus(ByVal sender As System.Object,
                                      ByVal e As System.EventArgs) Handles tbName_Static.GotFocus
        'To compare to see if something changed
        sName_Static_Prev = tbName_Static.Text.Trim()
    End Sub

    ''' <summary>
    ''' Runs only when the field's text differs from its value at GotFocus. It checks the reserved
    ''' version and semicolons and enforces the length limit, then asks before reusing a name whose
    ''' .mdl already exists under Models. Declining, or leaving the field empty, clears
    ''' sName_Static_Base, which disables model save.
    ''' </summary>
    Private Sub tbName_LostFocus(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles tbName_Static.LostFocus,
                                                                      tbVersion.LostFocus
        Dim ctlActive As TextBox
        Dim bChanged As Boolean
        Dim sError As String = ""

        If sender Is tbVersion Then
            ctlActive = tbVersion
            bChanged = Not tbVersion.Text.Equals(sVersion_Prev)
            If tbVersion.Text.Equals("all", StringComparison.InvariantCultureIgnoreCase) Then
                ' Queued rather than shown at once; EnableControls shows it non-modally.
                sMsg_Confirm = "Version ""All"" reserved for system use."
            End If
        ElseIf sender Is tbName_Static Then
            ctlActive = tbName_Static
            bChanged = Not tbName_Static.Text.Equals(sName_Static_Prev)

            If tbName_Static.Text.IndexOf(";") >= 0 Then            'Cannot find a better place since the must sync between name_static_base and title which messes things up
                sError = "Static model names may not include a semi-colon "";"""
            End If

        Else
            ctlActive = Nothing
        End If

        If ctlActive IsNot Nothing And bChanged Then
            If sError = "" AndAlso sName_Static.Length >= 64 - nTextureName_Len Then
                sError = "name"
                If (tbVersion.Text.Trim() <> "") Then
                    sError &= " and version together"
                End If
                sError = "The " & sError & " is (still) too long to use as a static model name.  You will not be able to save the .mdl until this is corrected."
            End If

            ' The base is taken from the full name again, the part before the first ";".
            sName_Static_Base = sName_Static.Substring(0, (sName_Static & ";").IndexOf(";"))            'May have changed

            ' This is the path SaveModelFile writes, Models\<base>\<name>.mdl.
            If ctlActive.Text.Trim() <> "" And _
               (Not FileExists(sPath_Folder_Models & "\" & sName_Static_Base & "\" & sName_Static & ".mdl", False) OrElse _
                MsgBox("There is already a static model using this name.  Please confirm you wish to update this folder?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then
                MakeStaticModel()                   'Refresh listing
            Else
                sName_Static_Base = ""
            End If

            If sError <> "" Then
                MsgBox(sError, MsgBoxStyle.Critical)
            End If

            ' Trimming can raise TextChanged again, which rebuilds the name from the trimmed text.
            tbVersion.Text = tbVersion.Text.Trim()

            tbName_Static.Text = tbName_Static.Text.Trim()

        End If

        EnableControls()
    End Sub

    Private Sub btnSave_mdl_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles btnSave_mdl.Click
        Call SaveModelFile()
    End Sub

    ''' <summary>
    ''' With changes since the last model save, asks first: Yes saves and goes on only if the save
    ''' succeeds, No goes on with the last saved model, Cancel stops. Without changes it goes
    ''' straight to the scenery dialog.
    ''' </summary>
    Private Sub btnScenery_Save_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles btnSave_bgl.Click
        Dim MsgBoxResponse As MsgBoxResult
        Dim bProceed As Boolean

        If sName_Static = "" Then
            Exit Sub
        End If

        'Is re-save required?
        If bSomethingChanged Then
            MsgBoxResponse = MsgBox("You have changed the options since the last .mdl save.  Compiled file reflects the last-saved option set. Save current option set?", MsgBoxStyle.YesNoCancel)
        Else
            MsgBoxResponse = MsgBoxResult.No
        End If

        bProceed = (MsgBoxResponse = MsgBoxResult.No) OrElse
                   (MsgBoxResponse = MsgBoxResult.Yes AndAlso SaveModelFile())
        If bProceed Then
            SaveScenery.Open(sName_Static)
        End If

        EnableControls()

    End Sub

    Private Sub btnMakeLibrary_Click(ByVal sender As Object,
                                    ByVal e As System.EventArgs) Handles btnMakeLibrary.Click

        Call MakeLibrary.Open()

        EnableControls()
    End Sub

    ''' <summary>
    ''' Writes the static .mdl, a copy of the aircraft model as "ACFile;&lt;name&gt;", and
    ''' TextureFilesUsed.txt into Models\&lt;base name&gt;, then moves textures to
    ''' GetTexturePath() and writes (Enable Decal) or removes the decal bitmap there. AndAlso
    ''' stops at the first failed write, so later files are not written. Returns False unless
    ''' every step got through.
    ''' </summary>
    Private Function SaveModelFile() As Boolean
        Dim sNNumber As String
        Dim sExt As String
        Dim sSourceFile As String
        Dim sTargetFile As String
        Dim sTargetTexture As String
        Dim sTextures_Target As String
        Dim sName_Static_Source As String
        Dim sDummy As String

        Dim sMsg As String

        SaveModelFile = False

        ' Needs a name and a built static model.
        If sName_Static = "" Or data_Static(0) = 0 Then
            Exit Function
        End If

        'Validate static model save is valid and permitted
        If sName_Static.Length >= 64 - nTextureName_Len Then
            MsgBox("The static model name/version is (still) too long.  The model cannot be saved")
            Exit Function
        End If

        ' Target, source and sNNumber retrieved are used when mdl and texture files are copied away from the aircraft's folder 
        sName_Static_Source = sPath_Folder_Models & "\" & sName_Static_Base

        ' Save also: .mdl file and associated aircraft model file in static_open folder
        sTargetFile = sName_Static_Source & "\" & sName_Static & ".mdl"
        ' The overwrite prompt is skipped when the target is the file that was opened or the last
        ' file saved this session.
        If Not sTargetFile.Equals(sPath_Static_Open, StringComparison.InvariantCultureIgnoreCase) Then
            If (Not sTargetFile.Equals(sPath_LastSavedMdl, StringComparison.InvariantCultureIgnoreCase)) AndAlso
               FileExists(sTargetFile, False) AndAlso
               MsgBox("There is already a static model using this name.  Continue? (A backup will be made)", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                GoTo Save_Failed
            End If
        End If

        ' If something did change there should be only one mdl saved using the source textures and if the current textures came from an earlier save (not the original mdl) the user should be warned of the possibility they are loosing work.
        If bSomethingChanged AndAlso nSaveCount = 1 AndAlso sPath_Static_Open = "" AndAlso
            MsgBox("This model will use the textures from the previous save. Continue?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
            GoTo Save_Failed
        End If


        'Save the .mdl for the static model and the associated aircraft file

        If MakeStaticModel() AndAlso
           SaveMdlFile(sTargetFile, data_Static, SectionSize(data_Static, 0), True) AndAlso
           SaveMdlFile(sPath_Folder_Models & "\" & sName_Static_Base & "\ACFile;" & sName_Mdl_AC, data_AC, SectionSize(data_AC, 0), False) AndAlso
           WriteTextFile_List(sPath_Folder_Models & "\" & sName_Static_Base & "\TextureFilesUsed.txt", listTextureFilesUsed) Then
            ' Reached only after the build and all three writes succeed.
            nSaveCount += 1

            ' If we got this far then the model was saved.

            If Not listMissingTextures.Count = 0 Then
                ' Missing textures are listed once, then cleared so the next save does not report
                ' them again.
                sMsg = "The following textures used by the model were not found:" & vbCrLf & vbCrLf
                For Each sDummy In listMissingTextures
                    sMsg &= "   " & sDummy & vbCrLf
                Next
                MsgBox(sMsg)
                listMissingTextures.Clear()
            End If

            'Texture Library. 
            sNNumber = ""
            sExt = ""
            sTextures_Target = GetTexturePath()

            ' When the texture target differs from the source, every top-level file is copied
            ' across, except a name ending in "_D" that already exists in the shared folder
            ' sPath_Folder_Textures_All. Example: "abc_D.bmp" found there is skipped.
            If Not (sTextures_Target.Equals(sPath_Textures_Source)) Then
                For Each sSourceFile In My.Computer.FileSystem.GetFiles(sPath_Textures_Source, FileIO.SearchOption.SearchTopLevelOnly)
                    sTargetTexture = Nothing
                    ParseFilePath(sSourceFile, sTargetTexture, sNNumber, sExt)
                    If sPath_Folder_Textures_All <> "" Then
                        sTargetTexture = sPath_Folder_Textures_All & "\" & sNNumber & "." & sExt
                        If FileExists(sTargetTexture, False) Then
                            If sNNumber.EndsWith("_D", StringComparison.OrdinalIgnoreCase) Then
                                Continue For                        'Do not overwrite the decal file
                            End If
                        End If
                    End If
                    CopyFile(sSourceFile, sTextures_Target & "\" & sNNumber & "." & sExt, False)
                Next
                ' Later saves read from the new texture folder.
                sPath_Textures_Source = sTextures_Target
            Else
                ' When source and target are the same folder, local files that already exist in
                ' the shared folder are deleted, so one copy remains there.
                If sPath_Folder_Textures_All <> "" Then
                    For Each sSourceFile In My.Computer.FileSystem.GetFiles(sPath_Textures_Source, FileIO.SearchOption.SearchTopLevelOnly)
                        sDummy = GetLastPathElement(sSourceFile)
                        sTargetTexture = sPath_Folder_Textures_All & "\" & sDummy
                        If FileExists(sTargetTexture, False) Then
                            DeleteFile(sSourceFile)
                        End If
                    Next
                End If
            End If
            ' Writes or removes the user decal according to the checkbox.
            MakeDecal(sTextures_Target & "\" & DECAL_USER, chkDecal.Checked)

            'Making the .mdl was successful.  Save has been committed.
            sPath_LastSavedMdl = sTargetFile
            ' After a successful save: changes are cleared, scenery save is enabled and the
            ' listing is refreshed.
            bSomethingChanged = False
            bEnableSaveScenery = True
            bListing = True

            If Not btnSave_bgl.Focused Then              'Mdl saved by another control (but not scenery save)
                sMsg_Confirm = "Static model, associated texture folder and XML placement file saved."
                EnableControls()
            End If
            sPath_Textures_Source = sTextures_Target                                'Useful, but sets the texture source folder to where a recent SAVE was made

            sName_Static_Base_Init = sName_Static_Base          'Make ReadMe flag so that it is updated

            SaveModelFile = True
            Exit Function

        End If


' Reached by the GoTo jumps and when a build or write fails; the function returns False.
Save_Failed:
        EnableControls()

    End Function

    ''' <summary>
    ''' Fills listAnimations_Selected with the animations found in the aircraft whose names match
    ''' one of the filters, ignoring case. "*" at the start means "ends with", "*" at the end means
    ''' "starts with", and "?" at either end lets one character there differ. Example: "l_gear"
    ''' matches "?_gear" because "_gear" equals "_gear", while "aux_gear" does not ("ux_gear"),
    ''' which is why "aux_gear" has its own filter.
    ''' </summary>
    Friend Sub GetDefaultAnimations()
        Dim nIndex As Integer
        Dim nStart, nEnd As Integer
        Dim bMatch As Boolean
        Dim sValue As String
        Dim sPattern As String


        Dim aFilters As String() = {"?_gear", "aux_gear", "c_wheel", _
                                    "?_thrust_rev", "trust_reverser?", _
                                    "?_spoiler", "tailhook", _
                                    "?_wingfold", "concorde_nose", _
                                    "cowl_flaps?", _
                                    "?_canopy", "Door_*", "engine?", _
                                    "?_flap_key", "?_pct_lead_edge_flap?", "?_pct_trail_edge_flap?", _
                                    "lever_collective", "lever_pedals_l_r", "lever_throttle?"}

        listAnimations_Selected.Clear()

        For Each sValue In listAnimations_All                                   'Animations in the AC model
            'Check to see if the filter matches
            For nIndex = 0 To aFilters.Count - 1
                sPattern = aFilters(nIndex)

                If sPattern.StartsWith("*") Then
                    bMatch = sValue.EndsWith(sPattern.Substring(1), StringComparison.OrdinalIgnoreCase)
                ElseIf sPattern.EndsWith("*") Then
                    bMatch = sValue.StartsWith(sPattern.Substring(0, sPattern.Length - 1), StringComparison.OrdinalIgnoreCase)
                Else
                    nStart = If(sPattern.StartsWith("?"), 1, 0)
                    nEnd = If(sPattern.EndsWith("?"), 1, 0)
                    ' Both names lose the same one-character ends, so a "?" pattern matches only
                    ' names of its own length.
                    bMatch = sValue.Substring(nStart, sValue.Length - nStart - nEnd).Equals(sPattern.Substring(nStart, sPattern.Length - nStart - nEnd), StringComparison.OrdinalIgnoreCase)
                End If
                If bMatch Then
                    Exit For
                End If
            Next

            If bMatch Then
                listAnimations_Selected.Add(sValue)
            End If
        Next

        ' Sorted so it can be compared element by element with a saved list when a static model is
        ' reopened.
        listAnimations_Selected.Sort()

    End Sub

    ''' <summary>
    ''' Walks the code in the "BGL " section the way it would run: conditional targets go on a work
    ''' list, calls push their return address, and bCovered stops any offset being read twice, so
    ''' loops end. Given data_AC it resets and sets the bHas_ flags, the animation count and
    ''' listAnimations_All; given any other array it fills listAnimations_Selected with the
    ''' animation names found.
    ''' </summary>
    Private Sub GetCapabilities(ByRef data() As Byte)
        Dim bCovered() As Boolean
        Dim iOffset, iEntry, nNextLoc, nEnd_BGL As Integer
        Dim myStack As New List(Of Integer)
        Dim myReturnStack As New List(Of Integer)
        Dim nOpCode As UInt16
        Dim nLoc As Integer
        Dim sName As String

        'Define all potential animations (see GetDefaultAnimations for the ones used in SAMM)

        If data Is data_AC Then
            listAnimations_All.Clear()

            nAnimations = 0
            bHas_CrashCode = False
            bHas_FrontDoors = False
            bHas_RearDoors = False
            bHas_Spoilers = False
            bHas_Reversers = False

            bHas_Flaps_LE = False
            bHas_Flaps_TE = False

            bHas_WingFold = False
            bHas_TailHook = False
            bHas_DropNose = False
            bHas_CowlFlaps = False
            bHas_Pilot = False
            bHas_LODs = False
            bHas_Gear = False
            bHas_Engine = False
            bHas_Decal = False
        Else
            listAnimations_Selected.Clear()
        End If


        iOffset = FindSectionInRIFF(data, 0, "BGL ")                'Start of static parameters (or data in ac.mdl)

        If iOffset <> -1 Then
            nEnd_BGL = SectionEnd(data, iOffset)

            'Initialize the array of where the code has already looped thru
            ReDim bCovered(nEnd_BGL)

            ' Code starts 8 bytes into the section, after its header.
            myStack.Add(iOffset + 8)
            While myStack.Count > 0
                ' Work items are taken from the front, in the order they were added.
                iOffset = myStack(0)
                myStack.RemoveAt(0)


                'Find a loop start -- an if statement
                Do While iOffset < nEnd_BGL
                    If bCovered(iOffset) Then
                        Exit Do
                    End If
                    bCovered(iOffset) = True


                    nOpCode = BitConverter.ToUInt16(data, iOffset)
                    ' By default the next opcode follows this one; the cases below replace
                    ' nNextLoc for jumps, calls and returns.
                    nNextLoc = iOffset + OpCodeSize(nOpCode, data, iOffset)

                    Select Case nOpCode
                        Case OPCODE_BGL_RETURN
                            ' A RETURN resumes at the most recent return address saved by a
                            ' call (last in, first out). With none saved, the path ends by
                            ' jumping to the section end.
                            If myReturnStack.Count > 0 Then
                                nNextLoc = myReturnStack(myReturnStack.Count - 1)
                                myReturnStack.RemoveAt(myReturnStack.Count - 1)
                            Else
                                nNextLoc = nEnd_BGL
                            End If

                        Case OPCODE_BGL_IFMSK
                            sName = GetParameterName(data, iOffset + 4, -1)
                            ' In the aircraft, gen_model and crash_check blocks are stepped over
                            ' and their code is not scanned.
                            If data Is data_AC And (sName.Equals("gen_model") Or sName.Equals("crash_check")) Then
                                nNextLoc = JumpTo(data, iOffset, nNextLoc)           'No code considered
                            Else
                                ' The conditional target is queued and the scan goes on with the
                                ' code that follows. The 16-bit displacement at offset 2 counts
                                ' from the opcode; example: an opcode at 100 with displacement 40
                                ' queues 140.
                                myStack.Add(iOffset + BitConverter.ToInt16(data, iOffset + 2))      'Add what follows by
                            End If

                        Case OPCODE_BGL_IFSIZEV
                            bHas_LODs = True

                            myStack.Add(iOffset + BitConverter.ToInt16(data, iOffset + 2))      'Add what follows by

                        Case OPCODE_BGL_IFIN1, OPCODE_BGL_IFIN2
                            myStack.Add(iOffset + BitConverter.ToInt16(data, iOffset + 2))      'Add what follows by
                            ' Only IFIN1 tests on a parameter whose name starts with "engine" mark
                            ' the aircraft as having engines.
                            If data Is data_AC AndAlso nOpCode = OPCODE_BGL_IFIN1 AndAlso GetParameterName(data, iOffset + 4, -1).StartsWith("engine", StringComparison.OrdinalIgnoreCase) Then
                                bHas_Engine = True
                            End If

                        Case OPCODE_BGL_IFINF1
                            ' Same as IFMSK, but this displacement is 32-bit.
                            myStack.Add(iOffset + BitConverter.ToInt32(data, iOffset + 2))      'Add what follows by

                        Case OPCODE_BGL_JUMP
                            ' Jumps count from the start of the opcode; the 32-bit form reads a
                            ' wider displacement.
                            nNextLoc = iOffset + BitConverter.ToInt16(data, iOffset + 2)

                        Case OPCODE_BGL_JUMP32
                            nNextLoc = iOffset + BitConverter.ToInt32(data, iOffset + 2)

                        Case OPCODE_BGL_CALL, OPCODE_BGL_POINT_VICALL, OPCODE_BGL_VINSTANCE
                            ' The return address is followed when the RETURN is met.
                            myReturnStack.Add(nNextLoc)
                            nNextLoc = iOffset + BitConverter.ToInt16(data, iOffset + 2)

                        Case OPCODE_BGL_CALL32
                            myReturnStack.Add(nNextLoc)
                            nNextLoc = iOffset + BitConverter.ToInt32(data, iOffset + 2)

                        Case OPCODE_BGL_ANIMATE
                            ' Feature flags are set only when the 32-bit field at offset 2 is -1;
                            ' each name sets at most one flag, the first test in the chain that
                            ' matches.
                            sName = GetParameterName(data, iOffset + 6, BitConverter.ToInt32(data, iOffset + 2))

                            If data Is data_AC Then
                                nAnimations += 1

                                nLoc = BitConverter.ToInt32(data, iOffset + 2)
                                If nLoc = -1 Then
                                    If sName.EndsWith("_gear", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_Gear = True
                                    ElseIf sName.ToLower().Contains("_spoiler") Then         '2020-07-19
                                        bHas_Spoilers = True
                                    ElseIf sName.StartsWith("thrust_rev", StringComparison.OrdinalIgnoreCase) Or
                                           sName.Equals("l_thrust_rev", StringComparison.OrdinalIgnoreCase) Or
                                           sName.Equals("r_thrust_rev", StringComparison.OrdinalIgnoreCase) Then          '2020-07-19 "trust_reverser?"
                                        bHas_Reversers = True
                                    ElseIf sName.Equals("Door_Passenger", StringComparison.OrdinalIgnoreCase) Or
                                           sName.Equals("f_canopy", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_FrontDoors = True
                                    ElseIf sName.Equals("Door_Cargo", StringComparison.OrdinalIgnoreCase) Or
                                           sName.Equals("r_canopy", StringComparison.OrdinalIgnoreCase) Then            '2020-07-19 "?_canopy",
                                        bHas_RearDoors = True
                                    ElseIf sName.ToLower().Contains("_wingfold") Then
                                        bHas_WingFold = True
                                    ElseIf sName.Equals("tailhook", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_TailHook = True
                                    ElseIf sName.Equals("concorde_nose", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_DropNose = True
                                    ElseIf sName.StartsWith("cowl_flaps", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_CowlFlaps = True
                                    ElseIf sName.StartsWith("Pilot", StringComparison.OrdinalIgnoreCase) Then
                                        bHas_Pilot = True
                                    ElseIf sName.ToLower().Contains("_pct_lead_edge_flap") Then
                                        bHas_Flaps_LE = True
                                    ElseIf sName.ToLower().Contains("_pct_trail_edge_flap") Or sName.Contains("_flap_key") Then
                                        bHas_Flaps_TE = True
                                    End If
                                End If
                                ' Each name is listed once however many times it is animated.
                                If Not (listAnimations_All.Contains(sName)) Then
                                    listAnimations_All.Add(sName)
                                End If
                            Else
                                If Not listAnimations_Selected.Contains(sName) Then
                                    listAnimations_Selected.Add(sName)
                                End If
                            End If

                            'Icons within this code block (displayed as an icon animation)
                        Case OPCODE_BGL_TEXTURE_LIST
                            If data Is data_AC Then         'AC only. No Icons in a static model
                                ' Entries are SIZE_TEXTURE bytes apart starting 8 bytes in, each
                                ' with a 64-byte name at offset 16; the scan stops at the first
                                ' decal name.
                                For iEntry = iOffset + 8 To nNextLoc - 1 Step SIZE_TEXTURE
                                    sName = GetStringFromBytes(data, iEntry + 16, 64)
                                    If sName.Equals(DECAL_NNUMBER, StringComparison.OrdinalIgnoreCase) Then               '(can be an array)
                                        bHas_Decal = True
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                    iOffset = nNextLoc
                Loop
            End While

            If data Is data_AC Then
                ' Crash code is found by a separate opcode search and not by the walk above.
                bHas_CrashCode = FindOpCode(OPCODE_BGL_CRASH_START, data, 1) > 0
                listAnimations_All.Sort()

            Else
                listAnimations_Selected.Sort()
            End If
        End If

    End Sub

End Class
