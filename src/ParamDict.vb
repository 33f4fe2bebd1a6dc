Partial Module ParamBlk

    ''' <summary>
    ''' Sets up the dictionary of known parameters and their flags, and starts aParam afresh with slot 0
    ''' (the block length) and the static model's own slots only, so a new model never keeps the
    ''' slots of the one before.
    ''' </summary>
    Friend Sub InitParams(ByVal bFullInit As Boolean)
        ' Each flag of gen_model paired with the name shown for it; the set is attached to
        ' gen_model in aKnown below.
        Dim aFlags_Gen_Model() As SFLAGS = {New SFLAGS(GEN_MODEL_INSIDE, "Inside"), New SFLAGS(GEN_MODEL_OUTSIDE, "Outside"),
            New SFLAGS(GEN_MODEL_DOWNWARD, "Downward"), New SFLAGS(GEN_MODEL_FRONT, "Front"), New SFLAGS(GEN_MODEL_REAR, "Rear"),
            New SFLAGS(GEN_MODEL_NOSHADOW, "NoShadow"), New SFLAGS(GEN_MODEL_ONGROUND, "OnGround"),
            New SFLAGS(GEN_MODEL_HARDWARE, "Hardware"), New SFLAGS(GEN_MODEL_DISPLAY, "Display")}
        ' Fourteen part flags, indices 0 to 13; both visibility sets start from these, and
        ' EndCaps1 adds two more at 14 and 15.
        Dim aVisible() As SFLAGS = {New SFLAGS(VISIBLE_RIGHTWING, "RightWing"), New SFLAGS(VISIBLE_LEFTWING, "LeftWing"),
            New SFLAGS(VISIBLE_TAIL, "Tail"), New SFLAGS(VISIBLE_ALLOTHER, "AllOther"), New SFLAGS(VISIBLE_ENDCAP_LEFT, "EndCapLeft"),
            New SFLAGS(VISIBLE_ENDCAP_RIGHT, "EndCapRight"), New SFLAGS(VISIBLE_ENDCAP_TAIL, "EndCapTail"),
            New SFLAGS(VISIBLE_LEFTWINGTIP, "LeftWingTip"), New SFLAGS(VISIBLE_RIGHTWINGTIP, "RightWingTip"),
            New SFLAGS(VISIBLE_NOSE, "Nose"), New SFLAGS(VISIBLE_ENGINE_0, "Engine0"), New SFLAGS(VISIBLE_ENGINE_1, "Engine1"),
            New SFLAGS(VISIBLE_ENGINE_2, "Engine2"), New SFLAGS(VISIBLE_ENGINE_3, "Engine3")}
        Dim aLights() As String = {"Nav", "Beacon", "Landing", "Taxi", "Strobe", "Panel", "Recognition", "Wing", "Logo"}
        Dim aDamage() As String = {"LeftWing", "RightWing", "Tail", "Other"}
        Dim i As Integer

        For i = 0 To aLights.GetUpperBound(0)
            ' Light i gets bit 1 << i, so Nav is 1, Beacon 2, Landing 4 and so on up to Logo at
            ' 256.
            aFlags_g_LightStates(i) = New SFLAGS(CUShort(1 << i), aLights(i))
        Next
        For i = 0 To aDamage.GetUpperBound(0)
            ' In the same way LeftWing is 1, RightWing 2, Tail 4 and Other 8.
            aFlags_Damaged0(i) = New SFLAGS(CUShort(1 << i), aDamage(i))
        Next
        ' EndCaps1 is every part with the pilot and the all-parts mask; EndCaps2 the parts alone.
        aVisible.CopyTo(aFlags_EndCaps2, 0)
        ' CopyTo fills the arrays that are already there and throws if one has fewer entries than
        ' aVisible, so aFlags_EndCaps1 needs at least sixteen and aFlags_EndCaps2 at least
        ' fourteen.
        aVisible.CopyTo(aFlags_EndCaps1, 0)
        aFlags_EndCaps1(14) = New SFLAGS(VISIBLE_PILOT, "Pilot")
        aFlags_EndCaps1(15) = New SFLAGS(VISIBLE_ALLPARTS, "AllParts")
        ' crash_check has a single flag covering all sixteen bits, so any set bit counts as True.
        aFlags_Crash_Check(0) = New SFLAGS(UShort.MaxValue, "True")

        ' Each entry gives name, type, GUID, flag set (Nothing for plain values) and default; the
        ' loop below takes the static slots from entries 6 to 8, so static_cg_height, static_pitch
        ' and model_scale must keep those places.
        Dim aKnown() As SDICT = {
            New SDICT("gen_model", "Flags32", "{53C670B7-152A-431C-9EE3-3509C96CEA6B}", aFlags_Gen_Model, GEN_MODEL_OUTSIDE Or GEN_MODEL_ONGROUND),
            New SDICT("crash_check", "Flags16", "{BEAC3517-6CE1-4381-82BF-6BF8F0883D46}", aFlags_Crash_Check, 0),
            New SDICT("light_states", "Flags16", "{8877D78F-8B8E-4A72-B42A-167EFE33CFD7}", aFlags_g_LightStates, 0),
            New SDICT("parts_visible", "Flags16", "{A38CC9A6-E872-40DF-80D9-AA8DBA3EDC5F}", aFlags_EndCaps1, VISIBLE_ALLPARTS Or VISIBLE_PILOT),
            New SDICT("visible_endcaps", "Flags16", "{8F800C87-1F8D-4FF3-9803-2F700A1CF2BF}", aFlags_EndCaps2, 0),
            New SDICT("damaged0", "Flags16", "{74FCFB5B-7096-4AD4-AB94-34BD297578BF}", aFlags_Damaged0, 0),
            New SDICT("static_cg_height", "Float32", "{9CF345F1-16A1-4AC3-955D-E1D9490E15FB}", Nothing, 0),
            New SDICT("static_pitch", "Float32", "{9F5B2B27-4410-42F4-931A-9E6573B20775}", Nothing, 0),
            New SDICT("model_scale", "Int32", "{64E61646-3AEA-47B4-8E21-961A41259B43}", Nothing, 1),
            New SDICT("nnumber", "CHAR", "{DD3DF155-1FD3-45D5-95D9-B97DD1066612}", Nothing, ""),
            New SDICT("l_gear", "Float32", "{67260058-6695-43A5-B6AB-7CB2B48D7105}", Nothing, 150),
            New SDICT("r_gear", "Float32", "{AFE6FB3B-4505-42A0-A04A-57E87BD6DAFA}", Nothing, 150),
            New SDICT("c_gear", "Float32", "{1114105B-C95A-4DDA-A836-346B7DCB232C}", Nothing, 150),
            New SDICT("aux_gear", "Float32", "{8D53265D-B677-432B-AF07-9D4E484E9A9C}", Nothing, 150),
            New SDICT("engine0", "Int32", "{1C9F3C84-BD05-4CA3-9F78-59D7A5D0F63E}", Nothing, 0),
            New SDICT("engine1", "Int32", "{FA1245F7-8E49-43D3-B7BF-8DB8F974759F}", Nothing, 0),
            New SDICT("engine2", "Int32", "{2F76A959-D8EC-4E06-9383-8EA7889F075C}", Nothing, 0),
            New SDICT("engine3", "Int32", "{C5BED3DE-568A-4749-8161-A922E6EE8A21}", Nothing, 0),
            New SDICT("Door_Passenger", "Float32", "{53A1BC45-9141-4303-AC92-999BB27BD254}", Nothing, 0),
            New SDICT("Door_Cargo", "Float32", "{D4E7C482-40FF-4977-881D-47AEAE5956D9}", Nothing, 0),
            New SDICT("f_canopy", "Float32", "{D33E0700-E81E-4D7E-B2B2-8A61FA5242FA}", Nothing, 0),
            New SDICT("r_canopy", "Float32", "{98DF0D24-121F-4D10-A0CF-84CB86D1336D}", Nothing, 0),
            New SDICT("l_spoiler", "Float32", "{732097A6-7C1A-4E7D-9463-816E5AAAC2C3}", Nothing, 0),
            New SDICT("r_spoiler", "Float32", "{D7DED1AD-9DBD-487E-82BB-101E667249B4}", Nothing, 0),
            New SDICT("thrust_rev", "Float32", "{F3F2B900-864B-4F1D-9225-0D6A08D3A257}", Nothing, 0),
            New SDICT("l_thrust_rev", "Float32", "{910253F9-706C-45E4-8DFB-00A0F18AA198}", Nothing, 0),
            New SDICT("r_thrust_rev", "Float32", "{72D300B1-3A0A-4C09-B699-B4086B81CBBE}", Nothing, 0),
            New SDICT("l_wingfold", "Float32", "{27F058D3-D174-460B-A59A-AABC491FE46C}", Nothing, 0),
            New SDICT("r_wingfold", "Float32", "{42115A76-86B0-4A61-A87E-BB2E3370431D}", Nothing, 0),
            New SDICT("tailhook", "Float32", "{B73F5261-D56D-4727-9884-A9641CEED8B2}", Nothing, 0),
            New SDICT("concorde_nose", "Float32", "{DB4E87C1-ABF2-432A-8F6F-3CD285861CF4}", Nothing, 0),
            New SDICT("cowl_flaps0", "Float32", "{798453FA-E384-4BF4-8976-33A1590A88D3}", Nothing, 0),
            New SDICT("cowl_flaps1", "Float32", "{2CC2E76A-CB46-4060-A124-E8C65F5265E0}", Nothing, 0),
            New SDICT("cowl_flaps2", "Float32", "{268B8DD9-4D23-4CDD-B81B-C0F02B95AEED}", Nothing, 0),
            New SDICT("cowl_flaps3", "Float32", "{D6CBCAF2-6B52-4AF6-B8FB-BB6C8633B5F8}", Nothing, 0),
            New SDICT("l_pct_lead_edge_flap", "Float32", "{57C8EDD3-39F9-45ED-863B-5F74291EB71E}", Nothing, 0),
            New SDICT("r_pct_lead_edge_flap", "Float32", "{66D35F9C-3E54-48D4-B0F5-E209784B1B66}", Nothing, 0),
            New SDICT("l_pct_trail_edge_flap", "Float32", "{75C3C3D4-64FE-4E09-A0EB-97F97582A9A8}", Nothing, 0),
            New SDICT("r_pct_trail_edge_flap", "Float32", "{4D5624F0-89B7-49AA-86FE-08CFAC62DD3E}", Nothing, 0),
            New SDICT("l_flap_key", "Float32", "{864E2D3D-E6EA-427C-8F58-8FBE509828A4}", Nothing, 0),
            New SDICT("r_flap_key", "Float32", "{87E704DC-3D24-45CD-BC21-32370FC2DEFB}", Nothing, 0),
            New SDICT("l_aileron", "Float32", "{D068F8B2-2014-45D6-BB0E-3BBF3351AC13}", Nothing, 0),
            New SDICT("r_aileron", "Float32", "{652B529E-86FC-4365-B609-BB57B7ADD9C8}", Nothing, 0),
            New SDICT("elevator", "Float32", "{615CC5A4-DB48-43F5-965A-5D9F96A66A49}", Nothing, 0),
            New SDICT("rudder", "Float32", "{AAB82141-6981-4D7C-9F83-00E37AE5DD8D}", Nothing, 0),
            New SDICT("c_wheel", "Float32", "{8BC5F30F-BEEB-481C-AB6A-E1581BC979B0}", Nothing, 0),
            New SDICT("lever_collective", "Float32", "{D16AABA4-8B91-4713-8B14-A4C3E1C792D7}", Nothing, 0),
            New SDICT("lever_pedals_l_r", "Float32", "{461F3CDD-5E7A-4AB3-8903-15D8CF5A6C00}", Nothing, 0),
            New SDICT("lever_throttle0", "Float32", "{B671F713-AEAC-4715-A543-23F1CD137414}", Nothing, 0),
            New SDICT("lever_throttle1", "Float32", "{00079512-E50A-4B57-8CD1-2CB2DC6A539A}", Nothing, 0),
            New SDICT("lever_throttle2", "Float32", "{B1DC217D-BEA3-406F-8CD0-783BBC5F211D}", Nothing, 0),
            New SDICT("lever_throttle3", "Float32", "{25819FB4-189B-4ADA-91AA-0B60DAE44C59}", Nothing, 0),
            New SDICT("prop0", "Float32", "{A11CEFEF-343E-450E-B88A-B2EB31D8E3C0}", Nothing, 0),
            New SDICT("prop1", "Float32", "{DCD875E1-0136-44BD-852E-EBEBB034D712}", Nothing, 0),
            New SDICT("prop2", "Float32", "{47B9095A-ACCE-4100-8292-474FC362550B}", Nothing, 0),
            New SDICT("prop3", "Float32", "{6EBAA23E-2F8D-4561-A92C-CDAC6485E35F}", Nothing, 0)}
        ' aDict must have at least as many entries as aKnown, or CopyTo throws; entries past them
        ' are left as they were.
        aKnown.CopyTo(aDict, 0)

        ' The slots a static model keeps (cg height, pitch, scale) are always there, so a reopen
        ' reads them back even when the aircraft's DICT leaves them out.
        ReDim aParam(OFFSET_PARAM_SCALE + 3)
        ' Slot 0 holds the element count: with upper bound OFFSET_PARAM_SCALE + 3 there are
        ' OFFSET_PARAM_SCALE + 4 slots, so if OFFSET_PARAM_SCALE were 12, slot 0 would hold 16,
        ' just past the scale's four bytes.
        aParam(0) = New SPARAM("", "", Nothing, aParam.Count(), 1)
        Dim aSlots() As Integer = {OFFSET_PARAM_STATIC_CG_HEIGHT, OFFSET_PARAM_STATIC_PITCH, OFFSET_PARAM_SCALE}
        For i = 0 To 2
            ' Each static slot starts with its dictionary default: cg height 0, pitch 0 and scale
            ' 1, with a size of 4; MakeStaticModel later overwrites these with the chosen values.
            aParam(aSlots(i)) = New SPARAM(aKnown(6 + i).Name, aKnown(6 + i).Type, Nothing, aKnown(6 + i).Value, 4)
        Next
    End Sub

End Module
