' Part of the ArcObjects stand-in: ESRI.ArcGIS.esriSystem (arrays, UIDs, property sets, progress, licensing).
Namespace ESRI.ArcGIS.esriSystem
    Public Interface IArray
        ReadOnly Property Count As Integer
        ReadOnly Property Element(index As Integer) As Object
        Sub Add(unk As Object)
    End Interface
    Public Interface IClone
        Function Clone() As IClone
    End Interface
    Public Interface IName : End Interface
    Public Interface IUID
        Property Value As Object
        Sub Generate()
    End Interface
    Public Interface IPropertySet
        Sub SetProperty(Name As String, Value As Object)
        Function GetProperty(Name As String) As Object
    End Interface
    Public Interface ITrackCancel
        Property CheckTime As Integer
        Function [Continue]() As Boolean
    End Interface
    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Position As Integer
        Property Message As String
        Sub [Step]()
        Sub Show()
        Sub Hide()
    End Interface
    Public Interface IStatusBar
        ReadOnly Property ProgressBar As IStepProgressor
    End Interface
    Public Interface IAoInitialize
        Function InitializedProduct() As esriLicenseProductCode
    End Interface
    Public Interface ILicenseInformation : End Interface

    Public Class ArrayClass : Implements IArray, Array
        Private ReadOnly m_items As New List(Of Object)
        Public ReadOnly Property Count As Integer Implements IArray.Count
            Get
                Return m_items.Count
            End Get
        End Property
        Public ReadOnly Property Element(index As Integer) As Object Implements IArray.Element
            Get
                Return m_items(index)
            End Get
        End Property
        Public Sub Add(unk As Object) Implements IArray.Add
            m_items.Add(unk)
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(ArrayClass))> Public Interface Array : Inherits IArray : End Interface

    Public Class UIDClass : Implements IUID, UID
        Public Property Value As Object Implements IUID.Value
        Public Sub Generate() Implements IUID.Generate
            Value = Guid.NewGuid().ToString("B").ToUpperInvariant()
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(UIDClass))> Public Interface UID : Inherits IUID : End Interface

    Public Class PropertySetClass : Implements IPropertySet, PropertySet
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Sub SetProperty(Name As String, Value As Object) Implements IPropertySet.SetProperty
            m_values(Name) = Value
        End Sub
        Public Function GetProperty(Name As String) As Object Implements IPropertySet.GetProperty
            Dim v As Object = Nothing
            m_values.TryGetValue(Name, v)
            Return v
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(PropertySetClass))> Public Interface PropertySet : Inherits IPropertySet : End Interface

    ' A progressor that keeps its settings; the stand-in host has no status bar to draw on.
    Public Class StepProgressorClass : Implements IStepProgressor
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer = 100 Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer = 1 Implements IStepProgressor.StepValue
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property Message As String Implements IStepProgressor.Message
        Public Property Visible As Boolean
        Public Sub [Step]() Implements IStepProgressor.Step
            Position = Math.Min(MaxRange, Position + StepValue)
        End Sub
        Public Sub Show() Implements IStepProgressor.Show
            Visible = True
        End Sub
        Public Sub Hide() Implements IStepProgressor.Hide
            Visible = False
        End Sub
    End Class
    Public Class StatusBarClass : Implements IStatusBar
        Public ReadOnly Property ProgressBar As IStepProgressor = New StepProgressorClass Implements IStatusBar.ProgressBar
    End Class

    ' ArcGIS licensing is not available here: no product is ever initialized.
    Public Class AoInitializeClass : Implements IAoInitialize, ILicenseInformation, AoInitialize
        Public Function InitializedProduct() As esriLicenseProductCode Implements IAoInitialize.InitializedProduct
            Return 0
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(AoInitializeClass))> Public Interface AoInitialize : Inherits IAoInitialize, ILicenseInformation : End Interface

    Public Structure WKSPoint
        Public X As Double, Y As Double
    End Structure
    Public Structure WKSPointZ
        Public X As Double, Y As Double, Z As Double
    End Structure

    Public Enum esriLicenseProductCode
        esriLicenseProductCodeEngine = 10
        esriLicenseProductCodeEngineGeoDB = 20
        esriLicenseProductCodeArcServer = 30
        esriLicenseProductCodeArcView = 40
        esriLicenseProductCodeArcEditor = 50
        esriLicenseProductCodeArcInfo = 60
    End Enum
End Namespace
