Imports System.Windows.Forms
Imports Make_Static_Model

Public Class ListingTests

    ''' <summary>
    ''' Single throws unless exactly one Listing form is open, so every call also checks that the
    ''' window opened once.
    ''' </summary>
    Private Shared Function Lines() As List(Of String)
        Dim frm As Listing = Application.OpenForms.OfType(Of Listing)().Single()
        Return frm.lbListing.Items.Cast(Of String)().ToList()
    End Function

    <Fact>
    Public Sub TheListingShowsBothModelsSectionsAndNamedInstructions()
        Run(Sub()
                Main.Show()
                Main.chkListings.Checked = False
                Raise(Main.chkListings, "Click")
                PickTitle(SampleFolder(), 0)
                Dim listing As List(Of String) = Lines()
                ' The aircraft model is listed first, so the static model's heading must come
                ' after at least one line.
                Dim iStatic As Integer = listing.FindIndex(Function(s) s.StartsWith("Static model:"))
                Assert.True(iStatic > 0)
                Assert.Contains(listing, Function(s) s.Contains("DICT:") And s.Contains("(18 parameters)"))
                ' Offset 12 is l_gear, and 150 is its value before any pose option is applied.
                Assert.Contains(listing, Function(s) s.Contains("0012  l_gear  Float32 = 150"))
                ' This is the IFMSK that MakeModel emits on crash_check in front of the crash
                ' block.
                Assert.Contains(listing, Function(s) s.EndsWith("IFMSK   crash_check.True"))
                Assert.Contains(listing, Function(s) s.EndsWith("ANIMATE   l_aileron"))
                Assert.Contains("VAR_BASE32", listing.Skip(iStatic).First(Function(s) s.StartsWith("   ")))
                ' l_aileron is not in the default selection, so its ANIMATE appears only in the
                ' aircraft part above the static heading.
                Assert.DoesNotContain(listing.Skip(iStatic), Function(s) s.EndsWith("ANIMATE   l_aileron"))
                ' An option change lists the static model again.
                Raise(Main.chkGearUp, "Click")
                ' Gear up sets l_gear to 0.
                Assert.Contains(Lines(), Function(s) s.Contains("0012  l_gear  Float32 = 0"))
                Raise(Main.chkListings, "Click")
                Assert.Empty(Application.OpenForms.OfType(Of Listing)())
            End Sub)
    End Sub

    <Fact>
    Public Sub AnUnknownOpcodeIsListedAsABglError()
        Run(Sub()
                Dim data() As Byte = SampleAircraft.MakeModel()
                Dim iBGL As Integer = Common.FindSectionInRIFF(data, 0, "BGL ")
                ' iBGL is the "BGL " tag; +8 skips the tag and its Int32 length to the first
                ' opcode word. The code's opening IFMSK (&H39) becomes 0x0001, little-endian,
                ' which OpCodeSize sizes as 0, and the listing has to mark it as an error.
                data(iBGL + 8) = &H1
                data(iBGL + 9) = 0
                Common.data_AC = data
                Common.data_Static(0) = 0
                Listing.Open()
                Listing.UpdateForm()
                Assert.Contains(Lines(), Function(s) s.Trim().EndsWith(Common.BGL_ERROR & " 0x0001"))
                Listing.CloseForm()
            End Sub)
    End Sub

End Class
