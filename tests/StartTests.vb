Imports System.IO
Imports System.Windows.Forms
Imports Make_Static_Model

''' <summary>
''' Checks that showing the main form creates the Models, Libraries and Listings folders beside the
''' program, that closing it saves the listings checkbox to SAMM.ini, and that the next form starts
''' from the saved value.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub LoadMakesFoldersAndClosingWritesSettingsThatTheNextLoadReads()
        Dim sIni As String = Path.Combine(Application.StartupPath, "SAMM.ini")
        ' Starts with listings off in the ini, so the True read back after the first close comes
        ' from that form's save.
        File.WriteAllLines(sIni, {"Listings and Tools=False", "No Automatic Updates=True"})
        Run(Sub()
                Dim frm As New SAMM
                frm.Show()
                frm.chkListings.Checked = True
                frm.Close()
            End Sub)
        For Each sFolder As String In {"Models", "Libraries", "Listings"}
            Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, sFolder)), sFolder)
        Next
        Assert.Contains("Listings and Tools=True", File.ReadAllLines(sIni))
        Run(Sub()
                Dim frm As New SAMM
                frm.Show()
                Assert.True(frm.chkListings.Checked)
                frm.chkListings.Checked = False
                frm.Close()
            End Sub)
    End Sub

End Class
