' Handles the context-menu commands for the profile list on this form. Each handler takes the text
' of the selected ProfileTreeList row and uses it as the key into cControl's collections:
' ColSymbology, ColProfiles and activeProfile. Editing opens a modal options dialog, chosen by the
' profile's type and placed just below and right of the form. The two toggles copy the menu item's
' Checked state into the profile's symbology, then redraw the row, the list and the chart. Removal
' calls removeProfile and rebinds the list to cControl.colNames. Exceptions are written to the log
' file with a per-handler tag and are not raised further.
Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

#Region " GUI Events "

    Private Sub EditSelectedProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSymbologyMenuItem.Click

        ' Call up appropriate form to set Symbology parameters for points
        Dim dictName As String

        Try

            ' The selected row's text is the shared key for both ColSymbology and ColProfiles.
            dictName = Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex).Text

            Dim frmLoc As System.Drawing.Point
            ' The dialog opens 20 pixels right of and 40 below the form, with negative coordinates
            ' clamped to 0; a form at (-30, 100) gives (-10, 140), which becomes (0, 140).
            frmLoc = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)
            If frmLoc.X < 0 Then
                frmLoc.X = 0
            End If
            If frmLoc.Y < 0 Then
                frmLoc.Y = 0
            End If

            ' Every edit path needs a profileSymbology entry for the key; without one, no dialog
            ' opens.
            If TypeOf (cControl.ColSymbology(dictName)) Is ZalsaZo.profileSymbology Then
                Dim ps As ZalsaZo.profileSymbology
                ps = cControl.ColSymbology(dictName)
                ' Types are tested in order: Profile, then pInter, then pPoint. A profile matching
                ' none of them opens nothing.
                If TypeOf (cControl.ColProfiles(dictName)) Is ZalsaZo.Profile Then
                    Dim fPO As New frmETS_ProfileOptions(Me)
                    fPO.initProfileProperties(ps)
                    fPO.Location = frmLoc
                    ' Only an OK result repaints the form; any other result leaves it as it is.
                    Select Case fPO.showDialog
                        Case DialogResult.OK
                            Me.Refresh()
                    End Select
                Else
                    ' Only the "Point profile" and "Interval profile" types open a dialog; any other pInter
                    ' type does nothing.
                    If TypeOf (cControl.ColProfiles(dictName)) Is ZalsaZo.pInter Then
                        Dim pI As ZalsaZo.pInter
                        pI = cControl.ColProfiles(dictName)
                        Select Case pI.Type

                            ' Both interval dialogs get the symbology ps, not pI; pI.Type only
                            ' decides which dialog opens.
                            Case "Point profile"

                                Dim frmIP As New frmETS_InterPointOptions(Me)
                                frmIP.initInterPointProperties(ps)
                                frmIP.Location = frmLoc
                                Select Case frmIP.showDialog
                                    Case DialogResult.OK
                                        Me.Refresh()
                                End Select

                            Case "Interval profile"

                                Dim frmILB As New frmETS_InterLineOptions(Me)
                                frmILB.initInterLineProperties(ps)
                                frmILB.Location = frmLoc
                                Select Case frmILB.showDialog
                                    Case DialogResult.OK
                                        Me.Refresh()
                                End Select
                        End Select
                    Else
                        If TypeOf (cControl.ColProfiles(dictName)) Is ZalsaZo.pPoint Then
                            Dim pP As ZalsaZo.pPoint
                            pP = cControl.ColProfiles(dictName)

                            ' This dialog takes the form and the key instead of the symbology, and
                            ' its result is ignored, so no Refresh follows it.
                            Dim frmPP As New frmETS_PointPointOptions(Me, dictName)
                            frmPP.Location = frmLoc
                            frmPP.showDialog()
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            ' The tag after Name names the handler in the log entry and differs from the method
            ' name.
            RasterTools.LogFile.ET_WriteLogEntry(ET.appErrorMsg & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString(), Name & ":gwl_Click", False)
        End Try

    End Sub

    Private Sub SetSymbolVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowDataPointsMenu.Click

        Try

            Dim dictName As String
            dictName = Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex).Text
            Dim ps As ZalsaZo.profileSymbology
            ps = cControl.ColSymbology(dictName)

            ' The symbol's visibility simply mirrors the menu item's Checked state at the moment
            ' Click is handled.
            If Me.ShowDataPointsMenu.Checked = True Then

                ps.symbol.visible = True
            Else
                ps.symbol.visible = False
            End If
            ' The selected row is redrawn first so the list shows the new state, and then the
            ' chart is redrawn through cControl.Refresh.
            Me.ProfileTreeList.RefreshItem(Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex))
            Me.ProfileTreeList.Invalidate()
            Me.cControl.Refresh()

        Catch ex As Exception
            RasterTools.LogFile.ET_WriteLogEntry(ET.appErrorMsg & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString(), Name & ":gyl_click", False)
        End Try

    End Sub

    Private Sub SelectActiveProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetActiveProfileMenuItem.Click

        ' sets active profile to manually add new vertices
        Try

            ' Unlike the other handlers, this one checks for a selection, so with no row selected
            ' it does nothing and writes no log entry.
            If Me.ProfileTreeList.SelectedIndex >= 0 Then
                Dim dictName As String
                dictName = Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex).Text
                ' activeProfile stores the key name, not the profile object.
                cControl.activeProfile = dictName
                Me.ProfileTreeList.RefreshItem(Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex))
                Me.ProfileTreeList.Invalidate()
            End If

        Catch ex As Exception
            RasterTools.LogFile.ET_WriteLogEntry(ET.appErrorMsg & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString(), Name & ":gwy_Click", False)
        End Try


    End Sub

    Private Sub SetLabelPointsVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelPointsMenuItem.Click

        Try

            Dim dictName As String
            dictName = Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex).Text
            Dim ps As ZalsaZo.profileSymbology
            ps = cControl.ColSymbology(dictName)

            ' Label drawing follows the menu item's Checked state, in the same way as point
            ' visibility.
            If Me.LabelPointsMenuItem.Checked = True Then
                ps.labelPoints = True
            Else
                ps.labelPoints = False
            End If

            ' Redraw the selected row, then the chart.
            Me.ProfileTreeList.RefreshItem(Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex))
            Me.ProfileTreeList.Invalidate()
            Me.cControl.Refresh()

        Catch ex As Exception
            RasterTools.LogFile.ET_WriteLogEntry(ET.appErrorMsg & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString(), Name & ":gwz_Click", False)
        End Try

    End Sub

    Private Sub RemoveSelectedProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveProfileMenuItem.Click

        Dim dictName As String

        Try

            dictName = Me.ProfileTreeList.Items(Me.ProfileTreeList.SelectedIndex).Text


            Dim res As Boolean
            res = removeProfile(dictName, False)
            ' The list is rebound only when removeProfile returns True; otherwise it keeps showing
            ' the existing names.
            If res = True Then
                ' Roots is replaced with the whole name collection, rather than one row being
                ' removed, so the list matches cControl after the removal.
                Me.ProfileTreeList.Roots = cControl.colNames
                Me.ProfileTreeList.Invalidate()
            End If

        Catch ex As Exception
            RasterTools.LogFile.ET_WriteLogEntry(ET.appErrorMsg & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString(), Name & ":gxb_Click", False)
        End Try


    End Sub

#End Region

End Class
End Namespace
