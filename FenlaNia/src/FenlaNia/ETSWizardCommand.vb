Imports ESRI.ArcGIS.ArcMapUI
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' A command of the hydrology toolbar that opens one wizard: ETSFillSinks, ETSFlowDir and ETSFlowAccu name theirs.
''' </summary>
Public MustInherit Class ETSWizardCommand
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

	Protected MustOverride Function CreateWizard() As Form

	Public Overrides Sub OnCreate(ByVal hook As Object)
		' The gate of the other ET commands: if the weighted sum is not 28, the command is disabled.
		Call LookupTables.CheckSigs()
		If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
			m_enabled = False
			Exit Sub
		End If

		If Not hook Is Nothing Then
			ElevationTools.MxApplication = CType(hook, IMxApplication)
			'Disable if it is not ArcMap
			m_enabled = TypeOf hook Is IMxApplication
		End If
	End Sub

	Public Overrides Sub OnClick()
		' A fresh wizard on each click; it runs the step itself.
		Dim pWizard As Form = CreateWizard()
		Dim dr As DialogResult = pWizard.ShowDialog()
		pWizard.Dispose()
	End Sub
End Class
End Namespace
