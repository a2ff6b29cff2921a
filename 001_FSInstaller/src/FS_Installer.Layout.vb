' Lays out the installer form at run time by showing or hiding controls and then positioning them
' in centred horizontal rows. ConfigurePanel sets the title and mode group, then passes a running
' Y coordinate through the compatibility, optional-scenery, CustomAI and VIVA helpers. Each helper
' returns the Y of the last row it placed, so the next section sits below it. Visibility is
' decided from the simulator radio buttons, the compatibility mode and the configured flags and
' strings before any widths are summed, because each centring step adds only the widths of visible
' controls. The form height is set last, from the Install button's final position.
Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The layout depends on the radio-button states at the moment of the call, so it holds only
    ''' for those states. bInitialize reaches only the optional-scenery step, where it resets
    ''' default check states. A call with False therefore keeps whatever the user has ticked.
    ''' </summary>
    Private Sub ConfigurePanel(ByVal bInitialize As Boolean)

        'Configure airport name and version
        lblAirport.Text = ADDON_NAME & " Version " & RELEASE
        ' Centring uses integer division of the spare width; for example, a client width of 500
        ' and a label width of 180 give X = 160.
        lblAirport.Location = New Point((Me.ClientSize.Width - lblAirport.Width) \ 2, lblAirport.Location.Y)
        ' The group is sized to end one pixel past its rightmost shown radio button. Outside the
        ' bCYYJ case that button is rbUpdate, and rbUpdate_VicPlus is hidden so it does not sit
        ' outside the narrower group.
        If bCYYJ Then
            gbMode.Width = rbUpdate_VicPlus.Location.X + rbUpdate_VicPlus.Width + 1
        Else
            gbMode.Width = rbUpdate.Location.X + rbUpdate.Width + 1
            rbUpdate_VicPlus.Visible = False
        End If
        ' Centring has to follow the width change above, since it reads the new gbMode.Width.
        gbMode.Location = New Point((Me.ClientSize.Width - gbMode.Width) \ 2, gbMode.Location.Y)

        'Configure Mode (FS9/FSX) radiobuttons
        '    and Compatibility selections
        Dim nY As Integer = ConfigurePanel_Compatibility()

        'Configure Optional Scenery and Static Aircraft Selections
        nY = ConfigurePanel_OptionalScenery(bInitialize, nY, 60)

        'Configure CustomAI checkboxes
        nY = ConfigurePanel_CustomAI(nY, 50)

        'Configure VIVA checkboxes
        nY = ConfigurePanel_VIVA(nY, 50)

        'Display SceneryLibrary update/automatic backup checkboxes and textbox
        chkSL_Update.Checked = True
        ' The scenery library entry name defaults to the add-on name, and the update box starts
        ' ticked on every call.
        tbSL_Name.Text = ADDON_NAME
        ' Each helper returns the top of its last row, not its bottom, so this 40-pixel gap has to
        ' clear that row's own height.
        chkSL_Update.Location = New Point(chkSL_Update.Location.X, nY + 40)
        Dim nY_SL_Base = chkSL_Update.Location.Y
        ' The label and textbox are offset 2 pixels down and up from the checkbox row's Y, and the
        ' backup checkbox shares the row's Y exactly.
        lblSL_Name.Location = New Point(lblSL_Name.Location.X, nY_SL_Base + 2)
        tbSL_Name.Location = New Point(tbSL_Name.Location.X, nY_SL_Base - 2)
        chkSL_Backup.Location = New Point(chkSL_Backup.Location.X, nY_SL_Base)

        'Configure Install button and "Delete Temp Folder" checkbox
        btnInstall.Location = New Point((Me.ClientSize.Width - btnInstall.Width) \ 2, nY_SL_Base + 35)
        ' The temp-folder checkbox sits 80 pixels right of the Install button and 8 pixels lower,
        ' so it moves with the button.
        chkDelTemp.Location = New Point(btnInstall.Location.X + btnInstall.Width + 80, btnInstall.Location.Y + 8)
        ' Form Height includes the title bar and borders, so these 85 pixels cover that frame as
        ' well as the button and bottom margin.
        Me.Height = btnInstall.Location.Y + 85

    End Sub

    ''' <summary>
    ''' Returns the Y that the next section offsets from: the top of the add-on radio group in
    ''' single-choice mode, or the checkbox row in multiple mode.
    ''' </summary>
    Private Function ConfigurePanel_Compatibility() As Integer

        ' The label and group are centred as one unit with a 10-pixel gap. Label 100, group 200
        ' and client 500 give nX = 95, which puts the group at 205.
        Dim nX As Integer = (Me.ClientSize.Width - (lblCompatibility.Width + 10 + gbCompatibility.Width)) \ 2
        lblCompatibility.Location = New Point(nX, lblCompatibility.Location.Y)
        gbCompatibility.Location = New Point(nX + lblCompatibility.Width + 10, gbCompatibility.Location.Y)


        ' Single-choice mode uses the radio group, and multiple mode uses the checkboxes, which
        ' sit outside that group.
        gbCompatibility_Addons.Visible = Not rbCompatibility_Multiple.Checked

        ' FSX shows the PNW and VicPlus options, while any other simulator shows BCRoads, EVI and
        ' their combination. VanPlus depends only on its flag.
        rbPNW.Visible = rbFSX.Checked
        rbVanPlus.Visible = bVanPlus
        rbVicPlus.Visible = bVicPlus And rbFSX.Checked
        rbBCRoads.Visible = bBCRoads And Not rbFSX.Checked
        rbEVI.Visible = bEVI And Not rbFSX.Checked
        rbBCRoads_and_EVI.Visible = bBCRoads And bEVI And Not rbFSX.Checked
        chkUT.Visible = rbCompatibility_Multiple.Checked
        chkPNW.Visible = rbCompatibility_Multiple.Checked And rbFSX.Checked
        chkVanPlus.Visible = bVanPlus And rbCompatibility_Multiple.Checked
        chkVicPlus.Visible = bVicPlus And rbCompatibility_Multiple.Checked And rbFSX.Checked
        chkBCRoads.Visible = bBCRoads And rbCompatibility_Multiple.Checked And Not rbFSX.Checked
        chkEVI.Visible = bEVI And rbCompatibility_Multiple.Checked And Not rbFSX.Checked

        Dim nX_Base, nY_Base As Integer

        ' Only one of the two layouts below is computed; the controls of the other branch keep
        ' their previous positions but are hidden.
        If gbCompatibility_Addons.Visible Then
            'Everything that follows is simply calculting and positioning elements of the panel

            '**************************************************
            'Configure CYYJ Compatibility with ADDONs radio buttons
            nY_Base = Me.rbDefault.Location.Y
            ' The label width these texts produce feeds the width sum below.
            rbUT.Text = IIf(rbFSX.Checked, "UTX - Canada", "UT - Can/Aka")
            rbVanPlus.Text = IIf(rbFSX.Checked, "Van+ (no PNW)", "Vancouver+")
            ' Widths are summed before anything is placed. With rbDefault 60, SPACING_RB 20, rbUT
            ' 90 and a visible rbPNW of 50, nX_Base = 10+60+20+90+20+50 = 250.
            nX_Base = 10 + rbDefault.Width + SPACING_RB + rbUT.Width
            If rbPNW.Visible Then nX_Base += SPACING_RB + rbPNW.Width
            If rbVanPlus.Visible Then nX_Base += SPACING_RB + rbVanPlus.Width
            If rbVicPlus.Visible Then nX_Base += SPACING_RB + rbVicPlus.Width
            If rbBCRoads.Visible Then nX_Base += SPACING_RB + rbBCRoads.Width
            If rbEVI.Visible Then nX_Base += SPACING_RB + rbEVI.Width
            If rbBCRoads_and_EVI.Visible Then nX_Base += SPACING_RB + rbBCRoads_and_EVI.Width
            ' The extra 10 mirrors the 10-pixel left margin at which rbDefault is placed.
            gbCompatibility_Addons.Width = nX_Base + 10

            'Position UT, PNW and CYYJ Compatibility radio buttons
            rbDefault.Location = New Point(10, nY_Base)
            ' Placement walks the same visible set in the same order as the width sum, so the last
            ' button ends at the width minus the right margin.
            nX_Base = 10 + rbDefault.Width + SPACING_RB
            rbUT.Location = New Point(nX_Base, nY_Base)
            nX_Base += rbUT.Width + SPACING_RB
            If rbPNW.Visible Then
                rbPNW.Location = New Point(nX_Base, nY_Base)
                nX_Base += rbPNW.Width + SPACING_RB
            End If
            If rbVanPlus.Visible Then
                rbVanPlus.Location = New Point(nX_Base, nY_Base)
                nX_Base += rbVanPlus.Width + SPACING_RB
            End If
            If rbVicPlus.Visible Then
                rbVicPlus.Location = New Point(nX_Base, nY_Base)
                nX_Base += rbVicPlus.Width + SPACING_RB
            End If
            If rbBCRoads.Visible Then
                rbBCRoads.Location = New Point(nX_Base, nY_Base)
                nX_Base += rbBCRoads.Width + SPACING_RB
            End If
            If rbEVI.Visible Then
                rbEVI.Location = New Point(nX_Base, nY_Base)
                nX_Base += rbEVI.Width + SPACING_RB
            End If
            If rbBCRoads_and_EVI.Visible Then
                ' rbDefault was just placed at nY_Base, so its Y matches the other buttons in the
                ' row.
                rbBCRoads_and_EVI.Location = New Point(nX_Base, rbDefault.Location.Y)
                nX_Base += rbBCRoads_and_EVI.Width + SPACING_RB
            End If

            ' The group is centred only after its width is final.
            gbCompatibility_Addons.Location = New Point((Me.ClientSize.Width - gbCompatibility_Addons.Width) \ 2, gbCompatibility_Addons.Location.Y)
            ' The returned Y is the group's top, not the radio row inside it.
            nY_Base = gbCompatibility_Addons.Location.Y
        Else
            'Everything that follows is simply calculting and positioning elements of the panel


            '**************************************************
            'Configure CYYJ Compatibility checkboxes
            nY_Base = lblCompatibility.Location.Y + SPACING_CHK
            ' The text is set before chkUT.Width is read just below, so the sum reflects the
            ' simulator-specific label.
            chkUT.Text = IIf(rbFSX.Checked, "UTX - Canada", "UT - Can/Aka")
            ' chkUT is always counted with no spacing before it; each further visible box adds one
            ' SPACING_CHK.
            nX_Base = chkUT.Width
            If chkPNW.Visible Then nX_Base += SPACING_CHK + chkPNW.Width
            If chkVanPlus.Visible Then nX_Base += SPACING_CHK + chkVanPlus.Width
            If chkVicPlus.Visible Then nX_Base += SPACING_CHK + chkVicPlus.Width
            If chkBCRoads.Visible Then nX_Base += SPACING_CHK + chkBCRoads.Width
            If chkEVI.Visible Then nX_Base += SPACING_CHK + chkEVI.Width
            ' Only the first box is centred, and the rest chain rightward from its right edge.
            chkUT.Location = New Point((Me.ClientSize.Width - nX_Base) \ 2, nY_Base)
            nX_Base = chkUT.Location.X + chkUT.Width + SPACING_CHK
            If chkPNW.Visible Then
                chkPNW.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkPNW.Width + SPACING_CHK
            End If
            If chkVanPlus.Visible Then
                chkVanPlus.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkVanPlus.Width + SPACING_CHK
            End If
            If chkVicPlus.Visible Then
                chkVicPlus.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkVicPlus.Width + SPACING_CHK
            End If
            If chkBCRoads.Visible Then
                chkBCRoads.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkBCRoads.Width + SPACING_CHK
            End If
            If chkEVI.Visible Then
                chkEVI.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkEVI.Width + SPACING_CHK
            End If

        End If

        ' In multiple mode this is the checkbox row's own Y.
        Return nY_Base

    End Function

    ''' <summary>
    ''' bCheck resets default check states, and nVSpace is the gap added above this section. Returns
    ''' the Y of the last checkbox row placed, or nY_Base unchanged when the section is hidden.
    ''' </summary>
    Private Function ConfigurePanel_OptionalScenery(ByVal bCheck As Boolean, ByVal nY_Base As Integer, ByVal nVSpace As Integer) As Integer

        'Configure Optional Scenery, Static Aircraft and Custom Lights
        Dim bSaveAll As Boolean = SCENERY_1 <> "" Or STATIC_AC_1 <> ""
        ' Save-all appears only when the first scenery slot or the first static-aircraft slot is
        ' configured.
        chkSaveAll.Visible = bSaveAll
        ' The heading also appears for custom lights alone; when it stays hidden, the section is
        ' skipped by the early return further down.
        lblOptionalScenery.Visible = bSaveAll Or CUSTOM_LIGHTS
        lblLights.Visible = CUSTOM_LIGHTS
        gbLights.Visible = CUSTOM_LIGHTS
        chkAutoGates.Visible = bCYYJ
        chkAutoJetways.Visible = bCYYJ
        ' Each checkbox appears only when its slot string is non-empty.
        chkOptionalScenery_1.Visible = SCENERY_1 <> ""
        chkOptionalScenery_2.Visible = SCENERY_2 <> ""
        chkOptionalScenery_3.Visible = SCENERY_3 <> ""
        chkOptionalScenery_4.Visible = SCENERY_4 <> ""
        chkOptionalScenery_5.Visible = SCENERY_5 <> ""
        chkOptionalScenery_6.Visible = SCENERY_6 <> ""
        chkStaticAC_1.Visible = STATIC_AC_1 <> ""
        chkStaticAC_2.Visible = STATIC_AC_2 <> ""
        chkStaticAC_3.Visible = STATIC_AC_3 <> ""
        chkStaticAC_4.Visible = STATIC_AC_4 <> ""
        chkStaticAC_5.Visible = STATIC_AC_5 <> ""
        chkStaticAC_6.Visible = STATIC_AC_6 <> ""

        If bCheck Then
            ' Auto-gates defaults on for FS9 and auto-jetways for FSX, and both stay off outside
            ' bCYYJ.
            chkAutoGates.Checked = bCYYJ And rbFS9.Checked
            chkAutoJetways.Checked = bCYYJ And rbFSX.Checked
            ' Every shown slot starts ticked.
            chkOptionalScenery_1.Checked = chkOptionalScenery_1.Visible
            chkOptionalScenery_2.Checked = chkOptionalScenery_2.Visible
            chkOptionalScenery_3.Checked = chkOptionalScenery_3.Visible
            chkOptionalScenery_4.Checked = chkOptionalScenery_4.Visible
            chkOptionalScenery_5.Checked = chkOptionalScenery_5.Visible
            chkOptionalScenery_6.Checked = chkOptionalScenery_6.Visible
            chkStaticAC_1.Checked = chkStaticAC_1.Visible
            chkStaticAC_2.Checked = chkStaticAC_2.Visible
            chkStaticAC_3.Checked = chkStaticAC_3.Visible
            chkStaticAC_4.Checked = chkStaticAC_4.Visible
            chkStaticAC_5.Checked = chkStaticAC_5.Visible
            chkStaticAC_6.Checked = chkStaticAC_6.Visible
        End If

        ' A hidden heading means nothing in this section was placed, so the caller's Y passes
        ' through untouched.
        If Not lblOptionalScenery.Visible Then Return nY_Base

        Dim bUseSecondRow As Boolean
        Dim nX_Base, nX_First, nX_Second, nY_Adjust As Integer

        'Configure Optional Scenery checkboxes
        lblOptionalScenery.Text = "Optional Scenery"
        ' The heading text depends only on the first static slot.
        If STATIC_AC_1 <> "" Then lblOptionalScenery.Text &= " and Static Aircraft"
        nY_Base += nVSpace
        ' IIf returns Object, so CInt is needed in this arithmetic. The heading and save-all box
        ' are centred together; heading 120, save-all 80 and spacing 10 on a 600-wide client give
        ' X = 195.
        lblOptionalScenery.Location = New Point((Me.ClientSize.Width - lblOptionalScenery.Width - CInt(IIf(chkSaveAll.Visible, SPACING_CHK + chkSaveAll.Width, 0))) \ 2, nY_Base)
        chkSaveAll.Location = New Point(lblOptionalScenery.Location.X + lblOptionalScenery.Width + SPACING_CHK, nY_Base)
        ' The heading row takes SPACING_RB of height before the next row starts.
        nY_Base += SPACING_RB

        ' The lights row adds 5 pixels of gap. gbLights is raised 13 pixels so that its content
        ' lines up with the label at nY_Base.
        If CUSTOM_LIGHTS Then
            nY_Base += 5
            lblLights.Location = New Point((Me.ClientSize.Width - lblLights.Width - 10 - gbLights.Width) \ 2, nY_Base)
            gbLights.Location = New Point(lblLights.Location.X + lblLights.Width + 10, nY_Base - 13)
            nY_Base += SPACING_CHK
        End If

        ' The scenery width is summed only when slot 1 is shown. Otherwise it stays 0, and no
        ' scenery row is placed below.
        nX_First = 0
        If chkOptionalScenery_1.Visible Then
            nX_First = chkOptionalScenery_1.Width
            If chkOptionalScenery_2.Visible Then
                nX_First += SPACING_CHK + chkOptionalScenery_2.Width
            End If
            If chkOptionalScenery_3.Visible Then
                nX_First += SPACING_CHK + chkOptionalScenery_3.Width
            End If
            If chkOptionalScenery_4.Visible Then
                nX_First += SPACING_CHK + chkOptionalScenery_4.Width
            End If
            If chkOptionalScenery_5.Visible Then
                nX_First += SPACING_CHK + chkOptionalScenery_5.Width
            End If
            If chkOptionalScenery_6.Visible Then
                nX_First += SPACING_CHK + chkOptionalScenery_6.Width
            End If
        End If

        If bCYYJ Then
            chkAutoGates.Location = New Point(chkAutoGates.Location.X, chkAutoGates.Location.Y - nY_Adjust)
            chkAutoJetways.Location = New Point(chkAutoJetways.Location.X, chkAutoJetways.Location.Y - nY_Adjust)
        End If

        nX_Second = 0
        If chkStaticAC_1.Visible Then
            nX_Second = chkStaticAC_1.Width
            If chkStaticAC_2.Visible Then
                nX_Second += SPACING_CHK + chkStaticAC_2.Width
            End If
            If chkStaticAC_3.Visible Then
                nX_Second += SPACING_CHK + chkStaticAC_3.Width
            End If
            If chkStaticAC_4.Visible Then
                nX_Second += SPACING_CHK + chkStaticAC_4.Width
            End If
            If chkStaticAC_5.Visible Then
                nX_Second += SPACING_CHK + chkStaticAC_5.Width
            End If
            If chkStaticAC_6.Visible Then
                nX_Second += SPACING_CHK + chkStaticAC_6.Width
            End If
        End If

        ' This is true when both rows fit together within three quarters of the client width, and
        ' then they share one line. On a 600-wide client the limit is 450, so widths of 200 and
        ' 180 (380) go on one line.
        bUseSecondRow = (nX_First + nX_Second) < (Me.ClientSize.Width * 0.75)

        nX_Base = nX_First
        ' For a combined line, the centring width includes both groups plus the spacing between
        ' them.
        If bUseSecondRow Then nX_Base += SPACING_CHK + nX_Second
        ' Placement is chained: a slot is positioned only while every lower-numbered slot is
        ' visible.
        If nX_First > 0 Then
            chkOptionalScenery_1.Location = New Point((Me.ClientSize.Width - nX_Base) \ 2, nY_Base)
            nX_Base = chkOptionalScenery_1.Location.X + chkOptionalScenery_1.Width + SPACING_CHK
            If chkOptionalScenery_2.Visible Then
                chkOptionalScenery_2.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkOptionalScenery_2.Width + SPACING_CHK
                If chkOptionalScenery_3.Visible Then
                    chkOptionalScenery_3.Location = New Point(nX_Base, nY_Base)
                    nX_Base += chkOptionalScenery_3.Width + SPACING_CHK
                    If chkOptionalScenery_4.Visible Then
                        chkOptionalScenery_4.Location = New Point(nX_Base, nY_Base)
                        nX_Base += chkOptionalScenery_4.Width + SPACING_CHK
                        If chkOptionalScenery_5.Visible Then
                            chkOptionalScenery_5.Location = New Point(nX_Base, nY_Base)
                            nX_Base += chkOptionalScenery_5.Width + SPACING_CHK
                            If chkOptionalScenery_6.Visible Then
                                chkOptionalScenery_6.Location = New Point(nX_Base, nY_Base)
                                nX_Base += chkOptionalScenery_6.Width + SPACING_CHK
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'Configure Secondary Scenery checkboxes
        If nX_Second > 0 Then
            ' Split rows start the static aircraft SPACING_RB lower and centre them on their own
            ' width alone.
            If Not bUseSecondRow Then
                nY_Base += SPACING_RB
                chkStaticAC_1.Location = New Point((Me.ClientSize.Width - nX_Second) \ 2, nY_Base)
                nX_Base = chkStaticAC_1.Location.X + chkStaticAC_1.Width + SPACING_CHK
            Else
                ' When the rows are combined, nX_Base still holds the next free X left by the
                ' scenery placement, so static aircraft continue on the same line. With no
                ' scenery row they are centred on their own width.
                chkStaticAC_1.Location = New Point(If(nX_First > 0, nX_Base, (Me.ClientSize.Width - nX_Second) \ 2), nY_Base)
                nX_Base = chkStaticAC_1.Location.X + chkStaticAC_1.Width + SPACING_CHK
            End If
            ' As with scenery, each static slot is placed only when every lower-numbered slot is
            ' visible.
            If chkStaticAC_2.Visible Then
                chkStaticAC_2.Location = New Point(nX_Base, nY_Base)
                nX_Base += chkStaticAC_2.Width + SPACING_CHK
                If chkStaticAC_3.Visible Then
                    chkStaticAC_3.Location = New Point(nX_Base, nY_Base)
                    nX_Base += chkStaticAC_3.Width + SPACING_CHK
                    If chkStaticAC_4.Visible Then
                        chkStaticAC_4.Location = New Point(nX_Base, nY_Base)
                        nX_Base += chkStaticAC_4.Width + SPACING_CHK
                        If chkStaticAC_5.Visible Then
                            chkStaticAC_5.Location = New Point(nX_Base, nY_Base)
                            nX_Base += chkStaticAC_5.Width + SPACING_CHK
                            If chkStaticAC_6.Visible Then
                                chkStaticAC_6.Location = New Point(nX_Base, nY_Base)
                                nX_Base += chkStaticAC_6.Width + SPACING_CHK
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The returned value is the top of the last row used, which is the static row when the
        ' rows were split.
        Return nY_Base

    End Function

End Class
