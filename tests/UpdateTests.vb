Imports System.ComponentModel
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Make_Static_Model

''' <summary>
''' Feeds update control files straight to the update check's completion handler and checks which
''' message boxes follow, using the Ui module to capture box text and answer each box.
''' </summary>
Public Class UpdateTests

    Private Shared Sub ControlFileArrives(ByVal sControl As String)
        ' The non-public constructor takes the result text, error, cancelled flag and user state,
        ' so this fakes a finished download of "version|zip|notes" without any network.
        Dim args As DownloadStringCompletedEventArgs = CType(GetType(DownloadStringCompletedEventArgs).GetConstructors(BindingFlags.NonPublic Or BindingFlags.Instance)(0).Invoke({sControl, Nothing, False, Nothing}), DownloadStringCompletedEventArgs)
        Dim frm As New CheckForUpdate
        GetType(CheckForUpdate).GetMethod("CheckUpdateControlFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {Nothing, args})
    End Sub

    <Fact>
    Public Sub ANewerVersionIsOfferedOnceDeclinedAndTheSameOrADeclinedOneSaysNothing()
        Run(Sub()
                Messages.Clear()
                ' Answering No declines the download and then declines future reminders.
                Reply = DialogResult.No
                Try
                    ' Cleared so no version from an earlier run counts as already declined.
                    Common.sLastChecked_Version = ""
                    ControlFileArrives("1.1.12|SAMM_1.1.12.zip|Same version.")
                    Assert.Empty(Messages)
                    ControlFileArrives("1.2.0|SAMM_1.2.0.zip|Faster.")
                    Assert.Equal({"Static Aircraft .mdl Maker Version 1.2.0 is available. Faster." & vbCrLf & vbCrLf & "Do you wish to download it?", "Do you wish to be reminded in future?"}, Messages)
                    ' Declining records the offered version, so the repeat below stays silent.
                    Assert.Equal("1.2.0", Common.sLastChecked_Version)
                    Messages.Clear()
                    ControlFileArrives("1.2.0|SAMM_1.2.0.zip|Faster.")
                    Assert.Empty(Messages)
                Finally
                    ' Restored so later tests get OK from their message boxes.
                    Reply = DialogResult.OK
                End Try
            End Sub)
    End Sub

End Class
