' Manages raster output names and temporary rasters for ArcGIS tools. A save dialog collects the
' user's output location, and the chosen path is parsed and checked by ETG_IsValidRasterName. That
' check calls ETG_DoesRasterExist, which handles file and folder formats itself and passes
' geodatabases to ETG_DoesGDBRasterExist. The name generators probe the scratch folder for the
' first free numbered name. ETG_GetTempRDS and ETG_GetTempRDS_IMG copy a raster into that folder
' and compute its statistics. ETG_GetFinalRDS later reopens such a raster by path, saves it to the
' final workspace and deletes the source. Results travel through ByRef parameters and message
' strings, where "OK" means success.
Imports System.Management
Imports System.IO

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace RasterTools
''' <summary>
''' The module has no fields, so every call depends only on its arguments, the files on disk, the
''' opened workspaces and the ArcMap document.
''' </summary>
Module TempRasterManager
    '********************** et_GRID ETG_GetUserRasterName
    Function ETG_GetUserRasterName( _
                    ByVal sTitle As String, _
                    ByRef sPath As String, _
                    ByRef sName As String, _
                    ByRef sFormat As String, _
                    ByRef bExists As Boolean, _
                    ByRef sMessage As String, _
                    Optional ByVal pForm As Form = Nothing _
                    ) As String
        ' Returns the chosen output path, or an empty string. A cancelled dialog gives an empty
        ' string with sMessage "OK", and an exception gives an empty string with sMessage left
        ' untouched. Every other non-OK message is shown in a message box before returning.
        Try
            Dim SaveDialog As ESRI.ArcGIS.CatalogUI.IGxDialog
            Dim GxFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter
            Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject
            Dim pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2

            Dim nResult As MsgBoxResult

            Dim sFullName As String
            Dim sDialogName As String

            Dim sClassID As String
            ' These three class IDs are the only location kinds accepted; they are compared with
            ' the ClassID of the dialog's final location, and any other location gives "Invalid
            ' output location.".
            Dim sRasterDatasetClassID As String = "{2652E3C1-D2A4-11D3-8B07-0000F8774840}"

            Dim sGDB_Raster_FolderClassID As String = "{2652E3C2-D2A4-11D3-8B07-0000F8774840}"
            Dim sGDBClassID As String = "{52353152-891A-11D0-BEC6-00805F7C4268}"

            Dim bCanSave As Boolean

            Dim bHasDeleted As Boolean

            Dim sMessagePrompt As String
            Dim bCanDelete As Boolean
            Dim nButtons As MsgBoxStyle
            Dim sMessageTitle As String

            ' This prompt is shown only when an existing raster may be replaced and is not loaded
            ' in the map.
            sMessagePrompt = "A file with the same name already exists in the workspace." & vbNewLine & "Overwrite the existing raster ?"
            sMessageTitle = "ET GeoTools Message"
            nButtons = MsgBoxStyle.YesNo


            '*** Define the Save dialog
            '*** Initialize the dialog
            SaveDialog = New ESRI.ArcGIS.CatalogUI.GxDialog
            '*** Set the filter to show only rasters
            GxFilter = New ESRI.ArcGIS.Catalog.GxFilterRasterDatasets
            SaveDialog = New GxDialogClass()

            ' The filter makes the browser list raster datasets only.
            SaveDialog.ObjectFilter = GxFilter

            '*** Open the save dialog as model
            Dim pApp As ESRI.ArcGIS.Framework.IApplication
            ' The ArcMap main window is the dialog's owner unless the caller passes its own form.
            pApp = ElevationTools.MxApplication

            SaveDialog.Title = sTitle
            If pForm Is Nothing Then
                bCanSave = SaveDialog.DoModalSave(pApp.hWnd)
            Else
                bCanSave = SaveDialog.DoModalSave(pForm.Handle.ToInt32)
            End If

            If bCanSave = False Then
                sMessage = "OK"
                Return String.Empty
            Else
                '*** Get the file's name
                pGxObject = SaveDialog.FinalLocation

                sDialogName = SaveDialog.Name
                sFullName = pGxObject.FullName
                ' The branch is chosen by the class of the container the user browsed into, not by
                ' the typed name.
                sClassID = CType(pGxObject.ClassID, ESRI.ArcGIS.esriSystem.IUID).Value.ToString

                bCanDelete = False

                Select Case sClassID
                    Case sGDB_Raster_FolderClassID, sRasterDatasetClassID, sGDBClassID
                        ' The typed name is appended to the container path, so
                        ' ETG_IsValidRasterName receives one full path to split back into folder
                        ' and name.
                        sFullName = sFullName & "\" & sDialogName
                        ' bCanDelete starts False and is set only through ETG_DoesRasterExist. It
                        ' becomes True when a raster of that name is found, and geodatabase checks
                        ' clear it when another dataset kind holds the name.
                        sMessage = ETG_IsValidRasterName(sFullName, sPath, sName, sFormat, bExists, bCanDelete)
                        If sMessage = "OK" Then
                            Dim sPathToOutput As String = ""
                            sPathToOutput = sPath & "\" & sName
                            ' On success the path is rebuilt from the parsed folder and name
                            ' rather than taken from the dialog text.
                            Return sPathToOutput
                        Else
                            '*** check whether ther file already exists
                            If bExists = True Then
                                ' A raster loaded in the focus map is refused before any deletion
                                ' is attempted.
                                If ETG_IsRasterInTheMap(sFullName) = True Then
                                    '*** if yes, warn the user that the name is no good
                                    sFullName = ""
                                    sMessage = "The selected raster is loaded in the current map and cannot be replaced."
                                Else
                                    '*** Unless we can replace it (overwrite=yes)
                                    If bCanDelete = True Then
                                        nResult = MsgBox(sMessagePrompt, nButtons, sMessageTitle)
                                        If nResult = MsgBoxResult.Yes Then
                                            ' The existing raster is reopened from the parsed
                                            ' parts (sPath, sName, sFormat) so it can be deleted
                                            ' through its dataset.
                                            pRDS = ETG_OpenRasterDataset(sPath, sName, sFormat)
                                            If pRDS Is Nothing Then
                                                sMessage = "Cannot open raster: " & sFullName
                                                sFullName = ""
                                            Else
                                                ' After a successful delete, sMessage becomes "OK"
                                                ' and bExists is reset, so the caller receives the
                                                ' path of a name that is now free.
                                                bHasDeleted = ETG_DeleteTempRaster(pRDS)
                                                If bHasDeleted = True Then
                                                    sMessage = "OK"
                                                    bExists = False
                                                Else
                                                    sMessage = "Cannot open raster: " & sFullName
                                                    sFullName = ""
                                                End If
                                            End If
                                        Else
                                            ' Answering No gives "OK" with an empty path, the same
                                            ' result a cancelled dialog gives.
                                            sMessage = "OK"
                                            sFullName = ""
                                        End If
                                    Else
                                        sMessage = "Selected raster cannot be replaced. Please change the output raster name."
                                        sFullName = ""
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                        sMessage = "Invalid output location."
                        sFullName = ""
                End Select

                If sMessage <> "OK" Then
                    nResult = MsgBox(sMessage)
                End If

                Return sFullName
            End If
        Catch
            ' Any exception in the dialog or the checks ends here without a message box.
            Return String.Empty
        End Try
    End Function
    '********************** et_GRID ETG_IsValidRasterName
    ''' <summary>
    ''' It checks if the users typed a valid name including path
    ''' </summary>
    ''' <param name="sFullName"></param>
    ''' <param name="sPath"></param>
    ''' <param name="sName"></param>
    ''' <param name="sFormat"></param>
    ''' <param name="bExists"></param>
    ''' <param name="bCanReplace"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETG_IsValidRasterName( _
                ByVal sFullName As String, _
                ByRef sPath As String, _
                ByRef sName As String, _
                ByRef sFormat As String, _
                ByRef bExists As Boolean, _
                Optional ByRef bCanReplace As Boolean = True _
                ) As String

        ' Returns "OK", a warning or an error text. sFormat is set once a workspace type and
        ' extension are recognised. sPath and sName are written only when no early return happens,
        ' so after an error they keep the caller's values.
        Dim sWarning As String = String.Empty
        Dim sExtension As String
        Dim sNameOnly As String

        Try

            '*** Check if it's not only a name with no path
            If InStr(sFullName, "\") = 0 Then
                Return "The name must contain the output location. Please use the directory icon and make a choice." & sFullName
            End If

            Dim sLeft As String
            Dim sTmpFName As String
            Dim sReversed As String
            Dim nTmp As Integer

            '*** Store the original value
            sReversed = StrReverse(sFullName)
            ' The last backslash is found by searching the reversed string. For "C:\data\out.img",
            ' which has 15 characters, the reversed text has its first backslash at position 8, so
            ' 15 - 8 = 7 and the folder becomes "C:\data".
            nTmp = InStr(sReversed, "\")
            nTmp = Len(sFullName) - nTmp
            sLeft = Left(sFullName, nTmp)

            Dim sWSType As String

            ' The returned workspace type decides how the last path segment is parsed; only PGDB,
            ' FGDB and ARCINFO continue past the Select.
            sWSType = ET_GetWSType(sLeft)

            sExtension = ""
            sNameOnly = ""

            ' For the same example, 8 - 1 = 7 characters from the right gives "out.img".
            nTmp = InStr(sReversed, "\") - 1
            Select Case sWSType
                Case "PGDB"
                    ' In geodatabases the whole last segment is the name with no extension split,
                    ' so any dot stays in sNameOnly and is rejected below.
                    sTmpFName = Microsoft.VisualBasic.Right(sFullName, nTmp)
                    sNameOnly = sTmpFName

                Case "FGDB"
                    sTmpFName = Microsoft.VisualBasic.Right(sFullName, nTmp)
                    sNameOnly = sTmpFName

                Case "SDE"
                    Return "The selected location is not a valid workspace type already " & vbNewLine & "supported by ArcGIS." & vbNewLine & "Please select another location."

                Case "ARCINFO"
                    ' Only folder workspaces check that the parent folder exists on disk.
                    Dim oDir As DirectoryInfo = New DirectoryInfo(sLeft)

                    If oDir.Exists = False Then
                        Return "The folder " & sLeft & " does not exist in the disk." & vbNewLine & "Please check again."
                    End If

                    sTmpFName = Microsoft.VisualBasic.Right(sFullName, nTmp)
                    Dim pArray As String()
                    ' Splitting on dots: "out.img" gives name "out" and extension "img", "out"
                    ' gives no extension, and "a.b.img" gives three parts and is rejected.
                    pArray = Split(sTmpFName, ".")

                    If UBound(pArray) > 1 Then
                        Return "The path contains too many folders inside " & sTmpFName
                    Else
                        If UBound(pArray) = 0 Then
                            sNameOnly = sTmpFName
                            sExtension = ""
                        Else
                            sNameOnly = pArray(0)
                            sExtension = pArray(1)
                        End If
                    End If

                Case Else
                    Return "The selected location is not a valid workspace type already " & vbNewLine & "supported by ArcGIS." & vbNewLine & "Please select another location."
            End Select

            ' Upper-casing makes the extension tests case-insensitive, so ".Tif" matches "TIF".
            sExtension = UCase(sExtension)

            ' Geodatabase names never set an extension, so this branch covers them; the extension
            ' branch below applies to folder workspaces only.
            If sExtension = "" Then
                Select Case sWSType
                    Case "PGDB"
                        sFormat = "PGDB_GRID"

                        If InStr(sNameOnly, "\") > 0 Or InStr(sNameOnly, ".") > 0 Then
                            Return "The name cannot contain dots or slashes in " & vbNewLine & "the selected personal or file geodatabase: " & sTmpFName
                        End If
                    Case "FGDB"
                        sFormat = "FGDB_GRID"

                        If InStr(sNameOnly, "\") > 0 Or InStr(sNameOnly, ".") > 0 Then
                            Return "The name cannot contain dots or slashes in " & vbNewLine & "the selected personal or file geodatabase: " & sTmpFName
                        End If
                    Case "ARCINFO"
                        sFormat = "GRID"
                        Dim nMaxLength As Integer

                        nMaxLength = Len(sNameOnly)
                        ' Grid names may have at most 13 characters; "elevation_out" (13) passes,
                        ' while "elevation_out2" (14) is rejected.
                        If nMaxLength > 13 Then
                            Return "The name length cannot exceed the maximum allowed " & vbNewLine & "length for Grids stored in the selected " & vbNewLine & "geodatabase (13 chars.) " & sTmpFName
                        End If

                        If InStr(sNameOnly, "\") > 0 Then
                            Return "The name cannot contain dots in " & vbNewLine & "the selected personal or file geodatabase: " & sTmpFName
                        End If
                End Select
            Else
                If sExtension = "IMG" Then
                    sFormat = "IMAGINE Image"

                ElseIf sExtension = "TIF" Then
                    sFormat = "TIFF"

                ElseIf sExtension = "BMP" Then
                    sFormat = "BMP"
                    ' BMP, PNG and GIF are accepted, but the warning text becomes the return value
                    ' in place of "OK", so callers treat them as not OK.
                    sWarning = "Output raster extension: " & sExtension

                ElseIf sExtension = "PNG" Then
                    sFormat = "PNG"
                    sWarning = "Output raster extension: " & sExtension

                ElseIf sExtension = "GIF" Then
                    sFormat = "GIF"
                    sWarning = "Output raster extension: " & sExtension

                Else
                    '*** Any other extension is saved as an IMAGINE raster
                    sWarning = "Output raster extension: " & sExtension
                    ' An unrecognised extension falls back to IMAGINE, and the name checked and
                    ' returned is rewritten; "out.xyz" becomes "out.img".
                    sFormat = "IMAGINE Image"
                    sTmpFName = sNameOnly & ".img"

                End If

            End If

            ' Existence is checked with the parsed folder and the possibly rewritten name.
            ' bCanReplace is passed through to the caller, and an existing raster replaces any
            ' extension warning with the not-replaceable message.
            If ETG_DoesRasterExist(sLeft, sTmpFName, sFormat, bCanReplace) Then
                bExists = True
                sWarning = "Selected raster cannot be replaced. Please change the output raster name."
            End If

            '*** Pass the result to the class variables
            sPath = sLeft
            sName = sTmpFName

            If Len(sWarning) <> 0 Then
                Return sWarning
            Else
                Return "OK"
            End If

        Catch
            ' Any exception returns this text, possibly after sFormat was already changed.
            Return "Test failed."
        End Try


    End Function

    Function ETG_GetTempRasterName( _
                        ByVal sOutputType As String, _
                        ByVal sReserved As String _
                        ) As String
        ' Returns the first free name "tmpoutN" in the scratch folder, counting N from 1 and
        ' skipping sReserved. For example, with tmpout1.img present and tmpout2.img reserved, the
        ' result is tmpout3.img if its files are absent. Unsupported types give an empty string.
        Try

            Select Case sOutputType
                Case "IMAGINE Image"
                    Dim sPath As String
                    Dim sName As String
                    Dim bCanReplace As Boolean

                    sPath = ETG_GetScratchFolder()
                    sName = "tmpout"

                    bCanReplace = True

                    Dim i As Long = 0   '*** get rid of error 99

                    Dim sFallbackName As String

                    ' The counter is incremented before each test, so the first candidate checked
                    ' is index 1.
                    sFallbackName = sName & i & ".img"

                    ' The loop ends at the first candidate for which ETG_DoesRasterExist reports
                    ' no files.
                    Do While bCanReplace
                        i = i + 1
                        sFallbackName = sName & i & ".img"

                        ' The reserved name is compared case-insensitively, so a name the caller
                        ' is about to use is never returned again even though it is not on disk
                        ' yet.
                        If UCase(sFallbackName) = UCase(sReserved) Then
                            bCanReplace = True
                            Continue Do
                        End If

                        bCanReplace = ETG_DoesRasterExist(sPath, sFallbackName, "IMAGINE Image")
                    Loop

                    Return sFallbackName

                ' Same search as the IMAGINE case, with a ".tif" suffix and the TIFF existence
                ' check.
                Case "TIFF"
                    Dim sPath As String
                    Dim sName As String
                    Dim bCanReplace As Boolean

                    sPath = ETG_GetScratchFolder()
                    sName = "tmpout"

                    bCanReplace = True

                    Dim i As Long = 0   '*** get rid of error 99

                    Dim sFallbackName As String

                    sFallbackName = sName & i & ".tif"

                    Do While bCanReplace
                        i = i + 1
                        sFallbackName = sName & i & ".tif"

                        If UCase(sFallbackName) = UCase(sReserved) Then
                            bCanReplace = True
                            Continue Do
                        End If

                        bCanReplace = ETG_DoesRasterExist(sPath, sFallbackName, "TIFF")
                    Loop

                    Return sFallbackName

                Case Else
                    Return String.Empty
            End Select


        Catch
            ' Exceptions are logged and turned into an empty name.
            ET_WriteLogEntry("Test", "ETG_GetTempRasterName: Generate temporary name has failed.", False)
            Return String.Empty
        End Try


    End Function
    ''' <summary>
    ''' Copies inRDS into the scratch folder as an IMAGINE file under a free tmpout name, computes
    ''' statistics on the copy and returns it. If the raster cannot be saved as IMAGINE, pOutRDS_Tmp
    ''' stays Nothing, the statistics call throws, and the caller gets Nothing from the Catch.
    ''' </summary>
    Function ETG_GetTempRDS_IMG(ByRef inRDS As IRasterDataset2) As IRasterDataset2
        'This function is used to create and manipulate temporary rasters
        Dim pOutRDS_Tmp As IRasterDataset2
        pOutRDS_Tmp = Nothing

        Try
            Dim sPath_Tmp As String
            Dim sName_Tmp As String

            sPath_Tmp = ETG_GetScratchFolder()

            sName_Tmp = ETG_GetTempRasterName("IMAGINE Image", "")   '*** This will return a free name based on "tmpout"

            Dim pSaveAs_Tmp As ISaveAs2
            Dim pRDSEdit_Tmp As IRasterDatasetEdit2

            pSaveAs_Tmp = inRDS
            If pSaveAs_Tmp.CanSaveAs("IMAGINE Image") = True Then
                Dim pType As Type
                Dim pObject As Object
                Dim pWsFact_Tmp As IWorkspaceFactory
                Dim pWorkspace_Tmp As IWorkspace

                ' The raster workspace factory is created late-bound by ProgID and opened on the
                ' scratch folder, giving the file workspace that receives the copy.
                pObject = CreateObject("esriDataSourcesRaster.RasterWorkspaceFactory")

                pWsFact_Tmp = pObject

                pWorkspace_Tmp = pWsFact_Tmp.OpenFromFile(sPath_Tmp, 0)

                ' SaveAs writes a new dataset in the scratch workspace and returns it; inRDS
                ' itself is not changed.
                pOutRDS_Tmp = pSaveAs_Tmp.SaveAs(sName_Tmp, pWorkspace_Tmp, "IMAGINE Image")

            End If

            '*** The following line is critical, thus allow the save as to change the name if there is
            pRDSEdit_Tmp = pOutRDS_Tmp
            ' Statistics are computed on the new copy before it is handed back.
            pRDSEdit_Tmp.ComputeStats(0)

            Return pOutRDS_Tmp

        Catch ex As Exception
            ET_WriteLogEntry("Creating the temporary raster has failed.", "ETG_GetTempRDS", False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' TIFF counterpart of ETG_GetTempRDS_IMG that also shows a two-step progress dialog titled
    ''' sTit. The dialog is released in Finally, whether the copy succeeds or fails.
    ''' </summary>
    Function ETG_GetTempRDS(ByRef inRDS As IRasterDataset2, ByVal sTit As String) As IRasterDataset2
        'This function is used to create and manipulate temporary rasters
        Dim bHasTimer As Boolean
        Dim pTimer As ESRI.ArcGIS.Framework.IProgressDialog2
        Dim pOutRDS_Tmp As IRasterDataset2

        pTimer = Nothing
        pOutRDS_Tmp = Nothing

        Dim pStepProgressor As IStepProgressor
        pStepProgressor = Nothing

        Dim pTrackCancel As ITrackCancel
        pTrackCancel = Nothing

        Try

            '*** Set the progress bar
            Const nMaxCounter As Integer = 2
            Const nMinCounter As Integer = 1

            Dim nMax As Integer = nMaxCounter
            Dim nMin As Integer = nMinCounter

            ' ETG_SetProgressor fills pTimer, pStepProgressor and pTrackCancel through ByRef. The
            ' Step call right after it depends on pStepProgressor having been set; if it was not,
            ' the exception path returns Nothing.
            bHasTimer = ETG_SetProgressor(pTimer, pStepProgressor, pTrackCancel, nMax, nMin, sTit, "Starting the creation of temporary raster", True)

            pStepProgressor.Step()

            Dim sPath_Tmp As String
            Dim sName_Tmp As String

            sPath_Tmp = ETG_GetScratchFolder()
            ' The empty reserved name means only files already on disk are skipped.
            sName_Tmp = ETG_GetTempRasterName("TIFF", "")   '*** This will return a free name based on "tmpout"

            Dim pSaveAs_Tmp As ISaveAs2
            Dim pRDSEdit_Tmp As IRasterDatasetEdit2

            pSaveAs_Tmp = inRDS
            If pSaveAs_Tmp.CanSaveAs("TIFF") = True Then
                Dim pType As Type
                Dim pObject As Object
                Dim pWsFact_Tmp As IWorkspaceFactory
                Dim pWorkspace_Tmp As IWorkspace

                pObject = CreateObject("esriDataSourcesRaster.RasterWorkspaceFactory")

                pWsFact_Tmp = pObject

                pWorkspace_Tmp = pWsFact_Tmp.OpenFromFile(sPath_Tmp, 0)

                pOutRDS_Tmp = pSaveAs_Tmp.SaveAs(sName_Tmp, pWorkspace_Tmp, "TIFF")

            End If

            '*** The following line is critical, thus allow the save as to change the name if there is
            pRDSEdit_Tmp = pOutRDS_Tmp
            pRDSEdit_Tmp.ComputeStats(0)

            Return pOutRDS_Tmp

        Catch ex As Exception
            ET_WriteLogEntry("Creating the temporary raster has failed.", "ETG_GetTempRDS", False)
            Return Nothing
        Finally
            ' Releasing the progressor in Finally closes the dialog on both the success and the
            ' failure path.
            bHasTimer = ETG_ReleaseProgressor(pTimer, pStepProgressor, pTrackCancel)
        End Try

    End Function

    ''' <summary>
    ''' Reopens the raster at sRasterName and saves it as sOutName in sOutFolder, using the
    ''' workspace factory chosen by sOutFormat. The Finally block then deletes the opened input
    ''' raster. The source is therefore consumed even when the save fails or sOutFormat matches none
    ''' of the three cases, in which case Nothing is returned.
    ''' </summary>
    Function ETG_GetFinalRDS(ByVal sRasterName As String, ByVal sOutFolder As String, ByVal sOutName As String, ByVal sOutFormat As String, ByVal sTit As String) As IRasterDataset2
        Dim bHasTimer As Boolean
        Dim pTimer As ESRI.ArcGIS.Framework.IProgressDialog2
        Dim pOutRDS_Final As IRasterDataset2
        Dim pInputRDS As IRasterDataset2
        pTimer = Nothing
        pOutRDS_Final = Nothing
        pInputRDS = Nothing

        Dim pSaveAs_Final As ISaveAs2

        Dim pStepProgressor As IStepProgressor
        pStepProgressor = Nothing

        Dim pTrackCancel As ITrackCancel
        pTrackCancel = Nothing

        Try

            '*** Open the input raster name as a raster dataset
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sExt As String = String.Empty
            Dim bExists As Boolean = False

            Dim sDescription As String

            Dim pWorkspace_Final As IWorkspace
            Dim pWsFact_Final As IWorkspaceFactory

            ' Only bExists is used here, because an existing raster always yields a non-OK
            ' message. sExt receives the detected format, not a file extension, and is passed to
            ' ETG_OpenRasterDataset.
            sDescription = ETG_IsValidRasterName(sRasterName, sPath, sName, sExt, bExists)
            If bExists = True Then

                '*** Set the progress bar
                Dim nMax As Integer = 2
                Dim nMin As Integer = 1

                bHasTimer = ETG_SetProgressor(pTimer, pStepProgressor, pTrackCancel, nMax, nMin, sTit, "saving final output raster", True)
                pStepProgressor.Step()

                pInputRDS = ETG_OpenRasterDataset(sPath, sName, sExt)

                pSaveAs_Final = pInputRDS


                pWorkspace_Final = Nothing

                ' Both geodatabase kinds save with the "GDB" format string through their own
                ' workspace factory; the folder case saves as "GRID".
                If sOutFormat = "FGDB_GRID" Then

                    Dim pType As Type
                    Dim pObject As Object
                    pObject = CreateObject("esriDataSourcesGDB.FileGDBWorkspaceFactory")

                    pWsFact_Final = pObject

                    pWorkspace_Final = pWsFact_Final.OpenFromFile(sOutFolder, 0)

                    pOutRDS_Final = pSaveAs_Final.SaveAs(sOutName, pWorkspace_Final, "GDB")

                ElseIf sOutFormat = "PGDB_GRID" Then

                    Dim pType As Type
                    Dim pObject As Object
                    pObject = CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory")

                    pWsFact_Final = pObject

                    pWorkspace_Final = pWsFact_Final.OpenFromFile(sOutFolder, 0)

                    '*** This is ok
                    pOutRDS_Final = pSaveAs_Final.SaveAs(sOutName, pWorkspace_Final, "GDB")

                ElseIf sOutFormat = "GRID" Then

                    Dim pType As Type

                    Dim pObject As Object
                    pObject = CreateObject("esriDataSourcesRaster.RasterWorkspaceFactory")

                    pWsFact_Final = pObject

                    pWorkspace_Final = pWsFact_Final.OpenFromFile(sOutFolder, 0)

                    '*** This is ok
                    pOutRDS_Final = pSaveAs_Final.SaveAs(sOutName, pWorkspace_Final, "GRID")
                End If

                ' pOutRDS_Final is still Nothing when sOutFormat matched no branch.
                Return pOutRDS_Final
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' The exception message and the version string are logged before Nothing is returned.
            ET_WriteLogEntry(ex.Message + ET_GetVerString, "ETG_GetFinalRDS", False)
            Return Nothing
        Finally
            ' The input is deleted after the return value has been decided, so a returned dataset
            ' never refers to the deleted source.
            If pInputRDS IsNot Nothing Then ETG_DeleteTempRaster(pInputRDS)

            bHasTimer = ETG_ReleaseProgressor(pTimer, pStepProgressor, pTrackCancel)
        End Try


    End Function

    Function ETG_GetCalcRasterName( _
                            ByVal sOutputType As String, _
                            ByVal sReserved As String _
                            ) As String

        Dim sPath As String
        Dim sName As String
        Dim bCanReplace As Boolean

        ' Same numbered-name search as ETG_GetTempRasterName with the prefix "etrep_calc" (for
        ' example "etrep_calc1.img"), for IMAGINE output only; other types return an empty string.
        Try

            If sOutputType = "IMAGINE Image" Then
                sPath = ETG_GetScratchFolder()
                sName = "etrep_calc"

                bCanReplace = True

                Dim i As Long = 0   '*** get rid of error 99

                Dim sFallbackName As String

                sFallbackName = sName & i & ".img"

                Do While bCanReplace
                    i = i + 1
                    sFallbackName = sName & i & ".img"

                    If UCase(sFallbackName) = UCase(sReserved) Then
                        bCanReplace = True
                        Continue Do
                    End If

                    bCanReplace = ETG_DoesRasterExist(sPath, sFallbackName, "IMAGINE Image")
                Loop

                Return sFallbackName


            End If

            Return String.Empty

        Catch
            ET_WriteLogEntry("Test", "ETG_GetCalcRasterName: Generate temporary name has failed.", False)
            Return String.Empty
        End Try


    End Function

    Function ETG_GetHydroRasterName( _
                            ByVal sOutputType As String, _
                            ByVal sReserved As String _
                            ) As String

        Dim sPath As String
        Dim sName As String
        Dim bCanReplace As Boolean

        ' Same numbered-name search with the prefix "im_out", giving names like "im_out1.img";
        ' only IMAGINE output is handled.
        Try

            Select Case sOutputType
                Case "IMAGINE Image"
                    sPath = ETG_GetScratchFolder()
                    sName = "im_out"

                    bCanReplace = True

                    Dim i As Long = 0   '*** get rid of error 99

                    Dim sFallbackName As String

                    sFallbackName = sName & i & ".img"

                    Do While bCanReplace
                        i = i + 1
                        sFallbackName = sName & i & ".img"

                        If UCase(sFallbackName) = UCase(sReserved) Then
                            bCanReplace = True
                            Continue Do
                        End If

                        bCanReplace = ETG_DoesRasterExist(sPath, sFallbackName, "IMAGINE Image")
                    Loop

                    Return sFallbackName


                Case Else
                    Return String.Empty
            End Select


        Catch
            ET_WriteLogEntry("Test", "ETG_GetHydroRasterName: Generate temporary user raster name has failed.", False)
            Return String.Empty
        End Try


    End Function

    Public Function ETG_DoesRasterExist( _
                        ByVal sPath As String, _
                        ByVal sName As String, _
                        ByVal sOutputType As String, _
                        Optional ByRef bCanReplace As Boolean = True _
                        ) As Boolean

        ' Reports whether a raster name is taken. A file format counts as taken if the main file
        ' or any of its sidecar files is present. For sPath "C:\tmp" and sName "tmpout3.img", the
        ' base "C:\tmp\tmpout3" is tested with .img, .aux and .ige. Any exception returns True, so
        ' an unverifiable name is treated as taken.
        Try
            Dim sRasterFullName As String
            Dim sFinalName As String

            Select Case sOutputType
                Case "IMAGINE Image"
                    sRasterFullName = sPath & "\" & sName
                    ' The extension is found case-insensitively at its first occurrence in the
                    ' joined path, and everything before it becomes the base name.
                    If InStr(1, sRasterFullName, ".img", CompareMethod.Text) > 0 Then
                        sFinalName = Microsoft.VisualBasic.Left(sRasterFullName, InStr(1, sRasterFullName, ".img", CompareMethod.Text) - 1)
                    Else
                        sFinalName = sRasterFullName
                    End If

                    If My.Computer.FileSystem.FileExists(sFinalName & ".img") Or _
        My.Computer.FileSystem.FileExists(sFinalName & ".aux") Or _
        My.Computer.FileSystem.FileExists(sFinalName & ".ige") Then

                        ' bCanReplace is set only when something is found; otherwise the caller's
                        ' value is left as it was.
                        bCanReplace = True
                        Return True
                    Else
                        Return False

                    End If


                Case "TIFF"
                    sRasterFullName = sPath & "\" & sName
                    If InStr(1, sRasterFullName, ".tif", CompareMethod.Text) > 0 Then
                        sFinalName = Microsoft.VisualBasic.Left(sRasterFullName, InStr(1, sRasterFullName, ".tif", CompareMethod.Text) - 1)
                    Else
                        sFinalName = sRasterFullName
                    End If

                    If My.Computer.FileSystem.FileExists(sFinalName & ".tif") Or _
        My.Computer.FileSystem.FileExists(sFinalName & ".aux") Or _
        My.Computer.FileSystem.FileExists(sFinalName & ".tfw") Then

                        bCanReplace = True
                        Return True
                    Else
                        Return False

                    End If

                ' A GRID raster is a folder, so existence is a directory test.
                Case "GRID"
                    sRasterFullName = sPath & "\" & sName
                    If My.Computer.FileSystem.DirectoryExists(sRasterFullName) = True Then
                        bCanReplace = True
                        Return True

                    Else
                        Return False
                    End If

                Case "PGDB_GRID", "FGDB_GRID"
                    ' Geodatabase names are checked inside the workspace rather than on disk.
                    Return ETG_DoesGDBRasterExist(sPath, sName, sOutputType, bCanReplace)

                Case Else
                    Return False
            End Select

        Catch
            ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETG_DoesRasterExist", False)
            Return True
        End Try
    End Function
    Public Function ETG_DoesGDBRasterExist( _
                        ByVal sPath As String, _
                        ByVal sName As String, _
                        ByVal sOutputType As String, _
                        Optional ByRef bCanReplace As Boolean = True _
                        ) As Boolean
        ' Opens the geodatabase at sPath. A raster dataset with the name returns True with
        ' bCanReplace True. Any other listed dataset kind with that name returns True with
        ' bCanReplace False. A free name returns False.
        Try
            Dim pTmpWS As IWorkspace2
            Dim pTmpWSFact As IWorkspaceFactory

            Dim sExt As String = String.Empty
            Dim sNameOnly As String = String.Empty
            Dim sType As String = String.Empty

            pTmpWSFact = Nothing

            Dim pType As Type
            Dim pObject As Object

            ' Any other sOutputType leaves the factory Nothing, so OpenFromFile throws and the
            ' Catch returns True.
            Select Case sOutputType
                Case "PGDB_GRID"
                    pObject = CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory")

                    pTmpWSFact = pObject

                Case "FGDB_GRID"
                    pObject = CreateObject("esriDataSourcesGDB.FileGDBWorkspaceFactory")

                    pTmpWSFact = pObject
            End Select


            pTmpWS = pTmpWSFact.OpenFromFile(sPath, 0)

            If pTmpWS.NameExists(esriDatasetType.esriDTRasterDataset, sName) = True Then         '12 = raster
                bCanReplace = True
                Return True
            End If

            ' The flag is reset to True before the checks, and any match below clears it, so the
            ' result depends on whether at least one other dataset kind uses the name.
            bCanReplace = True

            '**********************************
            '*** These scenarios must not run
            '**********************************

            '*** if there is a feature class or table or other dataset, then bcanreplace = false

            '5 - feature class
            If pTmpWS.NameExists(esriDatasetType.esriDTFeatureClass, sName) = True Then
                bCanReplace = False
            End If

            '10 - table
            If pTmpWS.NameExists(esriDatasetType.esriDTTable, sName) = True Then
                bCanReplace = False
            End If

            '17 - toolbox
            If pTmpWS.NameExists(esriDatasetType.esriDTToolbox, sName) = True Then
                bCanReplace = False
            End If

            '4 - feature dataset
            If pTmpWS.NameExists(esriDatasetType.esriDTFeatureDataset, sName) = True Then
                bCanReplace = False
            End If

            '7 - geometric network
            If pTmpWS.NameExists(esriDatasetType.esriDTGeometricNetwork, sName) = True Then
                bCanReplace = False
            End If

            '19 - network dataset
            If pTmpWS.NameExists(esriDatasetType.esriDTNetworkDataset, sName) = True Then
                bCanReplace = False
            End If

            '16 - raster catalog
            If pTmpWS.NameExists(esriDatasetType.esriDTRasterCatalog, sName) = True Then
                bCanReplace = False
            End If

            '20 - terrain
            If pTmpWS.NameExists(esriDatasetType.esriDTTerrain, sName) = True Then
                bCanReplace = False
            End If

            '8 - topology
            If pTmpWS.NameExists(esriDatasetType.esriDTTopology, sName) = True Then
                bCanReplace = False
            End If

            ' True here means the name is blocked by a non-raster dataset, not that a raster
            ' exists.
            If bCanReplace = False Then
                Return True
            Else
                Return False
            End If

        Catch
            ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETG_DoesFGDBRasterExist", False)
            Return True
        End Try
    End Function

    Function ETG_DeleteTempRaster(ByVal pRDS As IRasterDataset) As Boolean

        ' Returns False when pRDS is Nothing, when the dataset reports it cannot be deleted, or
        ' when Delete throws; True only after Delete completes.
        Try
            If pRDS Is Nothing Then
                Return False
            End If

            Dim pTmpRDS As IDataset
            pTmpRDS = pRDS

            If pTmpRDS.CanDelete = True Then
                pTmpRDS.Delete()

                Return True
            Else
                Return False
            End If

        Catch
            ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETG_DeleteTempRaster", False)
            Return False
        End Try

    End Function



    Public Function ETG_IsRasterInTheMap(ByVal pPath As String) As Boolean

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap

        Dim pDS As IDataset
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer

        Dim bIsIn As Boolean
        Dim i As Integer
        Dim sLayerPath As String

        Dim pWorkspace As IWorkspace

        ' Walks the layers returned by the focus map's Layer(i) and looks only at raster layers.
        ' Each layer's path is built from its workspace and compared with pPath without regard to
        ' case.
        Try

            pApp = ElevationTools.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap

            If pMap.LayerCount = 0 Then
                ETG_IsRasterInTheMap = False
                Exit Function
            Else
                bIsIn = False
                For i = 0 To pMap.LayerCount - 1

                    pLayer = pMap.Layer(i)

                    If TypeOf pLayer Is IRasterLayer Then
                        pDS = pLayer

                        pWorkspace = pDS.Workspace

                        Select Case pWorkspace.Type
                            Case esriWorkspaceType.esriFileSystemWorkspace
                                ' For file-system workspaces PathName and BrowseName are joined
                                ' directly, with no backslash added, unlike the local-database
                                ' case below.
                                sLayerPath = pWorkspace.PathName & pDS.BrowseName

                            Case Else
                                If pWorkspace.Type = esriWorkspaceType.esriLocalDatabaseWorkspace Then
                                    sLayerPath = pWorkspace.PathName & "\" & pDS.BrowseName
                                Else
                                    ' Layers from other workspace types get an empty path and so
                                    ' never match a non-empty pPath.
                                    sLayerPath = String.Empty
                                End If
                        End Select

                        If UCase(pPath) = UCase(sLayerPath) Then
                            ETG_IsRasterInTheMap = True
                            Exit Function
                        End If
                    End If

                Next i

                ' bIsIn is never set to True; a True result only comes from the early exit when a
                ' match is found.
                ETG_IsRasterInTheMap = bIsIn

            End If

            Return bIsIn

        Catch
            ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETG_IsRasterInTheMap", False)
            Return False
        Finally
            ' Runs on every exit, including the early Exit Function paths.
            ET_ReleaseObject(pMxDoc)
            pDS = Nothing
            pWorkspace = Nothing
            pMap = Nothing
            pLayer = Nothing

        End Try

    End Function
    Function ETG_ChangeRasterFormat(ByVal sFullName As String, ByVal sFormat As String) As String
        ' Rewrites the name part of a full path to match a format: "C:\data\out.tif" with "IMAGINE
        ' Image" gives "C:\data\out.img", and with "GRID" gives "C:\data\out". Empty input,
        ' unknown formats and exceptions return the input unchanged. A name with more than one dot
        ' returns message text instead of a path.
        Try
            Dim sName As String, sExt As String

            '*** from right to left until finds the last dot
            '*** Be aware of two possible errors
            '*** No dot - the last path folder has no extension
            '*** No path - only the name

            Dim nTmp As Integer
            Dim sLeft As String
            Dim sTmpFName As String
            Dim sReversed As String

            If Len(sFullName) < 1 Then
                Return sFullName
            End If

            '*** Store the original value
            sReversed = StrReverse(sFullName)
            ' When there is no backslash, InStr gives 0 and the later Right call receives -1,
            ' which throws, so a bare name comes back unchanged from the Catch.
            nTmp = InStr(sReversed, "\")
            nTmp = Microsoft.VisualBasic.Len(sFullName) - nTmp
            sLeft = Microsoft.VisualBasic.Left(sFullName, nTmp)


            '*** Store the raster's name
            nTmp = InStr(sReversed, "\") - 1
            sTmpFName = Microsoft.VisualBasic.Right(sFullName, nTmp)
            Dim pArray As String()
            pArray = Split(sTmpFName, ".")
            ' Splitting "out.tif" on dots gives a name and an extension; a third part means the
            ' name is rejected.
            If UBound(pArray) > 1 Then
                Return "The path contains too many folders inside " & sTmpFName
            End If
            If UBound(pArray) = 0 Then
                sName = sTmpFName
                sExt = ""
            Else
                sName = pArray(0)
                sExt = pArray(1)
            End If

            Dim sFinalName As String

            Select Case sFormat
                Case "IMAGINE Image"
                    sExt = ".img"
                    sFinalName = sName & sExt

                Case "GRID"
                    sFinalName = sName

                Case "TIFF"
                    sExt = ".tif"
                    sFinalName = sName & sExt

                Case Else
                    Return sFullName

            End Select

            Dim sOutFile As String

            sOutFile = sLeft & "\" & sFinalName
            Return sOutFile

        Catch
            Return sFullName
        End Try

    End Function
    '*** ETG_ET_AddRasterLayerToMap
    Function ET_AddRasterLayerToMap(ByVal sName As String, ByVal pRDS As IRasterDataset2, ByVal pMap As IMap) As IRasterLayer
        Dim pRaster As IRaster
        Dim pRL As IRasterLayer
        Dim pAV As IActiveView

        ' Builds a raster layer from pRDS, names it sName, adds it to pMap and refreshes the map
        ' through its IActiveView interface. The layer is stored as the return value before
        ' Finally clears the local reference, so the caller still receives it.
        Try

            pAV = pMap

            pRL = New RasterLayer
            pRL.CreateFromDataset(pRDS)
            pRL.Name = sName
            pMap.AddLayer(pRL)
            pAV.Refresh()
            ET_AddRasterLayerToMap = pRL

        Catch
            ' Failures are only logged, and the caller gets Nothing.
            ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETG_ET_AddRasterLayerToMap", False)
        Finally
            pRaster = Nothing
            pAV = Nothing
            pRL = Nothing

        End Try


    End Function
End Module
End Namespace
