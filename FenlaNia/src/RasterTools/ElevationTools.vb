' Helpers for an ArcMap extension. They cover dialogs for picking a temporary folder, a new text
' file or an existing text file; checks that an output feature class location is writable and that
' the class is not already loaded in the focus map; shapefile existence tests and deletion of
' same-named datasets; fuzzy-tolerance validation; and a projected-coordinate-system test. Map and
' dialog calls reach ArcMap through the shared MxApplication field, which must be set before
' ET_IsItInTheMap or the file dialogs run. ET_CheckOutput chains ET_IsFolderWriteble and then
' ET_IsItInTheMap, stopping at the first failure. Most failures are shown by MsgBox or logged
' through ET_WriteLogEntry, then turned into False or an empty string instead of being rethrown.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.esriSystem

Namespace RasterTools
    Module ElevationTools
        ''' <summary>
        ''' Shared ArcMap application handle read by ET_IsItInTheMap, ET_CreateTextFile and
        ''' ET_GetUserFileName; if it is Nothing, ET_IsItInTheMap falls into its Catch and reports
        ''' True, and the dialogs without a form fail into an empty result.
        ''' </summary>
        Public MxApplication As IMxApplication
        ''' <summary>
        ''' The four warning texts list the reasons a layer is left out of a selection; the raster
        ''' and surface texts add an unrecognized pixel type to the spatial reference reasons shared
        ''' with the feature and TIN texts.
        ''' </summary>
        Public Const SurfaceLayerWarning As String = "There is at least one surface layer with" & vbCrLf & _
                                                          " * Undefined Spatial Reference" & vbCrLf & _
                                                          " * Geographic Coordinate System" & vbCrLf & _
                                                          " * Unrecognized Pixel Type" & vbCrLf & _
                                                          " in the Map. Such layers will not be included in the selection."

        Public Const RasterLayerWarning As String = "There is at least one raster layer with" & vbCrLf & _
                                                          " * Undefined Spatial Reference" & vbCrLf & _
                                                          " * Geographic Coordinate System" & vbCrLf & _
                                                          " * Unrecognized Pixel Type" & vbCrLf & _
                                                          " in the Map. Such layers will not be included in the selection."
        Public Const FeatureLayerWarning As String = "There is at least one feature layer with" & vbCrLf & _
                                                          " * Undefined Spatial Reference" & vbCrLf & _
                                                          " * Geographic Coordinate System" & vbCrLf & _
                                                          " in the Map. Such layers will not be included in the selection."
        Public Const TinLayerWarning As String = "There is at least one TIN layer with" & vbCrLf & _
                                                  " * Undefined Spatial Reference" & vbCrLf & _
                                                  " * Geographic Coordinate System" & vbCrLf & _
                                                  " in the Map. Such layers will not be included in the selection."
        ''' <summary>
        ''' One form instance is created with the module and shared by every caller of
        ''' SurfaceCommand.
        ''' </summary>
        Public SurfaceCommand As New FenlaNia.frmETSCommand

        Structure FWdetails
            Dim wsName As String
            Dim wsCategory As String
            Dim wsValid As Boolean
        End Structure
        ''' <summary>
        ''' Describes an output feature class; of its fields, ET_CheckOutput and ET_IsItInTheMap
        ''' read only locationPath, baseName and fullName.
        ''' </summary>
        Structure FCdetails
            Dim className As String
            Dim baseName As String
            Dim fullName As String
            Dim locationPath As String
            Dim locationCategory As String
            Dim locationWritable As Boolean
            Dim classExists As Boolean
            Dim classReplace As Boolean
            Dim classValid As Boolean
        End Structure

        Public Function ET_GetUserTempFolder() As String
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Makes user select the folder and returns it's path
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim pFB As New FolderBrowserDialog
            Dim userFolder As String
            Dim pFileInfo As IO.DirectoryInfo

            pFB.Description = "Temporary Files Path"

            ' Cancelling or closing the dialog takes the Case Else branch and yields an empty
            ' string, which callers must treat as "no folder".
            Select Case pFB.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    userFolder = pFB.SelectedPath
                    'Check if user folder exists
                    If (Not My.Computer.FileSystem.DirectoryExists(userFolder)) Then
                        ' A folder that had to be created is returned at once, without the
                        ' read-only check applied to existing folders.
                        Call My.Computer.FileSystem.CreateDirectory(userFolder)
                        Return userFolder
                    End If
                    'Check directory security properties
                    pFileInfo = My.Computer.FileSystem.GetDirectoryInfo(userFolder)
                    ' Bit value 1 is FileAttributes.ReadOnly, so an existing folder is accepted
                    ' only when that flag is clear; otherwise the user is told and an empty string
                    ' is returned.
                    If (pFileInfo.Attributes And 1) = 0 Then
                        Return userFolder
                    Else
                        MsgBox("User ID should have the ""Full"" access to the Temporary Files folder.Please select another one")
                        Return String.Empty
                    End If
                Case Else
                    Return String.Empty
            End Select

        End Function

        ''' <summary>
        ''' Both arguments are ByRef; sMessage is written only on failure, so on success it keeps
        ''' whatever the caller passed in.
        ''' </summary>
        Public Function ET_CheckOutput(ByRef checkFC As FCdetails, ByRef sMessage As String) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check whether FC output location is writable and feature class is not in the map document

            ' checkFC      : FCdetails object
            ' sMessage     : returns a comment about performed checks

            ' ET_CheckOutput: True if the output location is writable and FC is not in the map. False - otherwise
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim isWriteble As Boolean
            ' Writability is tested first; ET_IsFolderWriteble may itself show a message box
            ' before this message is set.
            isWriteble = ET_IsFolderWriteble(checkFC.locationPath)
            If Not isWriteble Then
                sMessage = "Input workspace is not writable for the current user!"
                Return False
            End If
            ' Reached only for a writable location; any error inside ET_IsItInTheMap counts as "in
            ' the map" and so also fails here.
            If ET_IsItInTheMap(checkFC) Then
                sMessage = "Feature class with that name (" & checkFC.fullName & ") exists in the Map!" & _
                            vbCrLf & "Please specify different name."
                Return False
            End If
            Return True

        End Function

        ''' <summary>
        ''' Returns True if any one of the .shp, .shx or .dbf parts exists, so a partly deleted
        ''' shapefile still counts as existing.
        ''' </summary>
        Public Function ET_DoesShapeFileExist(ByRef pPath As String) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check whether shp-file with such name exists.

            ' pPath        : path WITH shp file name
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim shpPath As String
            Try
                ' InStr returns the 1-based position or 0, and a non-zero position is taken as
                ' True; the search is case-sensitive, so ".SHP" is not stripped.
                If InStr(1, pPath, ".shp", CompareMethod.Binary) Then ' component name extension is input
                    ' Everything from the first ".shp" onward is cut off, e.g. "C:\out\roads.shp"
                    ' becomes "C:\out\roads" before the three extensions are appended.
                    shpPath = Left(pPath, InStr(1, pPath, ".shp", CompareMethod.Binary) - 1)
                Else ' no extension is input
                    shpPath = pPath
                End If
                If My.Computer.FileSystem.FileExists(shpPath & ".shp") Or _
                    My.Computer.FileSystem.FileExists(shpPath & ".shx") Or _
                    My.Computer.FileSystem.FileExists(shpPath & ".dbf") Then

                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' After logging, the function ends with no Return, so it yields the Boolean
                ' default, False.
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "Declining to overwrite file)", False)
            End Try
        End Function

        ''' <summary>
        ''' Matches by comparing workspace path and dataset browse name, both upper-cased, against
        ''' locationPath and baseName, first over feature layers and then over standalone tables.
        ''' </summary>
        Public Function ET_IsItInTheMap(ByVal checkFC As FCdetails) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check whether FC with given catalog path and name is currently loaded into the Map document

            ' checkFC      : FCdetails object
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim pApp As IApplication
            Dim pMXD As IMxDocument
            Dim pMap As IMap
            Dim pEnumLayer As IEnumLayer
            Dim pLayer As ILayer
            Dim pFL As IFeatureLayer
            Dim pDs As IDataset
            Dim pWs As IWorkspace
            Dim pID As UID
            Dim pST As IStandaloneTable
            Dim pStC As IStandaloneTableCollection
            Dim i As Integer

            Try
                pApp = MxApplication
                pMXD = pApp.Document
                pMap = pMXD.FocusMap
                ' An empty map short-circuits to False, so standalone tables are not checked when
                ' the map has no layers.
                If pMap.LayerCount = 0 Then
                    Return False
                End If
                ' get the enumLayer for Feature layers
                pID = New UID
                pID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}" 'IFeatureLayer
                ' Passing True asks for feature layers nested inside group layers as well as
                ' top-level ones.
                pEnumLayer = pMap.Layers(pID, True)
                pEnumLayer.Reset()
                pLayer = pEnumLayer.Next

                Do While Not pLayer Is Nothing
                    pFL = pLayer
                    If pFL Is Nothing Then GoTo NextLayer
                    pDs = pFL
                    pWs = pDs.Workspace
                    ' Case-insensitive match, e.g. a layer from "c:\data\out.gdb" named "ROADS"
                    ' matches locationPath "C:\Data\out.gdb" with baseName "roads".
                    If UCase(pWs.PathName) = UCase(checkFC.locationPath) And UCase(pDs.BrowseName) = UCase(checkFC.baseName) Then
                        Return True
                    End If
NextLayer:
                    pLayer = pEnumLayer.Next
                Loop

                ' Tables are reached by casting the map to IStandaloneTableCollection, because
                ' IMap.Layers does not enumerate them.
                pStC = pMap
                For i = 0 To pStC.StandaloneTableCount - 1
                    pST = pStC.StandaloneTable(i)
                    pDs = pST
                    pWs = pDs.Workspace
                    If UCase(pWs.PathName) = UCase(checkFC.locationPath) And UCase(pDs.BrowseName) = UCase(checkFC.baseName) Then
                        Return True
                    End If
                Next

                Return False
            Catch
                ' Any error, including a Nothing MxApplication or a layer whose workspace cannot
                ' be read, is reported as "in the map", so output is refused rather than allowed.
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Despite the parameter name, the read-only test is made on the parent directory of pPath,
        ''' not on pPath itself.
        ''' </summary>
        Public Function ET_IsFolderWriteble(ByVal pPath As String) As Boolean
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Checks whether given folder is writable for current user

            ' pPath        : holder full path
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim sFolder As String
            Dim pfDirInfo As IO.DirectoryInfo

            Try
                'get user folder directory object
                pfDirInfo = My.Computer.FileSystem.GetDirectoryInfo(pPath)
                'check whether directory exists and it is writeable
                sFolder = pfDirInfo.Name
                ' Parent is Nothing for a drive root such as "C:\", so the next line raises an
                ' error there and the Catch returns False with a message box.
                sFolder = pfDirInfo.Parent.FullName
                pfDirInfo = pfDirInfo.Parent
                ' Only the ReadOnly attribute bit (value 1) is examined; access-control lists are
                ' not consulted.
                If (pfDirInfo.Attributes And 1) = 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("Your folder selection does not have a valid access path." & vbCrLf & _
                       pPath & vbCrLf & _
                       ex.Message)
                ' The user sees the message box and the log gets an entry, so callers receive only
                ' False and need not report again.
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "Folder is not writeable", False)
                Return False
            End Try
        End Function

        Public Function ET_CopyFile(ByVal sSourceName As String, ByVal sDestName As String) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Copies the file

            ' sSourceName      : source file full path
            ' sDestName        : copy file full path
            ' Retruns "True" in case of success
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Try
                ' My.Computer.FileSystem.CopyFile without an overwrite flag throws when sDestName
                ' exists, which ends in the Catch and a False result.
                My.Computer.FileSystem.CopyFile(sSourceName, sDestName)
                Return True
            Catch ex As Exception
                MsgBox("Error copying the File: " & sSourceName & vbCrLf & ex.Message)
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "Error copying the File(s)", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Opens the workspace at sPath with the factory chosen by sCategory, then deletes every
        ''' dataset whose name equals sName; it returns False if any match could not be deleted or
        ''' an error occurred.
        ''' </summary>
        Public Function ET_DeleteFC(ByVal sPath As String, ByVal sName As String, ByVal sCategory As String) As Boolean
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Deletes all FCs with the same name

            ' sPath            : location path
            ' sName            : dataset name
            ' sCategory        : folder OR File GDB OR PDB
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim pWs As IWorkspace
            Dim pBuildingDs As IDataset       'IFeatureDataset
            Dim pDSName As IDatasetName       'IFeatureDatasetName
            Dim pEnumDSName As IEnumDatasetName
            Dim pWorkspaceName As IWorkspaceName
            Dim pWsMngr As IFeatureWorkspaceManage
            Dim pPS As IPropertySet
            Dim bFailed As Boolean = False

            Try
                ET_DeleteFC = False

                ' Connection properties are built once and used both by the WorkspaceName and by
                ' the factory's Open call.
                pPS = New PropertySet
                pPS.SetProperty("DATABASE", sPath)
                pWorkspaceName = New WorkspaceName
                pWorkspaceName.ConnectionProperties = pPS

                ' The category strings must match exactly; any other value leaves
                ' WorkspaceFactoryProgID unset.
                If sCategory = "Folder" Then 'ET_GetWorkspaceInfoAsText 1 - folder
                    pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesFile.ShapefileWorkspaceFactory.1"
                ElseIf sCategory = "File GDB" Then
                    pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory.1"
                ElseIf sCategory = "Personal GDB" Then
                    pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory.1"
                End If

                ' Opens the target workspace.
                Dim pWorkspaceFactory As IWorkspaceFactory
                pWorkspaceFactory = pWorkspaceName.WorkspaceFactory
                ' The second argument 0 is the parent window handle, meaning no owner window for
                ' any prompt the factory shows.
                pWs = pWorkspaceFactory.Open(pPS, 0)

                ' esriDTAny lists datasets of every type, so a table or raster with the same name
                ' is also a candidate for deletion.
                pEnumDSName = pWs.DatasetNames(esriDatasetType.esriDTAny)
                pDSName = pEnumDSName.Next
                pWsMngr = pWs

                Do Until pDSName Is Nothing
                    ' The comparison is exact as the = operator makes it, so for instance "Roads"
                    ' and "roads" are treated as different names.
                    If pDSName.Name = sName Then
                        ' Select feature classes to delete.
                        If pWsMngr.CanDelete(pDSName) Then
                            ' Delete the selected feature classes.
                            pWsMngr.DeleteByName(pDSName)
                            ET_DeleteFC = True
                        Else
                            ' The failure is latched in bFailed so that a later successful
                            ' deletion of another same-named dataset cannot hide it.
                            ET_DeleteFC = False
                            bFailed = True
                        End If
                    End If
                    pDSName = pEnumDSName.Next
                Loop
                ' With no matching dataset the result is True, since nothing failed; callers
                ' cannot tell "deleted" from "nothing to delete".
                ET_DeleteFC = Not bFailed

            Catch ex As Exception
                MsgBox("Could not delete the dataset " & sPath & "\" & sName & vbCrLf & ex.Message)
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "Deleting existing Features", False)
                ET_DeleteFC = False
            End Try
        End Function

        ''' <summary>
        ''' Compares sFuzzy against dTol from ET_CalcFuzzyToleranceFC2 for the named layer; returns
        ''' False only when sFuzzy exceeds dTol times 100000 or on error, and otherwise True with an
        ''' advisory sMessage.
        ''' </summary>
        Public Function validateFuzzy(ByRef sLayer As String, ByRef sFuzzy As String, ByRef sMessage As String) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Validate the existing linear unit coordinate system of the given layer
            ' Suggest adequate value if user didn't specify any for ES cluster tolerance

            ' sLayer       : the existing layer name
            ' sFuzzy       : the Fuzzy Tolerance value
            ' sMessage     : result of tolerance validation. Also used as a suggestion
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim dTol As Double
            Dim pFl As IFeatureLayer
            Dim pFC As IFeatureClass
            Dim dFuzzy As Double
            Dim nError As Long

            Try
                ' nError records the stage reached, so the error box at the end can say which step
                ' failed.
                nError = 1

                ' With an empty layer name dTol stays 0, so any positive sFuzzy fails the first
                ' check and a blank or zero value passes with an empty message.
                If sLayer <> "" Then
                    pFl = ET_getLayer(sLayer)
                    pFC = pFl.FeatureClass
                    dTol = ET_CalcFuzzyToleranceFC2(pFC)
                End If

                nError = 2
                ' A blank tolerance is read as 0; non-numeric text makes CDbl throw and lands in
                ' the Catch at stage 2.
                If Len(sFuzzy) > 0 Then
                    dFuzzy = CDbl(sFuzzy)
                Else
                    dFuzzy = 0
                End If

                nError = 3
                ' Hard limit: with dTol = 0.001 any value above 100 is rejected with this message
                ' and the function returns False.
                If dFuzzy > (dTol * 100000) Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' the case is valid, but the tool may not do what user wants
                    sMessage = "Selected Fuzzy Tolerance is too big." & vbCrLf & _
                               "It may cause unclosed ES arcs. Please err on the side of smaller values."
                    validateFuzzy = False
                    Exit Function
                End If

                nError = 4
                ' Soft limits, with dTol = 0.001: below 0.00001 warns "too small", above 1 (up to
                ' 100) warns "may be too big", and 0.00001 to 1 gives an empty message; all three
                ' cases return True.
                If dFuzzy < (dTol / 100) Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' the value specified is much smaller than the recommended one
                    sMessage = "Selected Fuzzy Tolerance is too small." & vbCrLf & _
                               "It may negatively affect the performance of the tool" & vbCrLf & _
                               "and cause slivers by not being able to resolve the ES intersections."
                ElseIf dFuzzy > (dTol * 1000) Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' values may be to big
                    sMessage = "Selected Fuzzy Tolerance may be too big." & vbCrLf & _
                                "Risk of creating unwanted arcs."
                Else
                    sMessage = ""
                End If
                nError = 5

                validateFuzzy = True
            Catch ex As Exception
                ' After the message box the function returns the Boolean default, False, and
                ' sMessage keeps its previous value.
                MsgBox(Err.Description & " - validateFuzzy " & nError)
            End Try
        End Function

        ''' <summary>
        ''' Shows an ArcGIS save dialog filtered to text files and builds a full path from the
        ''' chosen folder and name; any existing file at that path is deleted so the caller starts
        ''' with a new file.
        ''' </summary>
        Public Function ET_CreateTextFile(ByVal sTitle As String, Optional ByRef pForm As Form = Nothing) As String
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Creates the global label text file in the User selected directory

            ' sTitle       : Provides the Dialog title
            ' ET_CreateTextFile: returns the Text file path and name 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim bResult As Boolean
            Dim pApp As IApplication
            Dim pGxDialog As IGxDialog
            Dim pGxTxtFContainer As IGxObjectFilter
            Dim pFolder As IGxObject
            Dim sTextFile As String
            pApp = MxApplication
            pGxDialog = New GxDialog
            pGxTxtFContainer = New GxFilterTextFiles
            pFolder = Nothing
            Try
                pGxDialog.ObjectFilter = pGxTxtFContainer
                pGxDialog.Title = sTitle

                ' The dialog is owned by pForm when one is given; otherwise it is owned by the
                ' ArcMap main window, which needs MxApplication.
                If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                    bResult = pGxDialog.DoModalSave(pApp.hWnd)
                Else
                    bResult = pGxDialog.DoModalSave(pForm.Handle.ToInt32)
                End If

                If bResult Then
                    pFolder = pGxDialog.FinalLocation

                    ' The extension test looks anywhere in the name, so "a.txt.bak" keeps its name
                    ' unchanged, while "report" gains ".txt".
                    If InStr(1, pGxDialog.Name, ".txt") > 0 Or InStr(1, pGxDialog.Name, ".csv") > 0 Or InStr(1, pGxDialog.Name, ".dat") > 0 Then
                        ' user specified Label file extension
                        If Right(pFolder.FullName, 1) = "\" Then
                            sTextFile = pFolder.FullName & pGxDialog.Name
                        Else
                            sTextFile = pFolder.FullName & "\" & pGxDialog.Name
                        End If
                    Else
                        ' add extension automatically
                        If Right(pFolder.FullName, 1) = "\" Then
                            sTextFile = pFolder.FullName & pGxDialog.Name & ".txt"
                        Else
                            sTextFile = pFolder.FullName & "\" & pGxDialog.Name & ".txt"
                        End If
                    End If
                    ' Dir returns the file name when it exists and an empty string when it does
                    ' not, so Kill runs only for an existing file.
                    If Len(Dir(sTextFile)) > 0 Then ' File exists, if we are here
                        Kill(sTextFile) ' deleting the file
                    End If
                    ET_CreateTextFile = sTextFile
                Else
                    ET_CreateTextFile = String.Empty
                End If
            Catch ex As Exception
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "(Dim pGcs design folder)", False)
                ET_CreateTextFile = String.Empty
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Shows an ArcGIS open dialog filtered to text files and returns the full path of the one
        ''' chosen item, or an empty string on cancel or error.
        ''' </summary>
        Public Function ET_GetUserFileName(ByVal sTitle As String, Optional ByRef pForm As Form = Nothing) As String
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Gets the existing file name from user

            ' sTitle       : Provides the Dialog title
            ' ET_GetUserFileName: returns the Text file path and name 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim bResult As Boolean
            Dim pApp As IApplication
            Dim pGxDialog As IGxDialog
            Dim pGxFilter As IGxObjectFilter
            Dim pFolder As IGxObject
            Dim pFileName As IEnumGxObject
            Dim pName As IName
            Dim sTextFile As String
            pApp = MxApplication
            pGxDialog = New GxDialog
            pGxFilter = New GxFilterTextFiles
            pFolder = Nothing
            pFileName = Nothing
            Try
                pGxDialog.ObjectFilter = pGxFilter
                pGxDialog.Title = sTitle
                ' Single selection ensures that taking the first element of the returned
                ' enumeration gives the user's only choice.
                pGxDialog.AllowMultiSelect = False

                If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                    bResult = pGxDialog.DoModalOpen(pApp.hWnd, pFileName)
                Else
                    bResult = pGxDialog.DoModalOpen(pForm.Handle.ToInt32, pFileName)
                End If

                If bResult Then
                    pFolder = pGxDialog.FinalLocation
                    ' DoModalOpen fills pFileName with the selected objects; the enumeration is
                    ' reset before Next so reading starts at the first item.
                    pFileName.Reset()
                    pFolder = pFileName.Next
                    pName = pFolder.InternalObjectName
                    sTextFile = pFolder.FullName
                    Return (sTextFile)
                Else
                    Return (String.Empty)
                End If
            Catch ex As Exception
                ET_WriteLogEntry(Err.Description & ET_GetVerString, "(Dim pGcs design folder)", False)
                Return (String.Empty)
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Returns False only for a projected coordinate system; Nothing, geographic, unknown and
        ''' any cast error all give True.
        ''' </summary>
        Public Function ET_IsSpatRefUnknown(ByVal inSref As ISpatialReference) As Boolean
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Checks if Spatial Reference is projected one
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Try

                If inSref Is Nothing Then Return True
                'If unknown then ProjectedCoordSys undefined
                Dim pProjectedCS As IProjectedCoordinateSystem = TryCast(inSref, IProjectedCoordinateSystem)
                ' TryCast yields Nothing for any spatial reference that does not implement
                ' IProjectedCoordinateSystem, so no exception is needed to detect it.
                If pProjectedCS IsNot Nothing Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Return True
            End Try
        End Function
    End Module
End Namespace
