''' <summary>
''' Shows a message in a form that does not block the caller; the form opens after a delay and can
''' close itself after a set time. MsgBox_NonModal saves the message, close time and abort-button
''' flag in shared fields, then starts the one-shot tmrMB, whose tick calls OpenBox. OpenBox closes
''' any earlier form, centres the new one on SAMM and shows it. CloseMsgBox cancels an open that is
''' still waiting, or closes the form that is shown.
''' </summary>
Public Class MessageBox_NonModal
    Private Shared tmrMB As Timer
    Private Shared frmMessageBox As MessageBox_NonModal = Nothing
    Private Shared tmrMessageBox As New Timer
    Private Shared sMBMessage As String = ""
    Private Shared nMBCloseAfter As Integer = -1
    Private Shared bAbortButton As Boolean = False

    Public Shared Sub MsgBox_NonModal(ByVal sMsg As String, ByVal nDelay As Integer, ByVal nClose As Integer, ByVal bAbortBtn As Boolean)
        sMBMessage = sMsg
        nMBCloseAfter = nClose
        bAbortButton = bAbortBtn

        ' Zero becomes 10 ms because a Windows Forms Timer rejects an interval of 0.
        If nDelay = 0 Then nDelay = 10

        ClearTimer(tmrMB)
        tmrMB = New Timer                               'Delay opening of the "non-modal" message box
        AddHandler tmrMB.Tick, AddressOf OpenMsgBox_NonModal
        tmrMB.Interval = nDelay
        tmrMB.Start()
    End Sub

    Private Shared Sub OpenMsgBox_NonModal(ByVal sender As System.Object, ByVal e As EventArgs)
        ' The timer fires only once: it is stopped and disposed on its first tick.
        tmrMB.Stop()
        tmrMB.Dispose()
        OpenBox(sMBMessage, nMBCloseAfter, bAbortButton)
    End Sub

    Public Shared Sub CloseMsgBox()                     'Close during delay or after opening
        If tmrMB IsNot Nothing Then
            tmrMB.Stop()
            tmrMB.Dispose()
        End If
        CloseBox()
    End Sub

    Private Shared Sub OpenBox(ByVal sMsg As String, ByVal nCloseAfter As Integer, ByVal bAbortBtn As Boolean)
        ' Stopping the close timer first keeps an older auto-close from shutting the new form.
        tmrMessageBox.Stop()
        If frmMessageBox IsNot Nothing Then
            frmMessageBox.Close()
            frmMessageBox.Dispose()
        End If

        frmMessageBox = New MessageBox_NonModal
        frmMessageBox.Text = APP_TITLE
        frmMessageBox.lblMsg.Text = sMsg
        frmMessageBox.btnAbort.Visible = bAbortBtn
        ' Integer division centres the form, e.g. SAMM height 600 and form height 200 give Top =
        ' SAMM.Top + 200.
        frmMessageBox.Top = SAMM.Top + (SAMM.Size.Height - frmMessageBox.Size.Height) \ 2
        frmMessageBox.Left = SAMM.Left + (SAMM.Size.Width - frmMessageBox.Size.Width) \ 2

        ' A value of zero or less leaves the form open until it is closed some other way.
        If nCloseAfter > 0 Then
            ' tmrMessageBox is shared and reused, so removing the handler before adding it keeps
            ' exactly one handler across repeated opens.
            RemoveHandler tmrMessageBox.Tick, AddressOf CloseMessageBox
            AddHandler tmrMessageBox.Tick, AddressOf CloseMessageBox
            tmrMessageBox.Interval = nCloseAfter
            tmrMessageBox.Start()
        End If

        frmMessageBox.Show()
    End Sub

    Private Shared Sub CloseMessageBox(ByVal sender As System.Object, ByVal e As EventArgs)
        tmrMessageBox.Stop()
        ' The form is closed but the reference is kept; OpenBox or CloseBox disposes it later.
        If frmMessageBox IsNot Nothing Then frmMessageBox.Close()
    End Sub

    Private Shared Sub CloseBox()
        tmrMessageBox.Stop()
        If frmMessageBox IsNot Nothing Then
            frmMessageBox.Close()
            frmMessageBox.Dispose()
            frmMessageBox = Nothing
        End If
    End Sub

    Private Sub MessageBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label is capped at 50 pixels less than the client area so wrapped text fits, then
        ' centred in the space above the abort button if it is visible.
        Dim sz As Size = ClientSize
        sz.Width -= 50
        sz.Height -= 50
        lblMsg.MaximumSize = sz
        Dim pt As Point
        pt.X = (ClientSize.Width - lblMsg.Size.Width) \ 2
        Dim ibottom As Integer
        If btnAbort.Visible Then
            ibottom = btnAbort.Location.Y
        Else
            ibottom = ClientSize.Height
        End If
        pt.Y = (ibottom - lblMsg.Size.Height) \ 2
        lblMsg.Location = pt
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        tmrMessageBox.Stop()
        ' Sets the shared abort flag, and stops the auto-close timer because the form closes here.
        Common.bAbort = True
        Me.Close()
    End Sub
End Class
