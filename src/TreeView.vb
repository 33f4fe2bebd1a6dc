Option Explicit On

Imports System.ComponentModel.TypeConverter
Imports System.IO
Imports System.IO.Path
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.FileIO
''' <summary>
''' Inside Make_Static_Model, the name TreeView means this form, so the control field tv is declared
''' with the full System.Windows.Forms.TreeView name. Options and results are Shared, so every
''' instance reads and writes the same values.
''' </summary>
Public Class TreeView
    'Displays a tree view for browsing files and folders and/or for selecting a two-level tree for
    'special-purpose data selection applications.
    '
    'Program usage and description:
    '1. By default, the tree built is rooted in drives supporting files and folders greater than or
    '   equal to the current working path.  If folders are included in the tree, files are also displayed
    '   (except the built-in folder-only user selection option is selected).
    '2. By default, the program allows expanding/collapsing any tree item except when one of the
    '   following conditions is met:
    '     A. The item is intitially expanded and the "collapse upon initialization" option is set.
    '        (The program allows a single collapse operation of the initially expanded tree in this case.)
    '     B. The item cannot be expanded (i.e. empty folder or the user has insufficient access rights
    '        to view the contents of a folder.
    '     In these cases, the tree noded cannot be either expanded or collapsed by the user.
    '3. By default, the user may select (check) any tree node that represents a file or folder.
    '4. By default, the user may select (i.e., select only, not check) any tree node, including
    '   collapsed or expanded nodes.
    '5. Folders which cannot be expanded (because they are empty, inaccessible, or because of user
    '   selected criteria, are shown "dimmed" -- or "grayed" -- in a "closed"state.
    '6. Other than as noted in items 3, 4, and 5, the program ignores clicks on files or folders that
    '   cannot be expanded.
    '
    'Required:  A user-defined method returning data for populating the tree is passed to the module
    '           upon initialization.  This method "hooks" the program into user input data, whether
    '           this data comes form a database, input XML file, directly from an Excel worksheet,
    '           etc.  Beyond this sample programs hooking into airport and BADA Performance Model
    '           data for specific purposes, etc., users may "hook" the program into any user-specific
    '           data sources.
    'Note:      Airports located in the Arctic or Antarctic circles, islands located circa
    '           180 degree or the Prime Meridian, or other airports conforming to global arrangements
    '           that result in a "randon" arrangement of latitude/longitude entries may result in
    '           unsatisfactory tree branching appearance.
    '           Current default tree noding structure is the latitude of the corresponding waypoints or
    '           airports.  It is recommended that only data sets adhering to this convention be used to
    '           initialize the tree.

#Region "Variable and property declaraions."

    '###################################################################################################
    '############################### Class-Level Declarations  #########################################
    '###################################################################################################
    Private tvnJustExpanded As TreeNode = Nothing
    ''' <summary>
    ''' These two hold the node reported by the last AfterExpand or AfterCollapse. Expand_Collapse
    ''' reads them so a click does not undo an expand or collapse that just happened, and
    ''' tv_BeforeSelect clears both after every selection.
    ''' </summary>
    Private tvnJustCollapsed As TreeNode = Nothing

    '########################################################################################################
    '####################### Optional Initialization Fields    ##############################################
    '########################################################################################################
    '*** OPTIONAL INITIALIZATION FIELDS ***
    Public Shared bTree_Airport As Boolean = False '        Boolean indicates tree and noding are built around an airport list.
    ''' <summary>
    ''' Only this mode fills the tree; tv_Load closes the form when it is False.
    ''' </summary>
    Public Shared bTree_Path As Boolean = False '           Boolean indicates tree and noding are built around file/folder tree branching.
    Public Shared sTitle As String = ""
    Public Shared sInstructions As String = ""
    Public Shared bCheckboxes As Boolean = False
    Public Shared bFiles As Boolean = False
    ''' <summary>
    ''' When set, folders are returned: those a folder qualifier rates above 0, or, without a
    ''' qualifier, leaf folders with no subfolders.
    ''' </summary>
    Public Shared bFolders As Boolean = False
    ''' <summary>
    ''' When False, checking a node unchecks the node that was checked before it.
    ''' </summary>
    Public Shared bMultiSelect As Boolean = False '         If True, user may select multiple checked fields, if available to do so.
    '*** Button and Checkboxes ***
    Public Shared bChkUser1 As Boolean = False
    Public Shared bChkUser2 As Boolean = False
    Public Shared bChkUser3 As Boolean = False
    Public Shared sChkUser1 As String = ""
    Public Shared sChkUser2 As String = ""
    Public Shared sChkUser3 As String = ""
    Public Shared sBtnGo As String = ""
    Public Shared bExitOnDblClick As Boolean = False

    '##########################################################################################
    '####################### OUTPUT FIELDS ####################################################
    '##########################################################################################
    Public Shared listSelected As New List(Of String)
    '********* ******************** **********************************************************
    '********* BUILT-IN PROCESSING SELECTION OPTIONS  *******************************************
    '********* ******************** **********************************************************
    '********* AIRPORT CONFIGURATION CONSTANTS: *************************************************
    Public Shared nOpenAtIndex_AP As Integer = -1 '         If airport directory is selected, this is the
    '                                                       index to the airport list item to open at.  If open
    '                                                       at is not selected, this field is 0.  (No selection
    '                                                       on an airport is defined as an open node at
    '                                                       airport index 0.)  If, when this module opens,
    '                                                       the positive (non-negative) value in this field is
    '                                                       compared to potential open at nodes.  Thereafter,
    '                                                       it is no longer used during the application run.
    '********* AIRPORT CONFIGURATION FUNCTION POINTERS: *****************************************
    '                                                         1. pOnCheck selects if a checkbox is displayed and
    '                                                            if so, if the box displayed is checked.  If the
    '                                                            corresponding checkbox is checked, the index to
    '                                                            the airport is returned in the global OnCheck_AP
    '                                                            list for processing.  A null pointer indicates
    '                                                            no checkboxes.  The program passes back to the
    '                                                            form class (Form1.vb) the corresponding index
    '                                                            into that class's airport lat/long list to last
    '                                                            indicate an "on check" event.
    '                                                        2. pCheckedNode must always be set, but this
    '                                                           pointer does nothing if pOnCheck_AP is null,
    '                                                           as no checkboxes are present in the tree.
    '                                                           It compares the node data passed back with
    '                                                           the global just-checked index to the airports
    '                                                           list in the form class and either adds the node
    '                                                           to the list of just-checked airports selected by
    '                                                           the user, or marks the airport within the
    '                                                           checkbox-selected airport list as not selected.
    Public Shared pOnCheck_AP As ProcessCheckedNode_AP = Nothing '    Required if airports displayed via checkboxes
    Public Shared pCheckedNode_AP As ProcessCheckedNode_AP = Nothing '      Required if display_via_fboxes = True
    '                                                        3. pGetAirportData is a pointer back to the form class
    '                                                           that "fills" a package of variables exchanged
    '                                                           between the form class and the tree builder in
    '                                                           Treeview to position the module at the @ the correct
    '                                                           location in the tree using a variety of searching
    '                                                           criteria.  It either finds the node of interest or
    '                                                           returns the closest find if the open criteria node
    '                                                           is not found.
    Public Shared pGetAirportData As GetAirportData = Nothing '     Required if open at is displayed
    '                                                        4. pAirportNameNodeText is a pointer back to the
    '                                                           form class provides a text strock for an airport
    '                                                           name to be put into a node.
    Public Shared pAirportNameNodeText As MakeAirportNameNodeText = Nothing
    Private Shared nIndex_AP As Integer = -1 '              Used internally to specify index of airports to be
    '                                                       processed.
    '********* DIRECTORY/FILE SELECTION CONSTANTS: **********************************************
    Public Shared sOpenAtPath As String = "" '              Directory path indicating the portion of the
    '                                                       directory structure the directory tree should
    '                                                       open at.  This path therefore is queried against
    '                                                       the directory tree to find the highest level
    '                                                       portion of the directory tree at which all nodes
    '                                                       have been expanded.  If the path is not set, the
    '                                                       node is opened at the drive level.
    '********* DIRECTORY/FILE SELECTION FUNCTION POINTERS: **************************************
    Public Shared sFileTemplate As String = ""
    ''' <summary>
    ''' File qualifier rule. A negative result stops the current listing or walk, 0 leaves the file
    ''' out, and a positive result includes it. While testing whether a folder can expand, only a
    ''' result of exactly 1 makes it expandable.
    ''' </summary>
    Public Shared pQualify_File As ProcessQualify_File = Nothing '      If in use, pointer to function to indicate a file
    '                                                        qualifies (selectable) or not selectable in the tree.
    '                                                        The pointer is null if either all files are
    '                                                        allowed files in the tree or no files are allowed in
    '                                                        the tree.  Extensions allowed in the tree may
    '                                                        indicated by either setting the *.* file marker
    '                                                        (allowing all files) or specific file types
    '                                                        for the file and setting this file pointer parameter.
    Public Shared pQualify_Dir As ProcessQualify_Dir = Nothing '       If in use, pointer to function to indicate a
    '                                                        directory qualifies (selectable) or is not selectable
    '                                                        in the tree.  The pointer is :null if either all
    '                                                        directories are allowed allowed in the tree or no
    '                                                        directories are allowed in  the tree.  Directories
    '                                                        can be qualified by setting names and setting this
    '                                                        file parameter, although both files and directories
    '                                                        may coexist in the tree if the three following
    '                                                        conditions are met:  1. pQualify_File is not null,
    '                                                        2. pQualify_Dir is not null, 3. the tree is allowed
    '                                                        to collapse and uncollapse.

#End Region
#Region "Public methods."

    ''' <summary>
    ''' All options and results are Shared and persist between dialogs, so call this before setting
    ''' options for a new use. pOnCheck_AP, pGetAirportData, pAirportNameNodeText and
    ''' nOpenAtIndex_AP keep their earlier values. bMultiSelect becomes True and sFileTemplate
    ''' "*.*", unlike their declared initial values.
    ''' </summary>
    Public Shared Sub Initialize()
        bTree_Airport = False '             Set to True if tree populated to display airports.
        bTree_Path = False '          If True, tree is populated to display directory/files.
        sTitle = "" '       String passed to the tree form as its title.
        sInstructions = ""
        bCheckboxes = False
        bFiles = False
        bFolders = False
        bMultiSelect = True '           If True, user may select multiple checked fields, if available to do so.
        '### Button and Checkboxes ###
        bChkUser1 = False
        bChkUser2 = False
        bChkUser3 = False
        sChkUser1 = ""
        sChkUser2 = ""
        sChkUser3 = ""
        sBtnGo = ""
        bExitOnDblClick = False 'Allows init of this boolean user input variable

        '###################################################################################
        '####################### DATA OUTPUT/PROCESSED DATA CLASS LEVEL VARIABLES ##########
        '###################################################################################
        listSelected.Clear()
        pCheckedNode_AP = Nothing
        sOpenAtPath = "" '        Path to be set to open tree at.  If open from root folder is desired,
        '                         set to "".
        sFileTemplate = "*.*"
        pQualify_Dir = Nothing
        pQualify_File = Nothing
    End Sub

    ''' <summary>
    ''' Shows the form modally; results are read from the Shared fields after it returns. A form
    ''' shown with ShowDialog is not disposed when it closes, hence the explicit Dispose.
    ''' </summary>
    Public Shared Sub ShowTree()
        Dim ctFrmTree As New TreeView
        ctFrmTree.ShowDialog()
        ctFrmTree.Dispose()
        ctFrmTree = Nothing '     Free up memory.
    End Sub

#End Region
#Region "Form-level event handlers and corresponding custom methods."

    ''' <summary>
    ''' Controls are stacked downward from lblBase's designer position with a 10-pixel gap after
    ''' each. A blank caption hides a control and takes no space. Example: lblBase at Y 11 with
    ''' height 13 puts the instructions at Y 34.
    ''' </summary>
    Private Sub tv_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'When the form loads, the tree is populated.
        Dim fSuccess As Boolean
        Dim sz As New Size

        Me.Text = sTitle
        lblBase.Text = "Click on (+/-) to expand/compress a tree node."
        If Not pQualify_Dir Is Nothing Or Not pQualify_File Is Nothing Then
            lblBase.Text &= "  ("
            lblBase.Text &= "Folders that do not meet specified criteria or that do not hold " & _
                "files meeting specified criteria are shown dimmed."
            If Not pQualify_File Is Nothing Then
                lblBase.Text &= "  Files that do not meet specified criteria are not displayed."
            End If
            lblBase.Text &= ")"
        End If

        'Set up label and x,y coordinate for end of form.
        Dim ptCurrentEndFormLocation As New Point()
        ptCurrentEndFormLocation = lblBase.Location
        ' "/" is floating-point division in Visual Basic; the result is rounded to the nearest
        ' integer, halves to even, when stored in X.
        ptCurrentEndFormLocation.X = (Size.Width - lblBase.Size.Width) / 2
        lblBase.Location = ptCurrentEndFormLocation
        ptCurrentEndFormLocation.Y += (lblBase.Size.Height + 10)

        'Instruction line:
        lblInstructions.Text = sInstructions
        If Not sInstructions = "" Then
            ptCurrentEndFormLocation.X = (Size.Width - lblInstructions.Size.Width) / 2
            lblInstructions.Location = ptCurrentEndFormLocation
            ptCurrentEndFormLocation.Y += (lblInstructions.Size.Height + 10)
        Else : lblInstructions.Visible = False
        End If

        'Treeview location and set up end of form label.
        ptCurrentEndFormLocation.X = tv.Location.X
        tv.Location = ptCurrentEndFormLocation
        ptCurrentEndFormLocation.Y += (tv.Size.Height + 10)

        SetUpCheckBox(chkUser1, sChkUser1, bChkUser1, ptCurrentEndFormLocation)
        SetUpCheckBox(chkUser2, sChkUser2, bChkUser2, ptCurrentEndFormLocation)
        SetUpCheckBox(chkUser3, sChkUser3, bChkUser3, ptCurrentEndFormLocation)

        If Not sBtnGo = "" Then
            btnGo.Text = sBtnGo
            ptCurrentEndFormLocation.X = btnGo.Location.X
            btnGo.Location = ptCurrentEndFormLocation
            ptCurrentEndFormLocation.Y += (btnGo.Size.Height)
        Else : btnGo.Visible = False
        End If

        sz = Me.Size
        ' The form's Size is set to the bottom of the last visible control plus 50 pixels. Size
        ' includes the border and caption, so the client area is shorter.
        sz.Height = ptCurrentEndFormLocation.Y + 50
        Me.Size = sz

        ' Set from bCheckboxes before any node is added, overriding the designer's True.
        tv.CheckBoxes = bCheckboxes '   Set global check boxes property.

        ' fSuccess starts False, so unless bTree_Path is set the tree is not filled and the form
        ' closes as soon as it loads.
        If bTree_Path Then
            fSuccess = Populate_tv_Path()
        End If
        If fSuccess Then
            EnableControls()
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' ptChkUser is ByRef so the running Y position advances for the caller. Setting Checked raises
    ''' CheckedChanged, which writes the same value back to the Shared field.
    ''' </summary>
    Private Sub SetUpCheckBox(ByVal chkUser As CheckBox, ByVal sChkUser As String, _
                    ByVal bChkUser As Boolean, ByRef ptChkUser As Point)
        If Not sChkUser = "" Then
            chkUser.Text = sChkUser
            Dim gr As Graphics = Me.CreateGraphics()
            ptChkUser.X = (Size.Width - gr.MeasureString(sChkUser, chkUser.Font).Width - 25) / 2
            '(25 above estimates spacing for checkbos unit.)
            gr.Dispose()
            chkUser.Location = ptChkUser
            ptChkUser.Y += (chkUser.Size.Height + 10)
            chkUser.Checked = bChkUser
        Else : chkUser.Visible = False
        End If
    End Sub

    Private Sub EnableControls()
        ' Enabled only while at least one node is checked; selection alone does not enable the
        ' button.
        btnGo.Enabled = (Not GetFirstCheckedNode(tv.Nodes, Nothing) Is Nothing)
    End Sub

    Private Sub chkUser1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUser1.CheckedChanged
        ' The Shared field keeps the user's choice after the form is disposed, which is how the
        ' caller reads it.
        bChkUser1 = chkUser1.Checked
    End Sub

    Private Sub chkUser2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUser2.CheckedChanged
        bChkUser2 = chkUser2.Checked
    End Sub

    Private Sub chkUser3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUser3.CheckedChanged
        bChkUser3 = chkUser3.Checked
    End Sub

#End Region
#Region "Node expand/collapse overheads."

    Private Sub tvAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv.AfterExpand
        Dim tvnIteration As TreeNode
        'Node-expand overhead processing...
        tvnJustExpanded = e.Node
        tvnJustCollapsed = Nothing
        ' Clicking the node that is already selected raises no BeforeSelect. Clearing the
        ' selection lets the next click on this node pass through tv_BeforeSelect and toggle it.
        tv.SelectedNode = Nothing
        'If a selected directory/files tree is being displayed, process node expansion activities...
        If bTree_Path Then
            ' This call must come before the placeholder removal below. AfterExpand_Path lists a
            ' folder only while its first child has empty text. It adds the new children after the
            ' placeholder, so the removal that follows takes out just the placeholder.
            AfterExpand_Path(e.Node)
        End If

        'Routines to properly display tree structure consistent with whether or not all children of
        'a given parent are checked or unchecked.
        If Not e.Node.FirstNode Is Nothing And e.Node.FirstNode.Text = "" Then
            ' Once removed, the placeholder never comes back, so a folder is read from disk only
            ' on its first expansion. Collapsing and expanding again shows the same children, and
            ' later changes on disk are not picked up.
            e.Node.FirstNode.Remove() '       Remove "empty" node from node just expanded.
        End If
        '** Update tree with checked state, if needed.
        If bCheckboxes Then
            If e.Node.Checked Then 'Node is checked.
                tvnIteration = e.Node.FirstNode 'tvnIteration, if defined, refers to folder/file being tested.
                If Not tvnIteration Is Nothing AndAlso Not tvnIteration.Text = "" Then
                    Do
                        'If child is not checked and we are not processing an "empty" node, then check
                        'child "name,"
                        If tvnIteration.Checked = False AndAlso _
                              Not tvnIteration.ImageKey.Equals("empty", StringComparison.InvariantCultureIgnoreCase) Then
                            tvnIteration.Checked = True
                        End If
                        tvnIteration = tvnIteration.NextNode
                    Loop While Not tvnIteration Is Nothing
                End If
            End If
        End If

    End Sub

    Private Sub tvAfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv.AfterCollapse
        'Node-collapse overhead processing...
        tvnJustExpanded = Nothing
        tvnJustCollapsed = e.Node
    End Sub

#End Region
#Region "Node check and mark-for-processing overheads."

    ''' <summary>
    ''' Every assignment to Checked below raises AfterCheck again, so this handler recurses:
    ''' downward through children and upward through the parent. Each assignment is made only when
    ''' the value differs, which is what ends the recursion.
    ''' </summary>
    Private Sub tvAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv.AfterCheck
        Dim fCheckAll As Boolean
        Dim tvnIteration As TreeNode

        'If no multi-select, make sure that if the current checked node checked property is true
        'by getting currently checked node, then unchecking it if exists.
        If e.Node.Checked AndAlso Not bMultiSelect AndAlso e.Action <> TreeViewAction.Unknown Then
            ' With bMultiSelect off, the user's check unchecks the first other checked node found;
            ' the checks that it cascades to children and parents do not. That uncheck runs this
            ' handler again and propagates in both directions.
            tvnIteration = GetFirstCheckedNode(tv.Nodes, e.Node)
            If Not tvnIteration Is Nothing Then
                tvnIteration.Checked = False
            End If
        End If

        'Invalidates to refresh screen correctly.
        Application.DoEvents()

        'Update tree with properly marked (or partially (possibly using indeterminate state)) marked state.
        tvnIteration = e.Node.FirstNode

        'Check children nodes to process group checks and eleminate group checks and folder group mixes.
        If Not tvnIteration Is Nothing AndAlso Not tvnIteration.Text = "" Then
            ' Downward pass. A checked node checks all its non-empty children. An unchecked node
            ' clears its children only if every non-empty child was checked. If one child was
            ' already unchecked, the others keep their marks. Example: A and B are checked under
            ' F; unchecking A unchecks F through the upward pass, F's own pass finds A unchecked,
            ' and B stays checked.
            fCheckAll = e.Node.Checked '*****(Parent node check status)
            If Not fCheckAll Then
                '# Lets agree on fCheckAll being True if all checks are True.   assume True
                fCheckAll = True
                Do
                    'Lets agree that 1. A parent node can be checked if at least one child is present.
                    'and 2. When processing the nodes, a node that has been processed is considered
                    '"checked".  Therefore if we find one unchecked node, fCheckAll is false and all
                    'previously checked nodes should be unchecked.
                    'Otherwise, if all children have the same attribute, fCheckAll is true.  All
                    'children, then, will be chccked.
                    'Note, the test folders "~" are hidden to inquiry.
                    If tvnIteration.Checked = False AndAlso _
                                Not tvnIteration.ImageKey.Equals("empty", _
                                StringComparison.InvariantCultureIgnoreCase) Then
                        fCheckAll = False
                        Exit Do
                    End If
                    tvnIteration = tvnIteration.NextNode
                Loop While Not tvnIteration Is Nothing
            End If

            If fCheckAll Then
                fCheckAll = e.Node.Checked
                'Assume certain that at that point, all itens must be checked.  Check/uncheck.
                tvnIteration = e.Node.FirstNode
                Do
                    'When processing the nodes, a node that has been processed is considered
                    '"checked-. If all children or not checked (or unchecked), process those that are remaining.
                    'Otherwise, if all children have the same attribute, fCheckAll is true.  All
                    'children, then, will be chccked.
                    'Note, the test folders "~" are hidden to inquiry.
                    If Not tvnIteration.Checked = fCheckAll AndAlso Not tvnIteration.ImageKey.Equals( _
                            "empty", StringComparison.InvariantCultureIgnoreCase) Then
                        tvnIteration.Checked = fCheckAll  '* check/uncheck
                    End If
                    tvnIteration = tvnIteration.NextNode
                Loop While Not tvnIteration Is Nothing
            End If
        End If

        '********** Update Parent nodes as to checked/unchecked (and indeterminate) status... ***********
        'If parent exists, and the child is not "empty"...
        '*** Assumption:  We will show no partially selected folders if partially selected folders are
        '    not allowed in tree. ***
        If Not e.Node.Parent Is Nothing AndAlso Not e.Node.ImageKey.Equals("empty", StringComparison.InvariantCultureIgnoreCase) Then
            'Check to see if parent node conforms to implied "above-ground" end-condition for parents...

            fCheckAll = e.Node.Checked  '* further, but separate, definition of fCheckAll
            If fCheckAll Then
                '* fCheckAll is true if there is one child checked.
                'Currently, we are not allowing a "partially checked" folder; therefore, no indeterminates occur.
                tvnIteration = e.Node.Parent.FirstNode
                Do
                    If Not tvnIteration.Checked AndAlso Not tvnIteration.ImageKey.Equals( _
                               "empty", StringComparison.InvariantCultureIgnoreCase) Then
                        ' tvnIteration.Parent is e.Node.Parent here, so the parent's state is kept
                        ' unchanged.
                        fCheckAll = tvnIteration.Parent.Checked  '* partial checks not allowed.
                        Exit Do
                    End If
                    tvnIteration = tvnIteration.NextNode
                Loop While Not tvnIteration Is Nothing
            End If
            If Not (e.Node.Parent.Checked = fCheckAll) Then
                e.Node.Parent.Checked = fCheckAll
            End If
        End If
        'Make post-processing checked-node focus-
        If e.Action = TreeViewAction.ByMouse AndAlso bTree_Path Then
            AfterCheck_Path(e.Node)
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' Toggles tvn unless it is the node the last expand or collapse reported. The marker tested is
    ''' cleared either way, so a skip applies to one click only.
    ''' </summary>
    Private Sub Expand_Collapse(ByVal tvn As TreeNode)
        '*****************************************************
        'Eliminates open/collapse of tv by doing a open/close only if the node is
        'not the one that was just opened or just closed.
        '*****************************************************
        If tvn.IsExpanded Then
            'If tvn (to close) is not same as either the global previous expan/colapse, then close
            'tvn and set global previous collapse.  If yes, do not close and set global collapsed
            'to Nothing.
            If tvnJustExpanded Is Nothing Then ' Checks whether node is present
                tvn.Collapse()
                tvnJustCollapsed = tvn
            ElseIf tvnJustExpanded.FullPath <> tvn.FullPath Then ' Checks whether node is same as previously opened one
                tvn.Collapse()
                tvnJustCollapsed = tvn
            End If
            'Set uncollapse to Nothing
            tvnJustExpanded = Nothing
        Else
            'If tvn (to expand) is not same as either the global previous expan/colapse, then expand
            'tvn and set global previous expand.  If yes, do not expand and set global collapse
            'to Nothing.
            If tvnJustCollapsed Is Nothing Then ' Checks whether node is present
                tvn.Expand()
                tvnJustExpanded = tvn
            ElseIf tvnJustCollapsed.FullPath <> tvn.FullPath Then ' Checks whether node is same as previously opened one
                tvn.Expand()
                tvnJustExpanded = tvn
            End If
            'Set collapse to Nothing
            tvnJustCollapsed = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Toggles only on mouse or keyboard selection, because programmatic selection reports
    ''' TreeViewAction.Unknown. Nodes keyed "empty" never toggle. The selection itself is never
    ''' cancelled.
    ''' </summary>
    Private Sub tv_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeSelect
        If Not e.Action = TreeViewAction.Unknown AndAlso Not e.Node.ImageKey.Equals( _
                    "empty", StringComparison.InvariantCultureIgnoreCase) Then
            '******** Calls module level overhead to eliminate local expan/collapse. *********************
            Expand_Collapse(e.Node)
        End If
        'Initialize the node just expanded and collapsed variables to "Nothing"
        tvnJustExpanded = Nothing
        tvnJustCollapsed = Nothing
    End Sub

    Private Sub tv_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _
            tv.AfterSelect
        ' Only leaves reach the body: nodes with no children, not even a placeholder, that are not
        ' keyed "empty".
        If e.Node.FirstNode Is Nothing AndAlso Not e.Node.ImageKey.Equals("empty", StringComparison.InvariantCultureIgnoreCase) Then
            If bTree_Path Then
                AfterCheck_Path(e.Node)
            End If
            EnableControls()
        End If
    End Sub

    Private Sub tv_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tv.NodeMouseClick
    End Sub

#End Region
#Region "Exit overhead code."

    ''' <summary>
    ''' btnGo_Click is called directly, so this path works even when btnGo is hidden or disabled. It
    ''' acts only when the double-clicked node is the selected one.
    ''' </summary>
    Private Sub Node_MouseDBlClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tv.NodeMouseDoubleClick
        If bExitOnDblClick Then
            If bTree_Path Then
                AfterCheck_Path(e.Node)
            End If
            If e.Node.IsSelected Then
                'else exit here if no selected node and fall through.
                btnGo_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the results and always closes. An empty result brings a message and a beep unless
    ''' bTree_Airport is set.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        'Closes this form.  Return values for various processing options are in the global data
        'passing variables to the global level in this module-.
        MessageBox_NonModal.MsgBox_NonModal("Looking for files/folders of interest in checked node(s).", 500, -1, True)

        ' Nothing starts a fresh walk: listSelected is cleared and the walk begins at the first
        ' root node.
        GetCheckedNodes(Nothing)  '* Gets selected nodes

        MessageBox_NonModal.CloseMsgBox()
        If listSelected.Count = 0 AndAlso Not bTree_Airport Then
            MessageBox_NonModal.MsgBox_NonModal("No files/folders found", 0, CONFIRM_MSG_DURATION, False)
            Beep()
        End If
        Me.Close()
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _
           MyBase.FormClosing
    End Sub

#End Region
#Region "COMMON OVERHEAD DATA_PROCESSING AND DISPLAY ROUTINES."

    ''' <summary>
    ''' Depth-first search, parents before children. A checked node is returned without looking
    ''' below it. tvnIgnore itself is skipped, but its children are still searched. Returns Nothing
    ''' when no node qualifies.
    ''' </summary>
    Friend Function GetFirstCheckedNode(ByRef tvNodes As TreeNodeCollection, _
            ByVal tvnIgnore As TreeNode) As TreeNode
        'Enters recursion routine until it finds a firt checked node and passes it back.
        Dim tvnReturn As TreeNode = Nothing
        For Each tvn As TreeNode In tvNodes
            If tvn.Checked AndAlso Not tvn Is tvnIgnore Then Return tvn
            'Look at the node and see if it has children that are checked.
            tvnReturn = GetFirstCheckedNode(tvn.Nodes, tvnIgnore)
            If Not tvnReturn Is Nothing Then Exit For
            'Otherwise return the first found checked node, which may be Nothing
        Next tvn
        Return tvnReturn
    End Function

    ''' <summary>
    ''' Walks the tree with one recursive call per visited node, so the stack grows with the number
    ''' of nodes visited. A checked node, or the selected node when checkboxes are off, is handled
    ''' whole through the file system, and its tree children are not visited; other nodes are
    ''' descended into. Passing Nothing clears listSelected and starts at the first root node, so
    ''' the tree must hold at least one node.
    ''' </summary>
    Friend Sub GetCheckedNodes(ByRef tvn As TreeNode)
        Application.DoEvents()
        '********** Starting processing overhead ************************************************
        If tvn Is Nothing Then
            listSelected.Clear()
            tvn = tv.Nodes.Item(0)
            nIndex_AP = 0
        End If

        ' CType(True, Integer) is -1 in Visual Basic, so the bitwise Or below is non-zero, and
        ' therefore True, whenever either flag is set: -1 Or 0 = -1.
        Dim bChecked As Integer = CType(tvn.Checked, Integer)
        Dim bSelected As Integer = 0
        If tvn.IsSelected AndAlso Not bCheckboxes Then bSelected = 1
        Dim tvnNext As TreeNode
        If bChecked Or bSelected Then
            'The selected node or folder is either checked or selected for processing...
            'So, if directory processing is being done...
            If bTree_Path Then
                'We process directory nodes here.  If processing fails, from root, return
                'Do the node-specific processing here...
                If Not ProcessCheckedNode_Path(tvn) Then
                    ' A False result stops the whole walk; entries already added stay in
                    ' listSelected.
                    Exit Sub
                End If
            End If

            'If not, simply move to the next level in the tree and process subsequent nodes...
            tvnNext = tvn.NextNode
        Else
            'Current selected node is neither checked or selected.  Process child (if exists).
            If tvn.FirstNode Is Nothing Then
                tvnNext = tvn.NextNode
            Else
                tvnNext = tvn.FirstNode
            End If
        End If

        ' Climbs until an ancestor has a next sibling; passing the last root node ends the walk.
        ' An unexpanded folder's placeholder is an unchecked leaf, so it simply hands on to its
        ' sibling or to this climb.
        While tvnNext Is Nothing
            'tvnNext is no longer defined (either used up, originally not found first, or "empty" folder was keyed last in the list.  Go
            'up to the next tree level...
            tvn = tvn.Parent
            If tvn Is Nothing Then Exit Sub
            tvnNext = tvn.NextNode
        End While

        '<<<<<  Recursion routine...  Call the treenode list at the next selection level.
        GetCheckedNodes(tvnNext)


    End Sub
#End Region
#Region "Common Routine for Airport and directory/files."

    ''' <summary>
    ''' Fixed drives are always listed. Other drives are listed only when Common.bAccessAllDrives is
    ''' set and the drive reports IsReady, which leaves out drives with no media. On any exception
    ''' this shows a message and returns False, and tv_Load then closes the form.
    ''' </summary>
    Friend Function Populate_tv_Path() As Boolean
        'Populates the tree view with drives, files, and/or folders.  This routine also populates
        '(from optional function pointer inputs if present) to specify certain types of files or
        'directories "pertinent" to the user and calling program.
        Try
            'Clear the tree view and loop pthrough drives populating only "qualifying" drives based
            'on input parameters by calling a path computer function.
            tv.Nodes.Clear()
            Dim tvn As TreeNode
            Dim dind As DriveInfo
            For Each dind In DriveInfo.GetDrives()
                If dind.DriveType = DriveType.Fixed OrElse _
                        (Common.bAccessAllDrives AndAlso dind.IsReady) Then
                    ' DriveInfo.Name ends with a backslash, for example "C:\". Dropping it leaves
                    ' "C:", so a child's FullPath, built with the tree's default "\" separator,
                    ' reads "C:\Data" rather than "C:\\Data".
                    tvn = tv.Nodes.Add(dind.Name.Substring(0, dind.Name.Length - 1))
                    ' The blank child is a placeholder that makes the node expandable before its
                    ' folder has been read.
                    tvn.Nodes.Add("")
                    ' ImageKey doubles as the node's type tag. The code compares "drive", "file"
                    ' and "empty" but never tests "folder_open" or "folder-closed", so renaming
                    ' the tested keys changes behavior, not just the icon.
                    tvn.ImageKey = "drive"
                    tvn.SelectedImageKey = "drive"
                    If Not sOpenAtPath = "" Then
                        If OpenAtPath(tvn) Then
                            ' Clearing sOpenAtPath after the first matching drive keeps the later
                            ' drives from being tested.
                            sOpenAtPath = ""
                        End If
                    End If
                End If
            Next dind
            Return True
        Catch ex As Exception
            MsgBox("Unable to populate the directory tree." & vbNewLine & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when tvn lies on sOpenAtPath, after expanding it and its matching descendants.
    ''' </summary>
    Private Function OpenAtPath(ByVal tvn As TreeNode) As Boolean
        'Processes any open at directory specified by the calling program.  Returns the input variables
        'updating after successfully locating the highest point in the tree at which all nodes have been
        'expanded and are qualified (so-called open at node).  The program sets the open at node to the
        'closest node name not found as either found (if the exact node is found) or the closest
        'approximation.  Note: If return is True, all nodes under the top-level highest level open folder
        'specified have been expanded.
        ' Mono gives paths with "/", the tree joins its nodes with "\".
        If (sOpenAtPath.Replace("/", "\") & "\").StartsWith(tvn.FullPath & "\", StringComparison.InvariantCultureIgnoreCase) Then
            ' Expand raises AfterExpand, which lists the children synchronously, so tvn.Nodes is
            ' filled before the loop below runs.
            tvn.Expand()
            Dim tvnIteration As TreeNode
            '"tvnIteration-" denotes a working tree node
            For Each tvnIteration In tvn.Nodes
                '_____ There exists a node at the next level ______- - - 
                If Not tvnIteration.FirstNode Is Nothing Then
                    ' Only children still holding a placeholder are tested. For "C:\Data\In" the
                    ' nodes C:, C:\Data and C:\Data\In are expanded in turn, so the target folder
                    ' itself ends up open. Results of these inner calls are ignored; only the
                    ' drive-level result reaches the caller.
                    OpenAtPath(tvnIteration)
                End If
            Next tvnIteration
            Return True
        Else : Return False
        End If
    End Function

    Friend Sub AfterExpand_Path(ByRef tvn As TreeNode)
        'Processes overheads in specifying adequate information prior to or immediately after a node is
        'expanded and BEFORE the children of that node are accessed to be displayed.
        Dim iQualified As Integer = 0
        Try
            If Not tvn.FirstNode Is Nothing AndAlso tvn.FirstNode.Text = "" Then
                'When iQualified < 0, and bfiles is enabled, we can assume files were not qualified in the access process
                'complete; nodes expanded to show no files, as they don't qualify.
                If Not tvn.ImageKey = "drive" Then
                    tvn.ImageKey = "folder_open"
                    tvn.SelectedImageKey = "folder_open"
                End If
                Dim sFolder As String = tvn.FullPath
                ' Under Mono the one drive is "/", whose node text is empty.
                If sFolder = "" Then sFolder = "\"
                ' A two-character FullPath is a drive node such as "C:". A bare "C:" names the
                ' current directory on that drive, not its root, so the current directory is set
                ' to "C:\" first.
                If sFolder.Length = 2 Then
                    My.Computer.FileSystem.CurrentDirectory = sFolder & "\"
                End If
                Try '                Processes the node list.
                    Dim sSubFolders As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim sTFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(sFolder, _
                             FileIO.SearchOption.SearchTopLevelOnly, sFileTemplate)

                    ' The bar is sized for every entry but advances only for visible ones and
                    ' stops early on abort, so it may close before reaching the end.
                    ProgressBar.NewProgressBar_1(sSubFolders.Count + sTFiles.Count, _
                             "Expanding Node", "ExpandTreeview")

                    Dim tvnChild As TreeNode
                    If sSubFolders.Count > 0 Then
                        For Each sItem As String In sSubFolders
                            'sItem is now the full path of the item under consideration.  NOTE: sItem is later converted to
                            'only the last component of the full path found.
                            If (My.Computer.FileSystem.GetDirectoryInfo(sItem).Attributes _
                                    And (FileAttributes.System Or FileAttributes.Hidden)) = 0 Then
                                'Processes the node list.
                                If Not pQualify_Dir Is Nothing Then
                                    ' Folder qualifier rule. A negative result stops listing this
                                    ' folder's remaining entries. A result of 0 adds the folder
                                    ' and decides from its contents whether it can expand. A
                                    ' positive result adds it as a closed folder with no
                                    ' placeholder, so it is shown but cannot be expanded.
                                    iQualified = pQualify_Dir(sItem)
                                    If iQualified < 0 Then
                                        Exit For
                                    End If
                                Else : iQualified = 0
                                End If
                                If iQualified >= 0 Then
                                    tvnChild = tvn.Nodes.Add(Utilities.GetLastPathElement(sItem))
                                    If iQualified = 0 Then '       can we expand?
                                        ' One level down decides the placeholder. Any subfolder
                                        ' makes the folder expandable (1). With no subfolders, the
                                        ' first visible file the file qualifier rates non-zero
                                        ' settles it, and only a result of exactly 1 adds the
                                        ' placeholder. With no such file the value stays 0 and the
                                        ' folder is drawn gray and keyed "empty".
                                        Try
                                            If My.Computer.FileSystem.GetDirectories(sItem, FileIO.SearchOption.SearchTopLevelOnly).Count = 0 Then
                                                'No folders exist; test for files.
                                                Dim sFilesAtDir As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles( _
                                                    sItem, FileIO.SearchOption.SearchTopLevelOnly, sFileTemplate)
                                                For Each sTFile As String In sFilesAtDir
                                                    If (My.Computer.FileSystem.GetFileInfo(sTFile).Attributes _
                                                            And (FileAttributes.System Or FileAttributes.Hidden)) = 0 Then
                                                        If Not pQualify_File Is Nothing Then
                                                            iQualified = pQualify_File(sTFile)
                                                        Else : iQualified = 1
                                                        End If
                                                        If iQualified <> 0 Then
                                                            GoTo ExpandAllowed
                                                        End If
                                                    End If
                                                Next sTFile
                                            Else : iQualified = 1
                                            End If
                                        Catch ex As UnauthorizedAccessException
                                            ' A subfolder that can't be read is still listed and
                                            ' expandable; expanding it brings the access message.
                                            iQualified = 1
                                        End Try
ExpandAllowed:
                                        If iQualified = 1 Then
                                            tvnChild.Nodes.Add("")
                                        End If
                                    End If
                                    If iQualified > 0 Then
                                        tvnChild.ImageKey = "folder-closed"
                                        tvnChild.SelectedImageKey = "folder-closed"
                                        ' A new child takes its parent's check, so a checked
                                        ' folder's listed children appear checked and the parent
                                        ' stays checked under the rule in tvAfterCheck.
                                        tvnChild.Checked = tvnChild.Parent.Checked
                                    Else : tvnChild.ForeColor = Color.Gray
                                        tvnChild.ImageKey = "empty"
                                        tvnChild.SelectedImageKey = "empty"
                                    End If
                                End If
                                ProgressBar.IncProgressBar_1(1)
                                Application.DoEvents()
                                ' A negative value from either qualifier ends this loop, and
                                ' because iQualified stays negative, the file section below is
                                ' skipped too. Common.bAbort is polled once per folder, right
                                ' after DoEvents lets pending input be handled.
                                If (iQualified < 0) Or Common.bAbort Then
                                    Exit For
                                End If
                            End If
                        Next sItem
                    Else : iQualified = 0
                    End If


                    '*** The following section updates file branches - - 
                    If iQualified >= 0 Then
                        ' Files appear in the tree when bFiles is set or pQualify_File is given,
                        ' but ProcessCheckedNode_Path returns a single file only when bFiles is
                        ' set.
                        If bFiles OrElse Not pQualify_File Is Nothing Then
                            If sTFiles.Count > 0 AndAlso Not Common.bAbort Then
                                For Each sItem As String In sTFiles
                                    'sItem is now the full path of the item under consideration.
                                    'NOTE: sItem is later converted to  only the last component of the full path found.
                                    If (My.Computer.FileSystem.GetFileInfo(sItem).Attributes And _
                                            (FileAttributes.System Or FileAttributes.Hidden)) = 0 Then
                                        If Not pQualify_File Is Nothing Then
                                            iQualified = pQualify_File(sItem)
                                        Else : iQualified = 1
                                        End If
                                        If iQualified > 0 Then
                                            With tvn.Nodes.Add(Utilities.GetLastPathElement(sItem))
                                                .ImageKey = "file"
                                                .SelectedImageKey = "file"
                                                .Checked = .Parent.Checked
                                            End With
                                        End If
                                        ProgressBar.IncProgressBar_1(1)
                                        Application.DoEvents()
                                        If Common.bAbort Then Exit For
                                    End If
                                Next sItem
                                ' This runs only when the folder had files to test. If no child
                                ' node was added after the placeholder, the expanded node itself is
                                ' grayed and keyed "empty". Check propagation, click toggling and
                                ' ProcessCheckedNode_Path then skip it.
                                If tvn.FirstNode.NextNode Is Nothing Then 'Nothing was qualfied to (be displayed)
                                    'Exclude from tree as folder has no qualifying files.
                                    tvn.ForeColor = Color.Gray
                                    tvn.ImageKey = "empty"
                                    tvn.SelectedImageKey = "empty"
                                End If
                            End If
                        End If
                    End If
                Catch ex As UnauthorizedAccessException
                    ' An access-denied folder ends up with no children. tvAfterExpand still
                    ' removes its placeholder, so the node cannot be expanded again while the form
                    ' is open.
                    MsgBox("The operating system refuses you access to the contents of this folder." & _
                        vbNewLine & ex.Message)
                End Try
            End If
        Catch ex As Exception
            MsgBox("Unable to expand the directory/file tree node." & vbNewLine & ex.Message)
        End Try
        '*** Close the progress meter form...
        ProgressBar.CloseProgressBar_1()
    End Sub

    Friend Sub AfterCheck_Path(ByRef tvn As TreeNode)
        'Processes overheads in specifying adequate information prior to or immediately after a node is
        'checked and BEFORE this change in status is returned back to the calling program (as node
        'selected, non-checked, etc.

        '********** NOT DOING ANY AFTER PROCESSING *************
    End Sub

    ''' <summary>
    ''' Nodes keyed "empty" are skipped and count as success. Any node not keyed "file" is a drive
    ''' or folder and is passed to GetFilesAndFolders.
    ''' </summary>
    Private Function ProcessCheckedNode_Path(ByVal tvn As TreeNode) As Boolean
        Dim iQualified As Integer
        Dim sFile As String = ""
        If Not tvn.ImageKey.Equals("empty", StringComparison.InvariantCultureIgnoreCase) Then
            Try
                sFile = tvn.FullPath
                '*** Check to see if the node is a file or folder...
                If Not tvn.ImageKey.Equals("file", StringComparison.InvariantCultureIgnoreCase) Then
                    '***** Node is a folder  *****************
                    If sFile.Length = 2 Then
                        My.Computer.FileSystem.CurrentDirectory = sFile & "\"
                    End If
                    ' The result of GetFilesAndFolders is not used, so a folder that fails or is
                    ' aborted does not stop GetCheckedNodes. Only an exception, or a negative
                    ' qualifier result for a single file, returns False from here.
                    GetFilesAndFolders(sFile)
                    GoTo Completed
                End If
                '***** Node is a single file *****************
                If bFiles Then
                    If Not pQualify_File Is Nothing Then
                        iQualified = pQualify_File(sFile)
                        ' A negative result stops the whole GetCheckedNodes walk, not just this
                        ' file.
                        If iQualified < 0 Then
                            ProcessCheckedNode_Path = False
                            Exit Function
                        End If
                    Else : iQualified = 1
                    End If
                    If iQualified > 0 Then
                        listSelected.Add(sFile)
                    End If
                End If
            Catch ex As Exception
                MsgBox("Unable to process directory/file tree node """ & sFile & """." & vbNewLine & ex.Message)
                ProcessCheckedNode_Path = False
                GoTo Exitfunction
            End Try
        End If
Completed:
        '*** Because there is no point beyond looking for child nodes, enable the program to continue.
        Return True
Exitfunction:
        Return ProcessCheckedNode_Path
    End Function

    ''' <summary>
    ''' Returns False when aborted or on an error, which also stops the remaining sibling folders at
    ''' every level above.
    ''' </summary>
    Private Function GetFilesAndFolders(ByVal sPath As String) As Boolean
        If Common.bAbort Then Return False
        'Recursion subroutine.  Loading either files, directories or subdirectories into the list.
        Dim fError As Boolean = False
        Dim iQualified As Integer
        Dim sError As String = ""
        '*** Process files at next directory...
        Try
            'Check if a path is qualofied...
            If bFolders AndAlso Not pQualify_Dir Is Nothing AndAlso _
                    pQualify_Dir(sPath) > 0 Then
                'Add selected path and stop processing here.
                listSelected.Add(sPath)
                GoTo EndProcess
            End If

            Application.DoEvents()

            'Either path is not qualified, etc., or obtain all files and directories.
            '--FILES-- at this point if necessary, we keep file and folder processing independant.
            If bFiles Then
                For Each sTFile As String In My.Computer.FileSystem.GetFiles(sPath, _
                        FileIO.SearchOption.SearchTopLevelOnly, sFileTemplate)
                    If (My.Computer.FileSystem.GetFileInfo(sTFile).Attributes And _
                            (FileAttributes.System Or FileAttributes.Hidden)) = 0 Then
                        '___ For this file, if no file qualification function is present, iQualified is
                        '    assumed to be > 0, and bqualified code is applied to all files.
                        If Not pQualify_File Is Nothing Then
                            iQualified = pQualify_File(sTFile)
                            ' A negative result skips the rest of this folder's files. The
                            ' subfolders are still walked, and fError then makes the function
                            ' report the error and return False.
                            If iQualified < 0 Then
                                fError = True
                                GoTo EndTFiles
                            End If
                        Else : iQualified = 1
                        End If
                        If iQualified > 0 Then
                            listSelected.Add(sTFile)
                        End If
                    End If
                Next sTFile
            End If

EndTFiles:
            ' Subfolders are walked whether or not bFiles is set, since folders to return may lie
            ' at any depth. Hidden and system folders are not entered.
            Dim subFolders As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories( _
                    sPath, FileIO.SearchOption.SearchTopLevelOnly)

            If subFolders.Count > 0 Then
                'Process through directory folders...
                Application.DoEvents()
                For Each sTFolder As String In subFolders
                    If (My.Computer.FileSystem.GetDirectoryInfo(sTFolder).Attributes And _
                            (FileAttributes.System Or FileAttributes.Hidden)) = 0 Then

                        '---Loop recursion------------------------------------------------------------
                        If Not GetFilesAndFolders(sTFolder) Then
                            Return False
                        End If
                    End If
                Next sTFolder
            ElseIf bFolders AndAlso pQualify_Dir Is Nothing Then
                ' Without a folder qualifier, bFolders returns only leaf folders. Checking C:\A,
                ' whose subfolders C:\A\B and C:\A\C have none of their own, returns C:\A\B and
                ' C:\A\C but not C:\A.
                listSelected.Add(sPath)
            End If
        Catch ex As Exception
            sError = vbNewLine & ex.Message
            fError = True
        End Try
EndProcess:

        If fError Then
            MsgBox("Unable to expand the directory/file tree node." & sError)
            Return False
        End If
        Return True
    End Function
#End Region


#Region "Delegate declarations."

    'Delegates defined here so that other delegate variable declarations may refer back to the delegate.
    'The delegates set typical sets of arguments within which the tree view window runsd  -- by calling
    'routines created within the main folder.
    '####################################################################################################
    '#######################  DELEGATE DEFINITIONS  #####################################################
    '####################################################################################################
    Public Delegate Function ProcessQualify_Dir(ByRef sPath As String) As Integer
    Public Delegate Function ProcessQualify_File(ByRef sPath As String) As Integer
    Public Delegate Sub ProcessCheckedNode_AP(ByVal nIndex As Integer)
    Public Delegate Function GetAirportData(ByRef aplist() As String, _
        ByRef nIndex As Integer, ByRef bNext As Boolean) As Boolean

    Public Delegate Function ProcessFormClosing() As Boolean
    Public Delegate Function MakeAirportNameNodeText(ByRef sAirportData() As String) As String


#End Region

End Class
