' An ArcMap button that opens the graphics dialog through
' MapDrawingHelpers.ETS_PopulateGraphicsDialog. OnCreate runs the same index check and application
' hook as the profile tool and sets m_enabled. Enabled always returns True, whatever OnCreate set,
' so OnClick is reachable whenever ArcMap shows the button.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI

Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
<ComClass(ETS_SelectGraphics.ClassId, ETS_SelectGraphics.InterfaceId, ETS_SelectGraphics.EventsId)> _
<ProgId("FenlaNia.ETS_SelectGraphics")> _
Public NotInheritable Class ETS_SelectGraphics
   Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
   Public Const ClassId As String = "6427C3C2-E7A6-4e03-A57B-B2B029A76EBD"
   Public Const InterfaceId As String = "D4689074-0FD6-4125-96AE-919611C59392"
   Public Const EventsId As String = "4E0D1047-D851-4ae6-B037-B68A6DA13A79"
#End Region

#Region "COM Registration Function(s)"
   <ComRegisterFunction()> _
   <ComVisible(False)> _
   Shared Sub RegisterFunction(ByVal registerType As Type)
      'Required for ArcGIS Component Category Registrar support
      ArcGISCategoryRegistration(registerType)
   End Sub

   <ComUnregisterFunction()> _
   <ComVisible(False)> _
   Shared Sub UnregisterFunction(ByVal registerType As Type)
      'Required for ArcGIS Component Category Registrar support
      ArcGISCategoryUnregistration(registerType)
   End Sub

   Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
      ' Registers the command under the MxCommands category with the same key format as the
      ' profile tool.
      Dim regKey As String = String.Format(ETS_Constants.sRegKeyFormat, registerType.GUID)
      MxCommands.Register(regKey)
   End Sub

   Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
      Dim regKey As String = String.Format(ETS_Constants.sRegKeyFormat, registerType.GUID)
      MxCommands.Unregister(regKey)
   End Sub
#End Region

#Region "Private Members"

   Private bEnabled As Boolean

#End Region

#Region "Public Sub New()"
   Public Sub New()
      MyBase.New()

      m_category = ETS_Constants.c_sPCatSurface    'localizable text
      m_caption = ETS_Constants.sGRAPHICTitle        'localizable text
      m_message = ETS_Constants.sGRAPHICTitle        'localizable text
      m_toolTip = ETS_Constants.sGRAPHICTitle        'localizable text
      m_name = ETS_Constants.CMD_NAME_GRAPHICS          'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
      m_helpID = 1055
      m_helpFile = ETS_Constants.ETS_HELP_FILE

      m_bitmap = ImageResources.imgGraphics

   End Sub

#End Region

#Region "Overridden Class Methods"
   ''' <summary>
   ''' Occurs when this command is created
   ''' </summary>
   ''' <param name="hook">Instance of the application</param>
   Public Overrides Sub OnCreate(ByVal hook As Object)
      Try

         ' Same index-sum check as ETS_ProfileGraphic.OnCreate: a total other than 28 sets
         ' m_enabled False and skips storing the hook.
         LookupTables.LoadIndexes()
         If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then

            m_enabled = False
            Exit Sub

         End If

         If Not hook Is Nothing Then
            If TypeOf hook Is IMxApplication Then

               ' Save the application object
               ElevationTools.MxApplication = hook
               ' Stores the hook in the same shared ElevationTools.MxApplication that the profile
               ' tool reads, so creating either command supplies the application to both.
               m_enabled = True

            Else
               m_enabled = False
               Exit Sub

            End If
         End If

      Catch ex As System.Exception

         LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_SelectGraphics.OnCreate", False)

      End Try

   End Sub


   Public Overrides ReadOnly Property Enabled() As Boolean
      Get
         ' This override does not consult m_enabled, so the result of OnCreate has no effect on
         ' whether the button is clickable.
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Occurs when this command is clicked
   ''' </summary>
   Public Overrides Sub OnClick()

      Try
         ' All work is delegated; an exception there is logged and not shown to the user.
         MapDrawingHelpers.ETS_PopulateGraphicsDialog()

      Catch ex As System.Exception

         LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_SelectGraphics.OnClick", False)

      End Try

   End Sub
#End Region

End Class
End Namespace
