' Holds one module-level switch, CreateStatistics, which starts as False; because it is Private,
' only code inside this module can read or change it.
Option Explicit On
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataManagementTools

Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Namespace RasterTools
Partial Module ConversionFlags

    Private CreateStatistics As Boolean = False


End Module
End Namespace
