' Finds the simulator's own config file and the aircraft folders it lists, then reads, queries and
' edits aircraft.cfg or sim.cfg files held in memory as lists of lines. A cfg file is loaded once
' into a List(Of String) by GetAircraftCfgByPath or GetAircraftCfgByTitle, and that same list is
' then passed by reference to the lookup and save helpers, which locate a section header line and
' scan forward to the next "[" line. Reads never touch the disk again; edits change only the list
' until SaveAircraftCfg writes it back to the same folder.
Imports System.IO

Module AircraftCfg
    Public Function GetCfgFilePath(ByVal sVer As String) As String
        Dim Ptr, iAppData As Integer
        Dim sPath_AppData As String = ""

        ' Tries the roaming, common and local application data paths in that order and returns the
        ' first one under which the config file exists.
        For iAppData = 0 To 2
            Select Case iAppData
                Case 0
                    sPath_AppData = Application.UserAppDataPath.ToUpper
                Case 1
                    sPath_AppData = Application.CommonAppDataPath
                Case 2
                    sPath_AppData = Application.LocalUserAppDataPath.ToUpper
            End Select
            ' Cuts the path just after the matched folder name (9 characters for "\Roaming\" and
            ' "\AppData\", 18 for "\APPLICATION DATA\"), e.g.
            ' "C:\Users\U\AppData\Roaming\Co\App\1.0" becomes "C:\Users\U\AppData\Roaming\".
            Ptr = sPath_AppData.LastIndexOf("\Roaming\", StringComparison.InvariantCultureIgnoreCase)
            If Ptr >= 0 Then
                sPath_AppData = (sPath_AppData + " ").Substring(0, Ptr + 9).Trim
            Else
                Ptr = sPath_AppData.LastIndexOf("\AppData\", StringComparison.InvariantCultureIgnoreCase)
                If Ptr >= 0 Then
                    sPath_AppData = (sPath_AppData + " ").Substring(0, Ptr + 9).Trim
                Else
                    Ptr = sPath_AppData.LastIndexOf("\APPLICATION DATA\", StringComparison.InvariantCultureIgnoreCase)
                    If Ptr >= 0 Then sPath_AppData = (sPath_AppData + " ").Substring(0, Ptr + 18).Trim
                End If
            End If

            ' Ptr stays -1 when none of the three names matched, and a match at index 0 is also
            ' skipped, so only a trimmed path gets the "Microsoft\<sVer>\<sVer>.cfg" tail, e.g.
            ' "...\Roaming\Microsoft\FSX\FSX.cfg".
            If Ptr > 0 Then
                sPath_AppData = sPath_AppData & "Microsoft\" & sVer & "\" & sVer & ".cfg"
                If My.Computer.FileSystem.FileExists(sPath_AppData) Then Return sPath_AppData
            End If
        Next

        ' An empty string means no candidate location held the file.
        Return ""
    End Function

    'Returns:
    '  0 - not Aircraft Folder.
    '  1 - aircraft.cfg folder found.
    ' -1 - Inaccessible folder, or access denied for folder.
    Friend Function IsAircraftFolder(ByRef sDir As String) As Integer
        ' The result is 1 only when a cfg file is present and IsAircraft accepts it; CInt(True) is
        ' -1 in VB, which Math.Abs turns into 1.
        Dim sCfgFilePath As String = ""
        Dim listAircraftCfg As New List(Of String)

        Try
            'Check that it is not a system nor a hidden folder.
            If (My.Computer.FileSystem.GetFileInfo(sDir).Attributes And (FileAttributes.System Or FileAttributes.Hidden Or FileAttributes.Directory)) = FileAttributes.Directory Then
                ' The cfg test below is made on sDir itself, not on strDir, so it runs once at the
                ' first visible subfolder; a folder without any visible subfolder returns 0.
                For Each strDir As String In My.Computer.FileSystem.GetDirectories(sDir, FileIO.SearchOption.SearchTopLevelOnly, New String() {})
                    If (My.Computer.FileSystem.GetDirectoryInfo(strDir).Attributes And (FileAttributes.Hidden Or FileAttributes.System)) = 0 Then
                        sCfgFilePath = GetCfgFileName(sDir)
                        If sCfgFilePath <> "" Then
                            GetAircraftCfgByPath(sDir, listAircraftCfg)
                            Return Math.Abs(CInt(IsAircraft(listAircraftCfg)))
                        End If
                    End If
                Next
                ' A hidden or system folder skips this block and gets the default return value 0;
                ' only UnauthorizedAccessException maps to -1, and other exceptions reach the
                ' caller.
                Return 0
            End If
        Catch ex As UnauthorizedAccessException
            Return -1
        End Try
    End Function
    'Searches and collates files in the top level.
    Friend Function GetAircraftTopFolders(ByVal bFSX As Boolean, ByRef listACTopFolders As List(Of String)) As Boolean
        Dim listTopFolders As New List(Of String)

        ' The caller's list is emptied first, so the Boolean result reflects only folders found by
        ' this call.
        listACTopFolders.Clear()

        If bFSX Then
            If Utilities.ReadTextFile_List(GetCfgFilePath("FSX"), listTopFolders) Then
                Dim Ptr1, Ptr2 As Integer
                Dim sLine As String

                For Ptr1 = 0 To listTopFolders.Count - 1
                    ' Only the first [MAIN] section is read; the inner loop ends at the next
                    ' section header and Exit For then stops the outer loop.
                    If listTopFolders(Ptr1).StartsWith("[MAIN]", StringComparison.InvariantCultureIgnoreCase) Then
                        For Ptr2 = Ptr1 + 1 To listTopFolders.Count - 1
                            sLine = listTopFolders(Ptr2)
                            If sLine.StartsWith("[") Then Exit For
                            If sLine.ToUpper.StartsWith("SIMOBJECTPATHS.", StringComparison.InvariantCultureIgnoreCase) Then
                                ' Appending "= " means a line with no "=" yields " ", which trims
                                ' to "" and is not added; e.g.
                                ' "SimObjectPaths.0=SimObjects\Airplanes // stock" becomes
                                ' "SimObjects\Airplanes", prefixed with sPath_FSX.
                                sLine = sLine.Substring((sLine & "= ").IndexOf("=") + 1)
                                sLine = sLine.Substring(0, (sLine & vbCrLf).IndexOf(vbCrLf))
                                sLine = sLine.Substring(0, (sLine & "//").IndexOf("//")).Trim
                                If sLine <> "" Then listACTopFolders.Add(sPath_FSX & "\" & sLine)
                            End If
                        Next
                        Exit For
                    End If
                Next

            End If
        Else
            ' For the non-FSX case only one fixed folder is returned, without checking that it
            ' exists.
            listACTopFolders.Add(sPath_FS9 & "\Aircraft")
        End If

        Return listACTopFolders.Count > 0
    End Function
    'Searches and collates files in the level below top level.
    Friend Function GetAircraftFolders(ByRef sTopFolder As String, ByRef listFolders As List(Of String), ByVal bScan As Boolean) As Boolean
        Try
            If bScan Then
                ' With bScan the whole tree is walked recursively; otherwise only the immediate
                ' subfolders are listed, with no cfg check.
                ExpandDir(sTopFolder, listFolders)
            Else
                For Each strItem As String In My.Computer.FileSystem.GetDirectories(sTopFolder, FileIO.SearchOption.SearchTopLevelOnly, New String() {})
                    If My.Computer.FileSystem.DirectoryExists(strItem) Then listFolders.Add(strItem)
                Next
            End If
            Return True
        Catch ex As System.Exception
            ' Any failure is reported to the user and gives False, and listFolders keeps whatever
            ' was added before the error.
            MsgBox("Unable to access aircraft folders." & vbNewLine & ex.Message)
            Return False
        End Try
    End Function
    Public Function GetCfgFileName(ByVal sPath As String) As String
        ' Aircraft.cfg wins when both files exist; the returned name is lower case and becomes the
        ' file that both reads and saves use.
        If My.Computer.FileSystem.FileExists(sPath & "\Aircraft.cfg") Then Return "aircraft.cfg"
        If My.Computer.FileSystem.FileExists(sPath & "\Sim.cfg") Then Return "sim.cfg"
        Return ""
    End Function
    Private Sub ExpandDir(ByVal sDir As String, ByRef list As List(Of String))
        If sDir = "" Then Exit Sub
        Try
            'Check if it's an Aircraft Folder.
            If IsAircraftFolder(sDir) >= 0 Then
                'Check if it's a Top Level Folder.
                If IsAircraftFolder(sDir) = 0 Then
                    For Each strItem As String In My.Computer.FileSystem.GetDirectories(sDir, FileIO.SearchOption.SearchTopLevelOnly, New String() {})
                        ExpandDir(strItem, list)
                    Next
                Else
                    list.Add(sDir)
                End If
            End If
        Catch ex As System.Exception
            ' An error inside one folder is reported and ends only that branch; the caller's loop
            ' carries on with the sibling folders.
            MsgBox("Unable to access aircraft folders." & vbNewLine & ex.Message)
        End Try
    End Sub
    Friend Function GetAircraftCfgByPath(ByVal sPath_ACFolder As String, ByRef listAircraftCfg As List(Of String)) As Boolean
        ' Cleared first so a folder whose file cannot be read does not leave lines from a
        ' previously loaded folder.
        listAircraftCfg.Clear()
        Return Utilities.ReadTextFile_List(sPath_ACFolder & "\" & GetCfgFileName(sPath_ACFolder), listAircraftCfg)
    End Function
    Friend Function GetAircraftCfgByTitle(ByRef listAircraftCfg As List(Of String), ByVal sTitle As String, ByVal bFSX As Boolean) As String
        Dim listFolders As New List(Of String)
        Dim listTopFolders As New List(Of String)

        ' Only the immediate subfolders of each top folder are searched, and the first folder
        ' whose cfg has a [fltsim.*] section with an exactly equal title wins.
        If sTitle.Trim <> "" AndAlso GetAircraftTopFolders(bFSX, listTopFolders) Then
            If listTopFolders.Count > 0 Then
                ProgressBar.NewProgressBar_1(1, "", "GetAircraftCfgByTitle")
                For Each sTopFolder As String In listTopFolders
                    If My.Computer.FileSystem.DirectoryExists(sTopFolder) Then
                        listFolders.Clear()
                        GetAircraftFolders(sTopFolder, listFolders, False)
                        ProgressBar.UpdateProgressBars_1(listFolders.Count, -1, "Scanning Aircraft in """ & sTopFolder & """.")
                        For Each sFolder As String In listFolders
                            If GetAircraftCfgByPath(sFolder, listAircraftCfg) AndAlso FindAIData(listAircraftCfg, sTitle) <> -1 Then
                                ' The progress bar is closed on both the early return and the
                                ' normal exit path.
                                ProgressBar.CloseProgressBar_1()
                                Return sFolder
                            End If
                        Next
                    End If
                Next
                ProgressBar.CloseProgressBar_1()
            Else
                MsgBox("Unable to access aircraft folders.")
            End If
        End If

        ' On failure the list is emptied, so callers never keep a cfg from the last folder
        ' scanned.
        listAircraftCfg.Clear()
        Return ""
    End Function
    Private Function FindAircraftCfgSection(ByRef listAircraftCfg As List(Of String), ByVal sSection As String) As Integer
        Dim Ptr As Integer

        For Ptr = 0 To listAircraftCfg.Count - 1
            ' Matching is by case-insensitive prefix, so "[general]" also matches a header line
            ' with text after it.
            If listAircraftCfg(Ptr).StartsWith(sSection, StringComparison.InvariantCultureIgnoreCase) Then Exit For
        Next
        ' When no line matched, the loop leaves Ptr equal to Count, which is turned into -1.
        If Ptr > listAircraftCfg.Count - 1 Then Ptr = -1

        Return Ptr
    End Function
    Private Function FindAIData(ByRef listAircraftCfg As List(Of String), ByVal sTitle As String) As Integer
        Dim Ptr As Integer

        For Ptr = 0 To listAircraftCfg.Count - 1
            ' The title comparison is case-sensitive and includes any quotes in the value, so
            ' sTitle must match the raw text after "=".
            If listAircraftCfg(Ptr).StartsWith("[fltsim.", StringComparison.InvariantCultureIgnoreCase) AndAlso GetItem(listAircraftCfg, Ptr, "title") = sTitle Then Exit For
        Next
        If Ptr >= listAircraftCfg.Count Then Ptr = -1

        Return Ptr
    End Function
    ''' <summary>
    ''' Returns the item's line index when found; otherwise the negated index of the next section
    ''' header, or -Count when the section runs to the end of the list, which is the insertion point
    ''' for SaveItem; returns 0 for an empty item name or an out-of-range section index.
    ''' </summary>
    Private Function FindItem(ByRef listAircraftCfg As List(Of String), ByVal nSectionIndex As Integer, ByVal sItem As String) As Integer
        Dim Ptr As Integer = 0

        If sItem <> "" AndAlso (nSectionIndex >= 0 And nSectionIndex <= listAircraftCfg.Count - 1) Then
            For Ptr = nSectionIndex + 1 To listAircraftCfg.Count - 1
                ' After the name only whitespace may come before "=", so "title" matches "title =
                ' X" but not "title_x=Y".
                If listAircraftCfg(Ptr).StartsWith(sItem, StringComparison.InvariantCultureIgnoreCase) AndAlso listAircraftCfg(Ptr).Substring(sItem.Length).TrimStart(New Char() {}).StartsWith("=") Then Exit For
                If listAircraftCfg(Ptr).StartsWith("[") Then Exit For
            Next
            ' A found item is always past the header, so its index is at least 1 and 0 never means
            ' found; e.g. a header at 3 with the next header at 6 and no match gives -6.
            If Ptr >= listAircraftCfg.Count OrElse listAircraftCfg(Ptr).StartsWith("[") Then Ptr = -Ptr
        End If

        Return Ptr
    End Function
    Private Function GetItem(ByRef listAircraftCfg As List(Of String), ByVal nSectionIndex As Integer, ByVal sItem As String) As String
        If nSectionIndex >= 0 Then
            Dim Ptr As Integer
            Dim nIndex As Integer = FindItem(listAircraftCfg, nSectionIndex, sItem)
            ' Only a positive index is a real item line; zero and negative results both give "".
            If nIndex > 0 Then
                Dim sLine As String = listAircraftCfg(nIndex)
                Ptr = sLine.IndexOf("=")
                ' The added space keeps Substring valid when "=" is the last character;
                ' "title=Boeing 737 // stock" yields "Boeing 737".
                sLine = (sLine & " ").Substring(Ptr + 1)
                Ptr = sLine.IndexOf("//")
                If Ptr >= 0 Then sLine = sLine.Substring(0, Ptr)
                Return sLine.Trim
            End If
        End If
        Return ""
    End Function
    Friend Function GetAircraftCfgItem(ByRef listAircraftCfg As List(Of String), ByVal sSection As String, ByVal sItem As String) As String
        Return GetItem(listAircraftCfg, FindAircraftCfgSection(listAircraftCfg, sSection), sItem)
    End Function
    Friend Function GetAIDataItem(ByRef listAircraftCfg As List(Of String), ByVal sTitle As String, ByVal sItem As String) As String
        Return GetItem(listAircraftCfg, FindAIData(listAircraftCfg, sTitle), sItem)
    End Function
    Friend Function GetAITitles(ByRef listAircraftCfg As List(Of String), ByRef listAircraft As List(Of String)) As Boolean
        listAircraft.Clear()

        Dim Ptr As Integer
        Dim sTitle As String
        For Ptr = 0 To listAircraftCfg.Count - 1
            If listAircraftCfg(Ptr).StartsWith("[fltsim.", StringComparison.InvariantCultureIgnoreCase) Then
                sTitle = GetItem(listAircraftCfg, Ptr, "title")
                ' Surrounding quotes are stripped here, so the listed titles can differ from the
                ' raw values that FindAIData compares against.
                If sTitle.StartsWith("""") And sTitle.EndsWith("""") Then sTitle = sTitle.Substring(1, sTitle.Length - 2)
                If sTitle <> "" Then listAircraft.Add(sTitle)
            End If
        Next

        Return listAircraft.Count > 0
    End Function
    Friend Function IsAircraft(ByRef listAircraftCfg As List(Of String)) As Boolean
        Dim sCategory As String = GetAircraftCfgItem(listAircraftCfg, "[general]", "category").ToLower
        ' A missing category counts as an aircraft, as do airplane and helicopter in any case.
        Return sCategory = "" Or sCategory = "airplane" Or sCategory = "helicopter"
    End Function
    Friend Function GetCruiseSpeed(ByRef listAircraftCfg As List(Of String)) As Integer
        ' Val reads the leading number and gives 0 for an empty or missing value; CInt then rounds
        ' it.
        Return CInt(Val(GetAircraftCfgItem(listAircraftCfg, "[reference speeds]", "cruise_speed")))
    End Function
    'Get the RegNo from sTitle gets the Aircraft.cfg path IF sVer is FSX.
    Friend Function GetRegNo(ByVal sTitle As String, ByVal sVer As String) As String
        Dim listAircraftCfg As New List(Of String)

        ' sVer is converted with CBool, so it must be text that CBool accepts; the value read is
        ' atc_id from the matching [fltsim.*] section.
        If GetAircraftCfgByTitle(listAircraftCfg, sTitle, CBool(sVer)) <> "" Then Return GetAIDataItem(listAircraftCfg, sTitle, "atc_id")
        Return ""
    End Function
    Friend Function GetModelFilePath(ByVal sPath_ACFolder As String, ByVal sTitle As String) As String
        Dim listAircraftCfg, listModelCfg As New List(Of String)
        Dim strSuffix, strLine, strModelFilePath, strPath_Model As String
        Dim Ptr As Integer
        Dim sModelFilePath As String = ""

        If GetAircraftCfgByPath(sPath_ACFolder, listAircraftCfg) Then

            'Get model declaration file: Model.cfg
            strSuffix = GetAIDataItem(listAircraftCfg, sTitle, "model")
            ' A model value such as "ai" selects the subfolder "model.ai"; with no value the plain
            ' "model" folder is used.
            If strSuffix <> "" Then strSuffix = "." & strSuffix
            strPath_Model = sPath_ACFolder & "\model" & strSuffix

            strModelFilePath = strPath_Model & "\Model.cfg"
            If Utilities.FileExists(strModelFilePath, False) Then
                If Utilities.ReadTextFile_List(strPath_Model & "\Model.cfg", listModelCfg) Then

                    For Ptr = 0 To listModelCfg.Count - 1
                        strLine = listModelCfg(Ptr)
                        If strLine.StartsWith("normal", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The first "normal =" line names the model file; if none is found Ptr
                            ' ends at Count and no path is built.
                            If strLine.Substring(6).TrimStart(New Char() {}).StartsWith("=") Then Exit For
                        End If
                    Next
                    If Ptr < listModelCfg.Count Then
                        strModelFilePath = strPath_Model & "\" & (strLine & " ").Substring(strLine.IndexOf("=") + 1).Trim
                        ' The .mdl extension is added when missing, e.g. "normal=b737" gives
                        ' "...\model.ai\b737.mdl", and the path is returned only if that file
                        ' exists.
                        If Not strModelFilePath.EndsWith(".mdl", StringComparison.OrdinalIgnoreCase) Then strModelFilePath = strModelFilePath & ".mdl"
                        If My.Computer.FileSystem.FileExists(strModelFilePath) Then sModelFilePath = strModelFilePath
                    End If
                End If
            End If
        End If
        Return sModelFilePath
    End Function
    'All other files will be ASSUMED to be in the same folder.
    Friend Function GetTextureFilePath(ByVal sPath_ACFolder As String, ByVal sTitle As String) As String
        Dim listAircraftCfg As New List(Of String)
        Dim strSuffix, sTexturePath As String

        If GetAircraftCfgByPath(sPath_ACFolder, listAircraftCfg) Then   'Get aircraft.cfg into memory.
            strSuffix = GetAIDataItem(listAircraftCfg, sTitle, "texture")
            If strSuffix <> "" Then strSuffix = "." & strSuffix
            ' The texture folder is picked the same way as the model folder, and the result keeps
            ' its trailing backslash.
            sTexturePath = sPath_ACFolder & "\texture" & strSuffix & "\"
            If Not My.Computer.FileSystem.DirectoryExists(sTexturePath) Then sTexturePath = ""
        Else
            sTexturePath = ""
        End If

        Return sTexturePath
    End Function
    Friend Function GetImageFilePath(ByVal sPath_Folder_AC As String, ByRef listAircraftCfg As List(Of String), ByVal sTitle As String) As String
        Dim strThumbnailPath, strSuffix As String
        Dim listModelCfg As New List(Of String)

        strThumbnailPath = ""

        ' Uses the caller's already loaded cfg list, which must come from the folder given in
        ' sPath_Folder_AC for the suffix to be meaningful.
        strSuffix = GetAIDataItem(listAircraftCfg, sTitle, "texture")
        If strSuffix <> "" Then strSuffix = "." & strSuffix
        strThumbnailPath = sPath_Folder_AC & "\texture" & strSuffix & "\Thumbnail.jpg"
        If Not My.Computer.FileSystem.FileExists(strThumbnailPath) Then strThumbnailPath = ""

        Return strThumbnailPath
    End Function
    Private Function SaveItem(ByRef listAircraftCfg As List(Of String), ByVal nSectionIndex As Integer, ByVal sItem As String, ByVal sData As String) As Boolean
        Dim Ptr As Integer
        Dim nIndex As Integer = FindItem(listAircraftCfg, nSectionIndex, sItem)

        ' Zero means no valid section or item name, so nothing is written and False is returned.
        If nIndex <> 0 Then
            sItem = sItem & " = " & sData
            If nIndex < 0 Then
                ' A missing item is inserted just before the next section header, or appended at
                ' the end, as "item = data".
                listAircraftCfg.Insert(-nIndex, sItem)
            Else
                Dim sLine As String = listAircraftCfg(nIndex)
                Ptr = sLine.IndexOf("//")
                ' An existing trailing "//" comment is kept, placed nine spaces after the new
                ' value.
                If Ptr >= 0 Then sItem = sItem & "         " & sLine.Substring(Ptr)
                listAircraftCfg(nIndex) = sItem
            End If
            Return True
        End If
        Return False
    End Function
    Friend Function SaveAircraftCfgItem(ByRef listAircraftCfg As List(Of String), ByVal sSection As String, ByVal sItem As String, ByVal sData As String) As Boolean
        ' A missing section gives -1, which FindItem turns into 0, so SaveItem returns False and
        ' no section is created.
        Return SaveItem(listAircraftCfg, FindAircraftCfgSection(listAircraftCfg, sSection), sItem, sData)
    End Function
    Friend Function SaveAIDataItem(ByRef listAircraftCfg As List(Of String), ByVal sTitle As String, ByVal sItem As String, ByVal sData As String, ByVal bWasThereBefore As Boolean) As Boolean
        Dim bSaved As Boolean = False

        If listAircraftCfg.Count > 0 Then
            ' VB's Not binds tighter than And, which binds tighter than Or: an empty or "0" value
            ' is written only when the item existed before; otherwise the write is skipped but
            ' still reported as True.
            If bWasThereBefore Or Not (sData = "") And Not (sData = "0") Then
                Dim nIndex As Integer = FindAIData(listAircraftCfg, sTitle)
                If nIndex >= 0 Then
                    bSaved = SaveItem(listAircraftCfg, nIndex, sItem, sData)
                Else
                    MsgBox("Title not found in current ""aircraft.cfg""/""sim.cfg"".")
                End If
            Else
                bSaved = True
            End If
        End If

        Return bSaved
    End Function
    Friend Function SaveAircraftCfg(ByVal sPath_ACFolder As String, ByRef listAircraftCfg As List(Of String)) As Boolean
        ' The file name is looked up again at save time, so the data goes to aircraft.cfg whenever
        ' that file exists, even if sim.cfg was read.
        Return Utilities.WriteTextFile_List(sPath_ACFolder & "\" & GetCfgFileName(sPath_ACFolder), listAircraftCfg)
    End Function
End Module
