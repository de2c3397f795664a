' The log and option texts of the hydrologic functions of ETSCore (imported by ETSCore.FlowAndStreams.vb).
Namespace FenlaNia

    Friend NotInheritable Class ETStringConstants

        Friend Enum str
            NULLOBJECT_IRASTERDATASET
            NOTPOINTCOVERAGE
            CALSINIT_SPATIALANALYST
            SPATIALANALYST_DISABLED
            OUPUTGRID_EXISTS
            ERRORSTR
            SEPARATORLINE
            NORMAL
            SUCCESSFULL
            NEWLINE
            SNAP_BY_ACCUMULATION
            SNAP_BY_FLOWDIRECTION
            SNAP_BY_SLOPE
            SNAPPINGOPTIONOPTIONERROR
        End Enum

        ' The snapping options are the lower-case methods frmETG_SnapPourPoints hands on.
        Friend Shared Function enumstrings(ByVal eString As str) As String
            Select Case eString
                Case str.NULLOBJECT_IRASTERDATASET
                    Return "The input dataset is empty."
                Case str.NOTPOINTCOVERAGE
                    Return "The input feature class is not a point feature class."
                Case str.CALSINIT_SPATIALANALYST
                    Return "The Spatial Analyst licence could not be initialised."
                Case str.SPATIALANALYST_DISABLED
                    Return "The Spatial Analyst extension is not enabled."
                Case str.OUPUTGRID_EXISTS
                    Return "The output already exists."
                Case str.ERRORSTR
                    Return " Error: "
                Case str.SEPARATORLINE
                    Return "----------"
                Case str.NORMAL
                    Return "Info"
                Case str.SUCCESSFULL
                    Return "The function completed successfully."
                Case str.NEWLINE
                    Return vbNewLine
                Case str.SNAP_BY_ACCUMULATION
                    Return "based_on_acc"
                Case str.SNAP_BY_FLOWDIRECTION
                    Return "based_on_fd"
                Case str.SNAP_BY_SLOPE
                    Return "based_on_slope"
                Case Else
                    Return "The snapping option is not valid."
            End Select
        End Function

    End Class

End Namespace
