''' <summary>
''' Lets the user choose a subset of animation names in a modal dialog. On load, the list box is
''' filled from Common.listAnimations_All, with entries already in Common.listAnimations_Selected
''' preselected. The Go button rebuilds that shared selected list from the box and closes the form.
''' </summary>
Public Class SelectAnimations
    '===================================================================================================
    Public Shared Sub Open()
        Dim frmAni As SelectAnimations

        frmAni = New SelectAnimations()
        frmAni.ShowDialog()
        ' ShowDialog returns only once the form closes, so the dialog is disposed after Go or
        ' after the user closes it, and closing without Go leaves the selected list unchanged.
        frmAni.Dispose()
        frmAni = Nothing
    End Sub
    '===================================================================================================
    Private Sub SelectAnimations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = APP_ABBREVIATION & " - Select Animations"
        For Each strAni As String In Common.listAnimations_All
            Me.lbAnimations.Items.Add(strAni)
            ' The item just added is last, so Count - 1 is its index.
            Me.lbAnimations.SetSelected(Me.lbAnimations.Items.Count - 1, Common.listAnimations_Selected.Contains(strAni))
        Next
        Me.EnableControls()
    End Sub
    '===================================================================================================
    Private Sub EnableControls()

    End Sub
    '===================================================================================================
    Private Sub ForEnableControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAnimations.SelectedIndexChanged
        Me.EnableControls()
    End Sub
    '===================================================================================================
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Common.listAnimations_Selected.Clear()

        ' Box indices match listAnimations_All order, so selected indices 0 and 2 add its first
        ' and third names.
        For intIndex As Integer = 0 To Common.listAnimations_All.Count - 1
            If (Me.lbAnimations.SelectedIndices.Contains(intIndex)) Then
                Common.listAnimations_Selected.Add(Common.listAnimations_All(intIndex))
            End If
        Next
        Me.Close()
    End Sub
    '===================================================================================================
End Class
