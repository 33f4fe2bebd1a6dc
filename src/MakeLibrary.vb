''' <summary>
''' A modal form that builds an object library from model subfolders of the application's Models
''' folder. The user selects one or more subfolders and types a library name, and EnableControls
''' keeps Go disabled until both are given. SaveLibrary writes an XML file that gives every .mdl
''' file a new GUID-based name, compiles it to a BGL through Common.CompileBGL, and places the XML
''' in the library folder and the BGL in a scenery folder. It then writes a name list and a
''' texture-folder list and copies the textures. Leaving the name box asks before overwriting an
''' existing library and replays the click that the prompt swallowed.
''' </summary>
Public Class MakeLibrary

#Region "Interface"

    ''' <summary>
    ''' Shows the form modally and disposes it once the dialog closes, so callers need no reference
    ''' to the instance.
    ''' </summary>
    Public Shared Sub Open()
        Dim cFrm As New MakeLibrary
        Call cFrm.ShowDialog()
        Call cFrm.Dispose()
        cFrm = Nothing
    End Sub

#End Region

#Region "Modify Form level"

    ''' <summary>
    ''' Fills the list with the last path element of each top-level subfolder of the startup Models
    ''' folder, then sets Go's initial state, which is disabled because nothing is selected yet.
    ''' </summary>
    Private Sub MakeLibrary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sPath As String

        Text = APP_ABBREVIATION & " - Make Object Library"

        ' Assemble list of base folders and load them into the listbox control
        For Each sPath In My.Computer.FileSystem.GetDirectories(Application.StartupPath & "\Models", FileIO.SearchOption.SearchTopLevelOnly)
            lbBaseFolders.Items.Add(Utilities.GetLastPathElement(sPath))
        Next

        EnableControls()
    End Sub

#Region "enable and disable controls"

    Private Sub EnableControls()
        ' Go is enabled only when at least one folder is selected and the name is non-empty, for
        ' example two folders and "Town" gives True, while two folders and "" gives False.
        btnGo.Enabled = lbBaseFolders.SelectedIndices.Count > 0 _
                    And tbLibraryName.Text <> ""
    End Sub

    ''' <summary>
    ''' Runs after every name edit and selection change, so Go's state always tracks both inputs.
    ''' </summary>
    Private Sub ForEnableControls(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tbLibraryName.TextChanged, lbBaseFolders.SelectedIndexChanged

        EnableControls()
    End Sub

#End Region

    Private Sub tbLibraryName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLibraryName.LostFocus
        ' Focus is read before MsgBox runs, because the dialog takes focus and the control the
        ' user was moving to could no longer be told afterwards.
        Dim bIsFocused_btnGo As Boolean = btnGo.Focused
        Dim bIsFocused_sceneryChkBox As Boolean = chkSaveAsScenery.Focused
        Dim bIsFocus_singleLevelChkbox As Boolean = chkSingleLevel.Focused
        Dim bPrompt As Boolean = tbLibraryName.Text <> "" _
           AndAlso Utilities.FolderExists(Application.StartupPath & "\Libraries\" & tbLibraryName.Text, False)

        ' The overwrite prompt only appears for a non-empty name whose library folder already
        ' exists. Cancel returns focus to the name box so the user can pick another name. OK lets
        ' the click that the prompt took (on Go or a check box) take effect here; with no prompt
        ' that click goes through by itself.
        If bPrompt _
           AndAlso MsgBox("Library """ & tbLibraryName.Text & """ already exists.  Overwrite it?", _
                          MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then

            tbLibraryName.Focus()

        ElseIf bPrompt AndAlso bIsFocused_btnGo Then
            ' The prompt swallowed the Go click, so after OK the save is started here.
            Call SaveLibrary()
        ElseIf bPrompt AndAlso bIsFocus_singleLevelChkbox Then
            ' Toggles the check box by hand because the click that triggered the prompt did not
            ' reach it.
            chkSingleLevel.Checked = Not chkSingleLevel.Checked
        ElseIf bPrompt AndAlso bIsFocused_sceneryChkBox Then
            chkSaveAsScenery.Checked = Not chkSaveAsScenery.Checked
        End If

        EnableControls()
    End Sub

#Region "save library routine"

    Private Sub SaveLibrary() Handles btnGo.Click
        Dim sXML As String
        Dim sName, sTextureFolder As String
        Dim sGuid As System.Guid
        Dim lXMLNames As New List(Of String)
        Dim lFolders As New List(Of String)
        Dim sLibraryName As String = tbLibraryName.Text
        Dim sLibraryFolder As String = Application.StartupPath & "\Libraries\" & sLibraryName
        Dim sSceneryFolder As String = ""
        Dim bAbort As Boolean = False
        Dim bDuplicateTextures As Boolean
        Dim iStatus As Integer
        Dim sXmlName, sXmlFileName As String

        ' Make sure any existing library folder is removed so we don't have extra files cluttering things
        If Utilities.FolderExists(sLibraryFolder, False) Then
            Try
                ' The whole old library folder is removed, so files from a previous build cannot
                ' remain beside the new ones. On failure bAbort skips all the work and the form
                ' just closes.
                My.Computer.FileSystem.DeleteDirectory(sLibraryFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch exp As Exception
                MsgBox("Unable to delete """ & sLibraryFolder & """." & vbNewLine _
                        & vbNewLine _
                        & exp.Message, _
                       MsgBoxStyle.Critical)
                bAbort = True
            End Try
        End If
        If Not bAbort Then
            ' Create the library folder
            Call Utilities.CreateFolder(sLibraryFolder)

            If chkSaveAsScenery.Checked Then
                ' Starts browsing at the last chosen scenery folder and stores a non-empty choice
                ' for the next run. An empty result (no choice) falls through to the library
                ' folder below.
                sSceneryFolder = Common.sPath_Library_Save
                sSceneryFolder = Utilities.BrowseFolders(sSceneryFolder, "Please select scenery folder")
                If sSceneryFolder <> "" Then
                    Common.sPath_Library_Save = sSceneryFolder
                End If
            End If
            If sSceneryFolder = "" Then
                sSceneryFolder = sLibraryFolder
            End If
            ' Ensures the path ends in "\scenery", for example "D:\Lib" becomes "D:\Lib\scenery",
            ' while "D:\Lib\Scenery" is kept as it is.
            If Not sSceneryFolder.EndsWith("\scenery", StringComparison.InvariantCultureIgnoreCase) Then
                sSceneryFolder = sSceneryFolder & "\scenery"
            End If

            ' setup the xml heading element
            sXML = "<FSData version=""9.0""" & vbNewLine _
                 & "  xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'" & vbNewLine _
                 & "  xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">" & vbNewLine & vbNewLine


            ' For each specified folder
            For Each iIndex As Integer In lbBaseFolders.SelectedIndices
                '   for each .mdl file in the folder
                For Each sFileName As String In My.Computer.FileSystem.GetFiles(Common.sPath_Folder_Models & "\" & lbBaseFolders.Items(iIndex).ToString)

                    ' Only .mdl files become entries, and names starting with "ACFile;" are
                    ' skipped.
                    If sFileName.EndsWith(".mdl", StringComparison.InvariantCultureIgnoreCase) Then
                        '       Add an xml line for the modeldata
                        '           generate unique file identifier name
                        sName = Utilities.GetLastPathElement(sFileName)

                        ' omit any AC derived names
                        If Not sName.StartsWith("ACFile;", StringComparison.InvariantCultureIgnoreCase) Then
                            ' A fresh GUID per model means every rebuild assigns new names even to
                            ' unchanged models.
                            sGuid = System.Guid.NewGuid
                            sXmlName = Utilities.GuidToFS9Format(sGuid.ToString)
                            '           add new line to xml
                            sXML = sXML & "  <ModelData name=""" & _
                                    sXmlName & _
                                    """ sourceFile=""Models\" & _
                                    System.Security.SecurityElement.Escape(lbBaseFolders.Items(iIndex).ToString & "\" & sName) & """ />" & vbNewLine
                            ' Records the upper-cased GUID name with the model name minus its
                            ' 4-character ".mdl", for example "Hangar.mdl" gives "<GUID> Hangar".
                            ' This list becomes the .txt beside the BGL.
                            lXMLNames.Add(sXmlName.ToUpper() & " " & sName.Substring(0, sName.Length - 4))
                        End If
                    End If
                Next
            Next

            ' add termination tag
            sXML = sXML & "</FSData>"

            ' write out the xml file
            sXmlFileName = Application.StartupPath & "\" & sLibraryName & ".xml"
            ' Each step runs only if the previous one succeeded: write the XML, compile, copy the
            ' XML, copy the BGL, write the name list. Any failure skips the rest silently and ends
            ' at Close.
            If Utilities.WriteTextFile(sXmlFileName, sXML, False, False) Then
                If Common.CompileBGL(sXmlFileName) Then

                    ' copy the xml file
                    If Utilities.CopyFile(Application.StartupPath & "\" & sLibraryName & ".xml", sLibraryFolder & "\" & sLibraryName & ".xml", True) > 0 Then
                        '   copy the bgl file
                        If Utilities.CopyFile(Application.StartupPath & "\" & sLibraryName & ".bgl", sSceneryFolder & "\" & sLibraryName & ".bgl", True) > 0 Then
                            'write out the names/guids file
                            If Utilities.WriteTextFile_List(sSceneryFolder & "\" & sLibraryName & ".txt", lXMLNames) Then

                                '   erase the interim files
                                Call Utilities.DeleteFile(Application.StartupPath & "\" & sLibraryName & ".xml")
                                ' The interim XML and BGL next to the executable are deleted only
                                ' after both copies and the name list succeed.
                                Call Utilities.DeleteFile(Application.StartupPath & "\" & sLibraryName & ".bgl")

                                ' Applied to the copied BGL in the scenery folder, not the interim
                                ' one, which was already deleted.
                                If chkSingleLevel.Checked Then
                                    'in the library .bgl, move all textures one folder up
                                    Call MakeStaticMDL.SingleLayerTextures(sSceneryFolder & "\" & sLibraryName & ".bgl")
                                End If

                                ' Write out list of texture folders so SAMM can read it and create texture control files 
                                ' when the library is loaded by FSX.
                                For Each iIndex As Integer In lbBaseFolders.SelectedIndices
                                    ' Folders without a "texture" subfolder add nothing to the
                                    ' list.
                                    Dim sPath_Texture As String = Common.sPath_Folder_Models & "\" & lbBaseFolders.Items(iIndex).ToString & "\texture"
                                    If Not Utilities.FolderExists(sPath_Texture, False) Then Continue For
                                    For Each sTextureFolder In My.Computer.FileSystem.GetDirectories(sPath_Texture)
                                        ' Strips the models path plus one separator, for example
                                        ' "C:\App\Models\Planes\texture\A" with "C:\App\Models"
                                        ' gives "Planes\texture\A".
                                        lFolders.Add(sTextureFolder.Substring(Common.sPath_Folder_Models.Length + 1))
                                    Next
                                Next
                                ' The texture list goes to the library folder, while the BGL and
                                ' name list went to the scenery folder.
                                If Utilities.WriteTextFile_List(sLibraryFolder & "\textures.txt", lFolders) Then

                                    ' Copy all texture files required for all objects in the specified library
                                    sSceneryFolder = sSceneryFolder.Substring(0, sSceneryFolder.Length - 8)
                                    bDuplicateTextures = False
                                    For Each iIndex As Integer In lbBaseFolders.SelectedIndices
                                        iStatus = Common.SaveTexturesForUse(Common.sPath_Folder_Models & "\" & lbBaseFolders.Items(iIndex).ToString, _
                                                                            sSceneryFolder, _
                                                                            chkSingleLevel.Checked)

                                        ' A negative status stops texture copying for the
                                        ' remaining folders and suppresses the confirmation.
                                        If iStatus < 0 Then
                                            '   flag an error
                                            bAbort = True
                                            Exit For
                                        Else
                                            ' A status of exactly 0 marks duplicate texture names.
                                            ' A positive status is a clean copy. One duplicate in
                                            ' any folder is enough to show the warning.
                                            bDuplicateTextures = bDuplicateTextures Or (iStatus = 0)
                                        End If
                                    Next


                                    If Not bAbort Then
                                        ' The confirmation text is stored in Common.sMsg_Confirm
                                        ' for code outside this form. Only the duplicate case
                                        ' shows a message box here.
                                        Common.sMsg_Confirm = "Object library """ & sLibraryName & """ created."

                                        If bDuplicateTextures Then
                                            MsgBox(Common.sMsg_Confirm & " However, while copying texture files, SAMM encountered multiple files having the same name.  This may or may not represent a problem.")
                                        Else
                                            Common.sMsg_Confirm = "Object library """ & sLibraryName & """ created."
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' close the window
        Close()
    End Sub
#End Region

#End Region

End Class
