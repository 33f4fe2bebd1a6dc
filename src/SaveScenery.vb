''' <summary>
''' A modal dialog that places a static model into scenery and returns the placement XML it wrote.
''' Open stores the model name in a shared field, shows the form and returns sXML, which stays empty
''' unless SaveFile reached the point of building it. On load, the form reads the model's existing
''' XML (or shared defaults) into fields that hold latitude and longitude as signed decimal degrees
''' and altitude as a metre string, and DisplayPos renders them in the chosen position format and
''' altitude unit. LostFocus handlers parse edited text back into those fields through EvaluatePos.
''' SaveFile writes the XML, compiles it into a BGL, copies the BGL and textures into the chosen
''' scenery folder, and always closes the form.
''' </summary>
Public Class SaveScenery

    ''' <summary>
    ''' Shared so Open can return it after the instance is disposed; Open clears it first so a
    ''' cancelled dialog returns an empty string.
    ''' </summary>
    Private Shared sXML As String = ""
    ''' <summary>
    ''' Shared because Open sets it before ShowDialog, and the instance's Load handler needs it to
    ''' find the model's XML file.
    ''' </summary>
    Private Shared sName_Static As String = ""
    Private nLat As Double
    Private nLon As Double
    ''' <summary>
    ''' Always metres, kept as text whatever unit is displayed; FormatElev converts it to feet only
    ''' for display.
    ''' </summary>
    Private sAlt_M As String
    Private sComplexity As String

    Public Shared Function Open(ByVal sName_Static_ As String) As String

        Dim mySaveScenery As New SaveScenery
        sXML = ""
        sName_Static = sName_Static_
        ' ShowDialog blocks until the form closes, which SaveFile does itself after building sXML.
        mySaveScenery.ShowDialog()
        mySaveScenery.Dispose()
        mySaveScenery = Nothing
        Return sXML

    End Function

    Private Sub MakeXML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim listXML As New List(Of String)
        Dim sFileName As String

        Text = APP_ABBREVIATION & " - Place Static Model"

        ' If no format flag was saved, decimal degrees is the default.
        If (Common.bPosn_DDdddd Or Common.bPosn_DDMMmm Or Common.bPosn_DDMMSS) Then
            rbDDdddd.Checked = Common.bPosn_DDdddd
            rbDDMMmm.Checked = Common.bPosn_DDMMmm
            rbDDMMSS.Checked = Common.bPosn_DDMMSS
        Else
            rbDDdddd.Checked = True
        End If
        rbFt.Checked = Common.bUnits_Alt_Ft
        rbM.Checked = Not Common.bUnits_Alt_Ft

        sFileName = Common.sPath_Folder_Models & "\" & Common.sName_Static_Base & "\" & sName_Static
        If Utilities.ReadTextFile_List(sFileName & ".xml", listXML) Then
            ' On an unparsable value EvaluatePos returns 1000, and that sentinel is stored as it
            ' stands.
            nLat = EvaluatePos(Utilities.GetVarFromList("lat", listXML), 90, "NS")
            nLon = EvaluatePos(Utilities.GetVarFromList("lon", listXML), 180, "EW")
            sAlt_M = Utilities.GetVarFromList("alt", listXML)
            ' Altitude in the file may carry a unit suffix: "328F" becomes 328 / 3.28 = 100
            ' metres, "100M" is stripped to "100", and a value with no suffix is kept unchanged.
            If (sAlt_M.EndsWith("F", StringComparison.OrdinalIgnoreCase)) Then
                sAlt_M = (Val(sAlt_M) / 3.28).ToString
            ElseIf (sAlt_M.EndsWith("M", StringComparison.OrdinalIgnoreCase)) Then
                sAlt_M = sAlt_M.Substring(0, sAlt_M.Length - 1)
            End If
            chkAltIsAGL.Checked = Utilities.GetVarFromList("altitudeIsAgl", listXML).Equals("True", StringComparison.InvariantCultureIgnoreCase)
            tbPitch.Text = Utilities.GetVarFromList("pitch", listXML)
            tbBank.Text = Utilities.GetVarFromList("bank", listXML)
            tbHeading.Text = Utilities.GetVarFromList("heading", listXML)
            cbComplexity.SelectedItem = Utilities.GetVarFromList("imageComplexity", listXML)
        Else
            nLat = Common.nDefault_Lat
            nLon = Common.nDefault_Lon
            sAlt_M = "0"
            chkAltIsAGL.Checked = True
            tbPitch.Text = "0"
            tbBank.Text = "0"
            tbHeading.Text = Common.nDefault_Hdg.ToString
        End If
        ' Writing the text boxes raises TextChanged, so the Go button state is refreshed from here
        ' too.
        DisplayPos()

    End Sub

    Private Sub EnableControls()

        Dim bEnable As Boolean

        ' Only latitude, longitude and altitude must be non-empty; pitch, bank and heading may be
        ' blank.
        bEnable = (tbLat.Text <> "") And (tbLon.Text <> "") And (tbAlt.Text <> "")
        btnGo.Enabled = bEnable

    End Sub

    Private Sub tb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbLat.TextChanged, tbLon.TextChanged, tbAlt.TextChanged, tbBank.TextChanged, tbHeading.TextChanged, tbPitch.TextChanged

        EnableControls()

    End Sub
    Private Sub rbDDdd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDDdddd.CheckedChanged, rbDDMMmm.CheckedChanged, rbDDMMSS.CheckedChanged, rbFt.CheckedChanged, rbM.CheckedChanged

        ' The chosen formats are kept for the next placement and written to SAMM.ini.
        If sender Is rbFt Or sender Is rbM Then
            Common.bUnits_Alt_Ft = rbFt.Checked
        Else
            Common.bPosn_DDdddd = rbDDdddd.Checked
            Common.bPosn_DDMMmm = rbDDMMmm.Checked
            Common.bPosn_DDMMSS = rbDDMMSS.Checked
        End If

        ' Redisplay comes from the stored fields, not the current text, so switching format or
        ' unit never re-parses what is shown.
        Call DisplayPos()
        EnableControls()

    End Sub

    Private Sub tbLat_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLat.LostFocus

        Dim nValue As Double

        If tbLat.Text <> "" Then
            nValue = EvaluatePos(tbLat.Text, 90, "NS")
            ' A parse error returns 1000, so this bound rejects it; negative (southern) values
            ' pass because the sign comes from the prefix.
            If nValue < 90 Then
                nLat = nValue
                tbLat.Text = FormatPos(nLat, True)
            Else
                MsgBox("Latitude is invalid")
                ' Focus goes back to the box so the entry is corrected before moving on.
                tbLat.Focus()
            End If
        End If
    End Sub

    Private Sub tbLon_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLon.LostFocus

        Dim nValue As Double

        If tbLon.Text <> "" Then
            nValue = EvaluatePos(tbLon.Text, 180, "EW")
            If nValue < 180 Then
                nLon = nValue
                tbLon.Text = FormatPos(nLon, False)
            Else
                MsgBox("Longitude is invalid")
                tbLon.Focus()
            End If
        End If

    End Sub

    Private Sub tbAlt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbAlt.LostFocus

        Dim nAlt As Double
        If tbAlt.Text <> "" Then
            ' Commas become periods because Val only reads a period as the decimal point.
            nAlt = Val(tbAlt.Text.Replace(",", "."))
            If rbFt.Checked Then
                ' Feet are converted to metres so sAlt_M stays in metres: 328 ft becomes 100,
                ' stored as "100.00".
                nAlt = nAlt / 3.28
            End If
            ' ToString uses the current culture and may produce a comma, which FormatElev and
            ' SaveFile both replace.
            sAlt_M = nAlt.ToString("####0.00")
            tbAlt.Text = FormatElev(sAlt_M)
        End If

    End Sub
    Private Sub DisplayPos()

        tbLat.Text = FormatPos(nLat, True)
        tbLon.Text = FormatPos(nLon, False)
        tbAlt.Text = FormatElev(sAlt_M)

    End Sub
    ''' <summary>
    ''' Renders signed decimal degrees in the selected format, using "*" as the degree mark that
    ''' EvaluatePos also accepts. In decimal mode the sign stays and no letter is added: -122.25
    ''' gives "-122.25*". Otherwise a hemisphere letter is prefixed: 47.5 gives "N47* 30.0'" as
    ''' degrees and minutes, and 47.5125 gives "N47* 30' 45.0"" with seconds.
    ''' </summary>
    Private Function FormatPos(ByVal nDDdd As Double, ByVal bLat As Boolean) As String

        Dim nDD As Double
        Dim nMM As Double
        Dim nSS As Double
        Dim sText As String

        If rbDDdddd.Checked Then
            sText = Format(nDDdd, "#00.0#########") & "*"
        Else
            sText = GetPosPrefix(nDDdd, bLat)
            ' The prefix has already been taken from the signed value, so the rest is built from
            ' the magnitude.
            nDDdd = Math.Abs(nDDdd)
            nDD = Int(nDDdd)
            nMM = (nDDdd - nDD) * 60
            If rbDDMMmm.Checked Then
                sText += (Format(nDD, "#00") & "* " & Format(nMM, "00.0#######") & "'")
            Else
                nSS = Int(nMM)
                sText += (Format(nDD, "#00") & "* " & Format(nSS, "00") & "' " & _
                    Format((nMM - nSS) * 60, "00.0#####") & """")
            End If
        End If

        Return sText

    End Function
    ''' <summary>
    ''' Takes metres and returns feet to one decimal when feet are selected ("100" becomes "328.0"),
    ''' otherwise metres to two decimals; an empty string stays empty.
    ''' </summary>
    Private Function FormatElev(ByVal sAlt As String) As String

        If sAlt <> "" Then
            sAlt = sAlt.Replace(",", ".")
            If rbFt.Checked Then
                sAlt = Format(Val(sAlt) * 3.28, "#####0.0")
            Else
                sAlt = Format(Val(sAlt), "#####0.00")
            End If
        End If

        Return sAlt

    End Function

    Private Function GetPosPrefix(ByRef nPos As Double, _
        ByVal bLat As Boolean) As String

        Dim sPrefix As String
        If bLat Then
            If (nPos < 0) Then
                sPrefix = "S"
            Else
                sPrefix = "N"
            End If
        Else
            If (nPos < 0) Then
                sPrefix = "W"
            Else
                sPrefix = "E"
            End If
        End If

        Return sPrefix

    End Function

    ''' <summary>
    ''' Returns signed decimal degrees, or 1000 on any error. Up to three numeric segments are read
    ''' as degrees (below nMax), minutes and seconds (each below 60), each optionally followed by
    ''' "*", "'" or a double quote. Success only comes when the scanner reaches the end right after
    ''' a segment. Example: "N47* 30' 45" gives 47 + 30/60 + 45/3600 = 47.5125, and "S10 30" gives
    ''' -10.5.
    ''' </summary>
    Private Function EvaluatePos(ByVal sPos As String, _
        ByVal nMax As Integer, ByVal sLead As String) As Double

        ' ****************************************
        ' Evaluates a user entered position string
        ' ****************************************
        ' Supported representations are:
        '   -dd mm' ss"/ddd.dddd
        ' Note that North, South, East, West,
        '   and +/- signs are all OK

        Dim bErr As Boolean = False
        Dim sChar As String
        Dim bMinus As Boolean

        Dim n1 As Integer
        Dim n2 As Integer
        Dim nSegs As Integer
        Dim nLen As Integer
        Dim nInt As Double
        Dim nDD As Double

        sPos = sPos.Replace(",", ".")
        If sPos <> "" Then
            n1 = 0
            sChar = sPos.Substring(0, 1).ToUpper
            ' A non-digit first character, including "-", is treated as a prefix and skipped; it
            ' must be one of the hemisphere letters in sLead or a sign.
            If Not IsNumeric(sChar) Then
                n1 += 1
            End If
            bErr = True
            ' The sign depends only on the first character; N, E, "+" or a leading digit all give
            ' a positive result.
            bMinus = (sChar = "-") Or (sChar = "S") Or (sChar = "W")
            If (n1 = 0) Or ((sLead & "+-").IndexOf(sChar, StringComparison.InvariantCultureIgnoreCase) <> -1) Then
                ' The appended "|" stops every digit run, so Chars(n1 + n2) never reads past the
                ' end.
                sPos = sPos.Substring(n1).Trim & "|" ' Guard byte!
                n1 = 0
                nLen = sPos.Length - 1
                nSegs = 1
                While (n1 < nLen)
                    n2 = 0
                    Do
                        sChar = CStr(sPos.Chars(n1 + n2))
                        If (("0123456789.").IndexOf(sChar, StringComparison.InvariantCultureIgnoreCase) = -1) Then
                            Exit Do
                        End If
                        n2 += 1
                    Loop
                    ' A segment with no digits is an error.
                    If n2 = 0 Then
                        Exit While
                    End If
                    nInt = Val(sPos.Substring(n1, n2))
                    n1 += n2
                    Select Case nSegs
                        Case 1 ' DD compt
                            If nInt >= nMax Then Exit While
                            nDD = nInt
                        Case 2 ' mm compt
                            If nInt >= 60 Then Exit While
                            nDD += nInt / 60
                        Case 3 ' ss compt
                            If nInt >= 60 Then Exit While
                            nDD += nInt / 3600
                        Case Else
                            Exit While
                    End Select
                    If ("*'""").IndexOf(sPos.Chars(n1)) >= 0 Then
                        n1 += 1
                    End If
                    ' nLen is the index of the guard, so reaching it means the whole string was
                    ' consumed.
                    If n1 >= nLen Then
                        bErr = False
                        Exit While
                    End If
                    n2 = 0
                    ' Skips separators such as spaces up to the next digit or letter.
                    While ((n1 + n2) < nLen)
                        sChar = sPos.Substring(n1 + n2, 1).ToUpper
                        If (("0123456789.,ABCDEFGHIJKLMNOPQRSTUVWXYZ").IndexOf(sChar) >= 0) Then
                            Exit While
                        End If
                        n2 += 1
                    End While
                    n1 += n2
                    ' A letter where the next number should be, such as a trailing "N" in "47
                    ' 30N", ends the parse as an error.
                    If (("0123456789.,*'""").IndexOf(sChar) = -1) Then
                        Exit While
                    End If
                    nSegs += 1
                End While
            End If
        Else
            bErr = True
        End If
        If Not bErr Then
            If bMinus Then nDD = -nDD
        Else
            ' 1000 is above any valid latitude or longitude, which lets callers test a single
            ' bound.
            nDD = 1000
        End If
        EvaluatePos = nDD

    End Function

    Private Sub SaveFile()

        Dim sFileName_XML As String
        Dim sData As String
        Dim sNewFolder As String
        Dim sFolder_Static As String
        Dim sFolder_Textures As String
        Dim sGuid As String
        Dim nResult As Integer
        Dim bNoCopy As Boolean
        Dim bMultipleFiles As Boolean

        sFolder_Textures = ""
        sFolder_Static = Common.sPath_Folder_Models & "\" & Common.sName_Static_Base
        ' An empty result means the folder dialog was cancelled; the form still closes below.
        sNewFolder = Utilities.BrowseFolders(Common.sPath_Scenery_Save, _
            "Please select scenery folder")
        If sNewFolder <> "" Then
            Common.sPath_Scenery_Save = sNewFolder
            ' The target always ends in "\scenery", so that eight-character suffix can be removed
            ' later to reach its parent folder.
            If Not sNewFolder.EndsWith("\scenery", StringComparison.InvariantCultureIgnoreCase) Then
                sNewFolder += "\scenery"
            End If
            ' The XML and compiled BGL are produced in the model's own folder, then copied to the
            ' target.
            sFileName_XML = sFolder_Static & "\" & sName_Static & ".xml"
            sGuid = Utilities.GuidToFS9Format(Guid.NewGuid.ToString)
            ' The text boxes are re-parsed here; a failed parse gives 1000, which exceeds 180 for
            ' either coordinate.
            If EvaluatePos(tbLat.Text, 90, "NS") > 180 Or EvaluatePos(tbLon.Text, 180, "EW") > 180 Then
                MsgBox("One or both of ""Latitude"" and ""Longitude"" are still invalid.")
            Else
                ' Latitude, longitude and altitude come from the stored fields, the rest from the
                ' text boxes, with commas made into periods. One GUID ties the SceneryObject to
                ' its ModelData, and the model name is escaped for XML.
                sXML = "<FSData version=""9.0""" & vbCrLf & _
                "  xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'" & vbCrLf & _
                "  xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">" & vbCrLf & _
                vbCrLf & _
                "<SceneryObject" & vbCrLf & _
                "  lat = """ & Replace(nLat.ToString("#0.0#########"), ",", ".") & """" & vbCrLf & _
                "  lon = """ & Replace(nLon.ToString("#0.0#########"), ",", ".") & """" & vbCrLf & _
                "  alt = """ & Replace(sAlt_M, ",", ".") & "M""" & vbCrLf & _
                "  altitudeIsAgl = """ & chkAltIsAGL.Checked.ToString.ToUpper & """" & vbCrLf & _
                "  pitch = """ & Replace(tbPitch.Text, ",", ".") & """" & vbCrLf & _
                "  bank = """ & Replace(tbBank.Text, ",", ".") & """" & vbCrLf & _
                "  heading = """ & Replace(tbHeading.Text, ",", ".") & """" & vbCrLf & _
                "  imageComplexity = """ & cbComplexity.Text & """ >" & vbCrLf & _
                "  <LibraryObject name=""" & sGuid & """" & vbCrLf & _
                "                 scale=""1.0"" />" & vbCrLf & _
                "</SceneryObject>" & vbCrLf & _
                vbCrLf & _
                "<ModelData name=""" & sGuid & """ sourceFile=""" & System.Security.SecurityElement.Escape(sName_Static) & ".mdl"" />" & vbCrLf & _
                "</FSData>"
                ' A failed write, compile or copy skips every later step, but sXML has already
                ' been set and is returned by Open.
                If Utilities.WriteTextFile(sFileName_XML, sXML, False, False) Then
                    If Common.CompileBGL(sFileName_XML) Then
                        sData = "\" & sName_Static & ".bgl"
                        ' No copy is made when the target equals the model folder; otherwise a
                        ' positive CopyFile result counts as success.
                        If sNewFolder.Equals(sFolder_Static, StringComparison.InvariantCultureIgnoreCase) OrElse _
                            Utilities.CopyFile(sFolder_Static & sData, sNewFolder & sData, True) > 0 Then
                            If chkUseMain.Checked Then
                                ' This runs on the copied BGL in the target folder.
                                MakeStaticMDL.SingleLayerTextures(sNewFolder & sData)
                            End If
                            ' Removes "\scenery" so the texture folder is created beside it.
                            sNewFolder = sNewFolder.Substring(0, sNewFolder.Length - 8)
                            sFolder_Textures = sNewFolder & "\texture"
                            If Not chkUseMain.Checked Then
                                ' When the main texture folder is not used, textures go into a
                                ' subfolder named after the last element of the texture source
                                ' path.
                                sFolder_Textures += "\" & Utilities.GetLastPathElement(Common.sPath_Textures_Source) & "\"
                            End If
                            Common.sMsg_Confirm = "Static aircraft scenery model "
                            bNoCopy = False
                            If Not sNewFolder.Equals(sFolder_Static, StringComparison.InvariantCultureIgnoreCase) Then
                                If Not chkUseMain.Checked Then
                                    ' That subfolder is emptied first; if deleting fails, no
                                    ' textures are copied and no message is shown.
                                    bNoCopy = Not Utilities.DeleteFilesInFolder(sFolder_Textures, FileIO.SearchOption.SearchTopLevelOnly)
                                End If
                                If bNoCopy = False Then
                                    ' A negative result means the copy failed, and zero means it
                                    ' succeeded but found duplicate file names.
                                    nResult = Common.SaveTexturesForUse(sFolder_Static, sNewFolder, chkUseMain.Checked)
                                    bNoCopy = (nResult < 0)
                                    bMultipleFiles = (nResult = 0)
                                End If
                            End If
                            If Not bNoCopy Then
                                Common.sMsg_Confirm += "and textures saved to folder " & Chr(34) & sNewFolder & Chr(34)
                                If bMultipleFiles Then
                                    Common.sMsg_Confirm += " However, while copying texture files, SAMM encountered multiple files having the same name.  This may or may not represent a problem."
                                End If
                                If Common.sMsg_Confirm <> "" Then
                                    MsgBox(Common.sMsg_Confirm)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The form closes after every attempt, whatever the outcome, ending ShowDialog in Open.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Stores the current position and heading as the defaults Load uses when a model has no XML
    ''' yet; an empty heading becomes 0 through Val.
    ''' </summary>
    Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        Common.nDefault_Lat = nLat
        Common.nDefault_Lon = nLon
        Common.nDefault_Hdg = Val(tbHeading.Text)
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        SaveFile()
    End Sub
End Class
