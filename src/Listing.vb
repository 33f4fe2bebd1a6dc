''' <summary>
''' The "Listings and Tools" window: one at a time, it lists the aircraft model, the static model or
''' both, a RIFF section, DICT parameter or BGL instruction a line. Show Item opens a window with the
''' bytes of the picked line; Save Listing writes the listing into the Listings folder.
''' </summary>
Public Class Listing
    ''' <summary>
    ''' The one shared listing window; Open reuses it until it is disposed, and FormClosed and
    ''' CloseForm set it back to Nothing so the next Open builds a new one.
    ''' </summary>
    Private Shared frmListing As Listing = Nothing
    ''' <summary>
    ''' Every byte window that btnShow_Click opens is registered here, so CloseShowWindow can find
    ''' it again by its title.
    ''' </summary>
    Private Shared listShow As New List(Of Form)

    ' For each line: the model it came from, and the offset and length of its bytes.
    Private listItems As New List(Of Tuple(Of Byte(), Integer, Integer))

    Public Shared Sub Open()
        If frmListing Is Nothing OrElse frmListing.IsDisposed Then
            frmListing = New Listing
            ' The window is placed at the main form's right edge only when it is created, so a
            ' window the user has moved keeps its place on later calls.
            frmListing.Location = New Point(SAMM.Right, SAMM.Top)
        End If
        frmListing.Show()
    End Sub

    Public Shared Sub CloseForm()
        CloseShowWindow("*")
        If frmListing IsNot Nothing Then
            frmListing.Close()
            frmListing = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Empties the list box and listItems together, which keeps line i of lbListing matching entry
    ''' i of listItems; the window itself stays open.
    ''' </summary>
    Public Shared Sub ClearForm()
        CloseShowWindow("*")
        If frmListing IsNot Nothing Then
            frmListing.lbListing.Items.Clear()
            frmListing.listItems.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Lets the window repaint, then waits n milliseconds, before the caller goes on.
    ''' </summary>
    Public Shared Sub RefreshAndWait(ByVal n As Integer)
        If frmListing IsNot Nothing Then frmListing.Refresh()
        ' DoEvents handles the paint messages queued by Refresh, so the window is drawn before
        ' Sleep blocks the thread.
        Application.DoEvents()
        Threading.Thread.Sleep(n)
    End Sub

    ''' <summary>
    ''' Closes the show window of that name; "*" closes them all.
    ''' </summary>
    Public Shared Sub CloseShowWindow(ByVal sName As String)
        ' Walks a copy, because removing from listShow while enumerating the list itself would
        ' throw; every window whose title matches is closed, not just the first.
        For Each frm As Form In listShow.ToArray()
            If sName = "*" OrElse frm.Text = sName Then
                listShow.Remove(frm)
                frm.Close()
            End If
        Next
    End Sub

    Public Shared Sub UpdateForm()
        If frmListing Is Nothing Then Exit Sub
        With frmListing
            ' BeginUpdate holds back redrawing until EndUpdate, so a long listing is not drawn
            ' line by line.
            .lbListing.BeginUpdate()
            .lbListing.Items.Clear()
            .listItems.Clear()
            ' rbStatic hides the aircraft and rbAC hides the static model; with rbBoth neither
            ' test stops, so both are listed, aircraft first.
            If Not .rbStatic.Checked Then .ListModel(data_AC, "Aircraft model: " & sName_Mdl_AC)
            If Not .rbAC.Checked Then .ListModel(data_Static, "Static model: " & sTitle_Static)
            .lbListing.EndUpdate()
        End With
    End Sub

    Private Sub AddLine(ByVal sLine As String, ByRef data() As Byte, ByVal iOffset As Integer, ByVal nSize As Integer)
        lbListing.Items.Add(sLine)
        ' AddLine is the only place lines are added here, so the list box and listItems always
        ' grow in step; the tuple keeps the array reference, with offset and length.
        listItems.Add(Tuple.Create(data, iOffset, nSize))
    End Sub

    ''' <summary>
    ''' Lists each RIFF section on a line, entering the container sections, then the DICT
    ''' parameters and the "BGL " code. A model not loaded (first byte 0) lists nothing.
    ''' </summary>
    Private Sub ListModel(ByRef data() As Byte, ByVal sTitle As String)
        ' Offset 12 skips the RIFF header (tag, size and form type), which the title line covers.
        Dim iOffset As Integer = 12
        Dim iEnd As Integer
        Dim sTag As String

        If data(0) = 0 Then Exit Sub
        AddLine(sTitle, data, 0, 12)
        iEnd = SectionSize(data, 0)
        ' SectionSize includes the 8-byte header, so iEnd is the whole RIFF length, and a section
        ' is read only while 8 header bytes still fit: with 1000 bytes, the last header can start
        ' at 992.
        Do While iOffset > 0 And iOffset < iEnd - 7
            sTag = GetStringFromBytes(data, iOffset, 4)
            If aContainerTags.Contains(sTag) Then
                ' A container gets only its 8-byte header as a line; the walk then steps into its
                ' body, so its child sections follow as lines of their own.
                AddLine(SectionHeader(data, iOffset, 0, ""), data, iOffset, 8)
                iOffset += 8
                Continue Do
            End If
            Select Case sTag
                Case "DICT"
                    AddLine(SectionHeader(data, iOffset, SIZE_DICTIONARY, "parameters"), data, iOffset, SectionSize(data, iOffset))
                    ' SectionEnd is the section's last byte, so the bound lets only whole records
                    ' through: with 32-byte records and a 64-byte body at 100, the end is 171 and
                    ' records start at 108 and 140.
                    For iRecord As Integer = iOffset + 8 To SectionEnd(data, iOffset) - SIZE_DICTIONARY + 1 Step SIZE_DICTIONARY
                        Dim iParam As Integer = BitConverter.ToInt32(data, iRecord + 4)
                        ' Records whose first Int32 is 0 are skipped, as are indices beyond
                        ' aParam; the value shown comes from aParam, not from the record's bytes.
                        If BitConverter.ToInt32(data, iRecord) <> 0 AndAlso iParam < aParam.Count() Then
                            AddLine("      " & Format(iParam, "0000") & "  " & aParam(iParam).Name & "  " & aParam(iParam).Type & " = " & CStr(aParam(iParam).Value), data, iRecord, SIZE_DICTIONARY)
                        End If
                    Next
                Case "BGL "
                    AddLine(SectionHeader(data, iOffset, 0, ""), data, iOffset, SectionSize(data, iOffset))
                    ListCode(data, iOffset)
                Case Else
                    AddLine(SectionHeader(data, iOffset, 0, ""), data, iOffset, SectionSize(data, iOffset))
            End Select
            ' Advancing by the full size, header included, lands on the next sibling section.
            iOffset += SectionSize(data, iOffset)
        Loop
    End Sub

    ''' <summary>
    ''' An instruction a line: offset, name and operands, parameters by name. A static model's
    ''' parameter block, which VAR_BASE32 points at, ends the code.
    ''' </summary>
    Private Sub ListCode(ByRef data() As Byte, ByVal iSection As Integer)
        Dim iOffset As Integer = iSection + 8
        ' iEnd is one past the section's last byte.
        Dim iEnd As Integer = SectionEnd(data, iSection) + 1
        Dim nOpCode, nSize As Integer
        Dim sLine As String

        ' A VAR_BASE32 operand counts from the instruction's own start, so a static model's code
        ' stops where its parameter block begins.
        If BitConverter.ToUInt16(data, iOffset) = OPCODE_BGL_VAR_BASE32 Then iEnd = iOffset + BitConverter.ToInt32(data, iOffset + 2)
        ' Stopping at iEnd - 1 keeps a full 2-byte opcode inside the code.
        Do While iOffset < iEnd - 1
            nOpCode = BitConverter.ToUInt16(data, iOffset)
            nSize = OpCodeSize(nOpCode, data, iOffset)
            If nSize <= 0 Then
                ' An unknown opcode gives no size to step by, so the rest of the code becomes one
                ' error line and the listing of this section ends.
                AddLine("   " & Format(iOffset, "x8") & "   " & BGL_ERROR & " 0x" & nOpCode.ToString("x4"), data, iOffset, iEnd - iOffset)
                Exit Sub
            End If
            sLine = "   " & Format(iOffset, "x8") & "   " & aOpCodes(nOpCode).Name & "   "
            Select Case nOpCode
                Case OPCODE_BGL_IFIN1, OPCODE_BGL_IFIN2
                    sLine &= GetParameterName(data, iOffset + 4, -1) & " " & BitConverter.ToInt16(data, iOffset + 6) & ".." & BitConverter.ToInt16(data, iOffset + 8)
                Case OPCODE_BGL_IFMSK
                    sLine &= GetParameterMask(data, iOffset + 4)
                Case OPCODE_BGL_IFINF1
                    sLine &= GetParameterName(data, iOffset + 6, -1) & " " & GetSinglesFromBytes(data, iOffset + 8, 2, "0.00", "..", False)
                Case OPCODE_BGL_ANIMATE
                    sLine &= GetParameterName(data, iOffset + 6, BitConverter.ToInt32(data, iOffset + 2))
                Case OPCODE_BGL_TEXTURE_LIST
                    For iEntry As Integer = iOffset + 8 To iOffset + nSize - SIZE_TEXTURE Step SIZE_TEXTURE
                        sLine &= GetStringFromBytes(data, iEntry + 16, 64) & "  "
                    Next
                Case Else
                    ' Other instructions show at most 16 operand bytes; Show Item gives all of
                    ' them.
                    sLine &= GetHexStringFromBytes(data, iOffset + 2, Math.Min(nSize - 2, 16), False, True)
            End Select
            AddLine(sLine, data, iOffset, nSize)
            iOffset += nSize
        Loop
        ' Only when VAR_BASE32 set iEnd before the section end is there a trailing block to list;
        ' otherwise iEnd is SectionEnd + 1 and nothing is added.
        If iEnd <= SectionEnd(data, iSection) Then AddLine("   " & Format(iEnd, "x8") & "   Parameter block", data, iEnd, SectionEnd(data, iSection) + 1 - iEnd)
    End Sub

    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBoth.CheckedChanged, rbAC.CheckedChanged, rbStatic.CheckedChanged
        ' CheckedChanged fires for the button being cleared as well as the one being set; testing
        ' Checked rebuilds the listing once per switch.
        If CType(sender, RadioButton).Checked Then UpdateForm()
    End Sub

    Private Sub btnShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShow.Click, lbListing.DoubleClick
        Dim iItem As Integer = lbListing.SelectedIndex
        Dim frmShow As New Form
        Dim tb As New TextBox

        If iItem < 0 Then Exit Sub
        Dim item As Tuple(Of Byte(), Integer, Integer) = listItems(iItem)
        Dim sText As String = lbListing.Items(iItem).ToString() & vbCrLf & vbCrLf
        ' Rows hold 16 bytes and are labelled with offsets in the model: offset 0x20 with length
        ' 40 gives rows at 0x20 and 0x30 of 16 bytes and 0x40 with 8.
        For iLine As Integer = item.Item2 To item.Item2 + item.Item3 - 1 Step 16
            sText &= Format(iLine, "x8") & "   " & GetHexStringFromBytes(item.Item1, iLine, Math.Min(16, item.Item2 + item.Item3 - iLine), False, True) & vbCrLf
        Next
        tb.Multiline = True
        tb.ScrollBars = ScrollBars.Both
        tb.Font = lbListing.Font
        tb.Dock = DockStyle.Fill
        tb.Text = sText
        ' The trimmed line becomes the title, which is what CloseShowWindow matches on.
        frmShow.Text = lbListing.Items(iItem).ToString().Trim()
        frmShow.Size = New Size(640, 400)
        frmShow.Controls.Add(tb)
        listShow.Add(frmShow)
        frmShow.Show()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim listLines As New List(Of String)
        ' The file is named after the static model, or "Listing" when it has no name, and a later
        ' save of the same name overwrites it.
        Dim sPath As String = Application.StartupPath & "\Listings\" & If(sName_Static <> "", sName_Static, "Listing") & ".txt"

        For Each sLine As String In lbListing.Items
            listLines.Add(sLine)
        Next
        ' The message appears only when WriteTextFile_List reports success.
        If WriteTextFile_List(sPath, listLines) Then MsgBox("Listing saved to """ & sPath & """.")
    End Sub

    Private Sub Listing_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Only the shared instance clears the shared field, so an older window closing cannot drop
        ' a newer one.
        If frmListing Is Me Then frmListing = Nothing
    End Sub

End Class
