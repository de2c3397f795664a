Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNiaTests
''' <summary>
''' The work behind the licence gate of the commands (AddIn.vb, ETS*.vb) and what the toolbars and the menu list. A
''' dialog a command opens modally is opened here modelessly and closed by the test. Not tested: ETSPurchase,
''' ETSRegister, ETSRequest and ETSAbout (their work is the licence itself) and ETSHelp (HTML Help of Windows). The
''' wizard commands are tested in FormTests.
''' </summary>
<TestFixture>
Public Class CommandTests : Inherits MapFixture

    ' The product's class with this ProgID, as the host finds it (its ProgId attribute, else its full name).
    Private Shared Function ClassOf(ByVal sProgId As String) As Type
        Return GetType(FenlaNia.IXLABEXFactory).Assembly.GetTypes().FirstOrDefault(
            Function(t) String.Equals(If(t.GetCustomAttribute(Of ProgIdAttribute)()?.Value, t.FullName), sProgId, StringComparison.OrdinalIgnoreCase))
    End Function

    <Test>
    Public Sub BarItemsOfTheProductAreCommands()
        ' FenlaNiaToolbar3, ETSHydrologyToolbar, ETSHelpMenu: each item in the product's "FenlaNia." ProgIDs is a command
        ' class the host can create (items of other products, and the menu's three items that no class carries, aside).
        Dim n As Integer = 0
        For Each bar As BaseCommandBar In {New FenlaNia.FenlaNiaToolbar3(), New FenlaNia.ETSHydrologyToolbar(), New FenlaNia.ETSHelpMenu()}
            For Each item In bar.Items.Where(Function(i) i.Key.StartsWith("FenlaNia."))
                Dim t As Type = ClassOf(item.Key)
                Assert.IsNotNull(t, item.Key)
                Assert.IsInstanceOf(Of BaseCommand)(Activator.CreateInstance(t), item.Key)
                n += 1
            Next
        Next
        Assert.AreEqual(1 + 3 + 5, n)
        Assert.AreEqual({"FenlaNia.ETSFillSinks", "FenlaNia.ETSFlowDir", "FenlaNia.ETSFlowAccu"}, New FenlaNia.ETSHydrologyToolbar().Items.Select(Function(i) i.Key).ToArray())
    End Sub

    <Test>
    Public Sub CommandReadsTheMapSpatialSystem()
        ' ETSCommand.OnCreate: a map without a spatial system sends the command to the (refused) registration, a map with
        ' one enables it; the map's system comes from its first layer.
        Assert.AreEqual(String.Empty, TempPathTools.GetMapSpatialSystem(), "an empty map")
        AddRaster("dem", 2, 2, Function(c, r) 1)
        Assert.AreEqual("WGS 84 / UTM zone 33N", TempPathTools.GetMapSpatialSystem())
    End Sub

    <Test>
    Public Sub LogViewerShowsAndClearsTheLog()
        ' ETSLog.OnClick: the log viewer shows the entries of the log file, and its Clear button empties it.
        Dim sEntry As String = "t4 entry " & Guid.NewGuid().ToString("N")
        LogFile.ET_ClearLog()
        LogFile.ET_WriteLogEntry(sEntry, "CommandTests", False)
        Dim f As New LogViewerForm
        Try
            f.Show()
            StringAssert.Contains(sEntry & ">>>CommandTests", f.LogTextBox.Text)
            f.ClearButton.PerformClick()
            StringAssert.DoesNotContain(sEntry, f.LogTextBox.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Test>
    Public Sub SettingsDialogCancelRestoresTheSetting()
        ' ETSSettings.OnClick: the settings dialog's boxes change the settings at once; Cancel brings back the saved ones.
        Dim s = AppSettingsModule.Settings
        s.Reload()
        Dim bSaved As Boolean = s.closeMainDialog
        Dim f As New ResultForm
        Try
            f.Show()
            f.CloseMainCheckBox.Checked = Not bSaved
            Assert.AreEqual(Not bSaved, s.closeMainDialog, "bound to the setting")
            f.CancelButton.PerformClick()
            Assert.AreEqual(bSaved, s.closeMainDialog)
            Assert.AreEqual(DialogResult.Cancel, f.DialogResult)
        Finally
            f.Dispose()
            s.Reload()
        End Try
    End Sub

    <Test>
    Public Sub GraphicsDialogSelectsTheGraphicsOfAName()
        ' ETS_SelectGraphics.OnClick (its Enabled is always True, so ArcMap clicks it past the refused OnCreate): the dialog
        ' lists the names of the map's graphics; Select selects those of the chosen name.
        AddRaster("dem", 6, 6, Function(c, r) 0)
        For Each y As Double In {1995, 1985}
            Dim pLine As IPolyline = New PolylineClass
            pLine.FromPoint = New PointClass With {.X = 1005, .Y = y} : pLine.ToPoint = New PointClass With {.X = 1055, .Y = y}
            MapDrawingHelpers.ETS_DrawPolyline(pLine, True, "road")
        Next
        MapDrawingHelpers.ETS_DrawVisibilitySymbol(New PointClass With {.X = 1025, .Y = 1965}, "mark")
        MapDrawingHelpers.ETS_PopulateGraphicsDialog()
        Dim f As SelectionForm = Application.OpenForms.OfType(Of SelectionForm)().Single()
        Try
            Assert.AreEqual({"road", "mark"}, f.NamesComboBox.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray())
            f.NamesComboBox.SelectedIndex = 0
            f.SelectButton.PerformClick()
            Dim pSel As IGraphicsContainerSelect = CType(pMap, IGraphicsContainerSelect)
            Assert.AreEqual(2, pSel.ElementSelectionCount)
            Assert.IsTrue(Enumerable.Range(0, 2).All(Function(i) NameOf_(pSel.SelectedElement(i)) = "road"))
            Assert.AreEqual("2", f.SelectedLabel.Text)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
End Namespace
