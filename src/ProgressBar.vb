''' <summary>
''' Runs up to two independent progress windows, slot 1 and slot 2, through shared fields, so
''' callers never hold a form reference. A NewProgressBar call stores max, value and text and starts
''' a 500 ms timer, and the window is only built when that timer ticks. Update and Inc calls made
''' before the tick edit the stored fields, which the tick then applies; after it they change the
''' form directly. The Abort button sets the shared bAbort flag, NewProgressBar clears it, and
''' DoEvents calls let that click be handled while the caller's work runs.
''' </summary>
Public Class ProgressBar

    ''' <summary>
    ''' Slot 1 state: stored max, value and text are the source of truth until the window exists,
    ''' and the form field stays Nothing until the timer tick creates it.
    ''' </summary>
    Private Shared nPBMax_1 As Long = 0
    Private Shared nPBValue_1 As Long = 0
    Private Shared sPBInform_1 As String = ""
    Private Shared sPBOwner_1 As String = ""
    Private Shared frmProgressBar_1 As ProgressBar = Nothing
    Private Shared tmrPB_1 As Timer

    Private Shared nPBMax_2 As Long = 0
    Private Shared nPBValue_2 As Long = 0
    Private Shared sPBInform_2 As String = ""
    Private Shared sPBOwner_2 As String = ""
    Private Shared frmProgressBar_2 As ProgressBar = Nothing
    Private Shared tmrPB_2 As Timer

    ''' <summary>
    ''' Open windows in opening order; its count sets the offset of the next window opened, so a
    ''' closed window must be removed from it.
    ''' </summary>
    Private Shared listPB As New List(Of ProgressBar)

    Public Shared Sub NewProgressBar_1(ByVal nMax As Long, ByVal sInform As String, ByVal sOwner As String)
        nPBMax_1 = nMax : nPBValue_1 = 0 : sPBInform_1 = sInform : sPBOwner_1 = sOwner
        tmrPB_1 = New Timer
        AddHandler tmrPB_1.Tick, AddressOf CreateProgressBar_1
        ' If CloseProgressBar_1 runs before this first tick, it stops the timer and the window
        ' never appears.
        tmrPB_1.Interval = 500
        tmrPB_1.Start()
        ' Clears any abort request left over from an earlier run.
        bAbort = False
    End Sub

    Public Shared Sub NewProgressBar_2(ByVal nMax As Long, ByVal sInform As String, ByVal sOwner As String)
        nPBMax_2 = nMax : nPBValue_2 = 0 : sPBInform_2 = sInform : sPBOwner_2 = sOwner
        tmrPB_2 = New Timer
        AddHandler tmrPB_2.Tick, AddressOf CreateProgressBar_2
        tmrPB_2.Interval = 500
        tmrPB_2.Start()
        bAbort = False
    End Sub

    ''' <summary>
    ''' Timer tick handler. The window is created once, or takes the new settings when it is
    ''' already open, then the timer is stopped and disposed so the tick cannot open it again.
    ''' </summary>
    Public Shared Sub CreateProgressBar_1(ByVal sender As Object, ByVal e As EventArgs)
        If frmProgressBar_1 Is Nothing Then
            frmProgressBar_1 = New ProgressBar
            OpenPB(frmProgressBar_1, nPBMax_1, nPBValue_1, sPBInform_1, sPBOwner_1)
        Else
            ModifyPB(frmProgressBar_1, nPBMax_1, nPBValue_1, sPBInform_1)
        End If
        tmrPB_1.Stop()
        tmrPB_1.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same as CreateProgressBar_1, using the slot 2 fields and timer.
    ''' </summary>
    Public Shared Sub CreateProgressBar_2(ByVal sender As Object, ByVal e As EventArgs)
        If frmProgressBar_2 Is Nothing Then
            frmProgressBar_2 = New ProgressBar
            OpenPB(frmProgressBar_2, nPBMax_2, nPBValue_2, sPBInform_2, sPBOwner_2)
        Else
            ModifyPB(frmProgressBar_2, nPBMax_2, nPBValue_2, sPBInform_2)
        End If
        tmrPB_2.Stop()
        tmrPB_2.Dispose()
        Application.DoEvents()
    End Sub

    Public Shared Sub UpdateProgressBars_1(ByVal nMax As Long, ByVal nValue As Long, ByVal sInform As String)
        If frmProgressBar_1 IsNot Nothing Then
            frmProgressBar_1.btnAbort.Focus()
            ' Once the window is open, ModifyPB treats any negative max or value, and an empty
            ' text, as leave unchanged.
            ModifyPB(frmProgressBar_1, nMax, nValue, sInform)
        Else
            ' Before the window exists, -1 and an empty string mean leave unchanged; for example,
            ' UpdateProgressBars_1(-1, 40, "") sets only the stored value to 40, which the tick
            ' will show.
            If nMax <> -1 Then nPBMax_1 = nMax
            If nValue <> -1 Then nPBValue_1 = nValue
            If sInform <> "" Then sPBInform_1 = sInform
        End If
    End Sub

    Public Shared Sub UpdateProgressBars_2(ByVal nMax As Long, ByVal nValue As Long, ByVal sInform As String)
        If frmProgressBar_2 IsNot Nothing Then
            frmProgressBar_2.btnAbort.Focus()
            ModifyPB(frmProgressBar_2, nMax, nValue, sInform)
        Else
            If nMax <> -1 Then nPBMax_2 = nMax
            If nValue <> -1 Then nPBValue_2 = nValue
            If sInform <> "" Then sPBInform_2 = sInform
        End If
    End Sub

    Public Shared Sub IncProgressBar_1(ByVal nInc As Integer)
        ' Zero or negative increments are ignored, but DoEvents still runs so a pending Abort
        ' click can be handled.
        If nInc > 0 Then
            If frmProgressBar_1 IsNot Nothing Then
                frmProgressBar_1.btnAbort.Focus()
                IncrementPB(frmProgressBar_1, nInc)
            Else
                nPBValue_1 = nPBValue_1 + nInc
            End If
        End If
        Application.DoEvents()
    End Sub

    Public Shared Sub IncProgressBar_2(ByVal nInc As Integer)
        If nInc > 0 Then
            If frmProgressBar_2 IsNot Nothing Then
                frmProgressBar_2.btnAbort.Focus()
                IncrementPB(frmProgressBar_2, nInc)
            Else
                nPBValue_2 = nPBValue_2 + nInc
            End If
        End If
        Application.DoEvents()
    End Sub

    Public Shared Sub CloseProgressBar_1()
        If frmProgressBar_1 IsNot Nothing Then
            ' Removed from the list before closing so the next window opens at an offset matching
            ' the windows still open.
            listPB.Remove(frmProgressBar_1)
            frmProgressBar_1.Close()
            frmProgressBar_1.Dispose()
            frmProgressBar_1 = Nothing
        End If
        ' Stops a timer that has not ticked yet, so no window is created after the close.
        If tmrPB_1 IsNot Nothing Then
            tmrPB_1.Stop()
            tmrPB_1.Dispose()
        End If
    End Sub

    Public Shared Sub CloseProgressBar_2()
        If frmProgressBar_2 IsNot Nothing Then
            listPB.Remove(frmProgressBar_2)
            frmProgressBar_2.Close()
            frmProgressBar_2.Dispose()
            frmProgressBar_2 = Nothing
        End If
        If tmrPB_2 IsNot Nothing Then
            tmrPB_2.Stop()
            tmrPB_2.Dispose()
        End If
    End Sub

    Public Shared Sub CloseProgressBars()
        CloseProgressBar_1()
        CloseProgressBar_2()
    End Sub

    Private Shared Sub OpenPB(ByVal pb As ProgressBar, ByVal nMax As Long, ByVal nValue As Long, ByVal sInform As String, ByVal sOwner As String)
        pb.Text = APP_TITLE
        ' Each already open window pushes this one down and right by a fifth of SAMM's size; with
        ' SAMM at (100, 50) and 800x600 and one bar open, Top is 50 + 120 = 170 and Left is 100 +
        ' 160 = 260.
        pb.Top = SAMM.Top + (SAMM.Size.Height \ 5) * listPB.Count
        pb.Left = SAMM.Left + (SAMM.Size.Width \ 5) * listPB.Count
        listPB.Add(pb)
        pb.lblInform.Text = sInform
        ' The control's Maximum is an Integer, so a larger Long max is capped before CInt to avoid
        ' overflow.
        If nMax > Integer.MaxValue Then nMax = Integer.MaxValue
        pb.pbPB.Maximum = CInt(nMax)
        pb.pbPB.Minimum = 0
        ' A value above max is shown as full, and a negative value leaves the new bar at its
        ' default of 0.
        If nValue > pb.pbPB.Maximum Then
            pb.pbPB.Value = pb.pbPB.Maximum
        ElseIf nValue >= 0 Then
            pb.pbPB.Value = CInt(nValue)
        End If
        pb.Show()
        Application.DoEvents()
    End Sub

    Private Shared Sub ModifyPB(ByVal pb As ProgressBar, ByVal nMax As Long, ByVal nValue As Long, ByVal sInform As String)
        If nMax >= 0 Then
            If nMax > Integer.MaxValue Then nMax = Integer.MaxValue
            pb.pbPB.Maximum = CInt(nMax)
        End If
        ' Same clamp as OpenPB; for example, value 150 with max 100 shows 100.
        If nValue > pb.pbPB.Maximum Then
            pb.pbPB.Value = pb.pbPB.Maximum
        ElseIf nValue >= 0 Then
            pb.pbPB.Value = CInt(nValue)
        End If
        ' Recentres after the text changes, using the label's width at that moment.
        If sInform <> "" Then
            pb.lblInform.Text = sInform
            CenterInform(pb)
        End If
    End Sub

    Private Shared Sub IncrementPB(ByVal pb As ProgressBar, ByVal nInc As Integer)
        ' Caps at the maximum; for example, value 95, max 100 and increment 10 give 100, not 105.
        If pb.pbPB.Value + nInc <= pb.pbPB.Maximum Then
            pb.pbPB.Value += nInc
        Else
            pb.pbPB.Value = pb.pbPB.Maximum
        End If
        Application.DoEvents()
    End Sub

    Private Shared Sub CenterInform(ByVal pb As ProgressBar)
        Dim p As Point = pb.lblInform.Location
        Dim nLen As Integer = pb.lblInform.Size.Width
        ' Centres against the form's outer width; a 400-wide form and a 150-wide label give X =
        ' 125, keeping the label's Y.
        p.X = (pb.Size.Width - nLen) \ 2
        pb.lblInform.Location = p
    End Sub

    Private Sub ProgressBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterInform(Me)
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        ' Only sets the flag; the window stays open until the caller checks bAbort and closes it.
        bAbort = True
    End Sub
End Class
