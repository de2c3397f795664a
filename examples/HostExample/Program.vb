' Plays ArcMap for the FenlaNia extension on the ArcObjects stand-in: makes the application and its map, registers the
' product's classes, builds its toolbars and menu, clicks a command, drags a map tool or runs a geoprocessing tool.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.SystemUI

Module Program
    ReadOnly Product As Assembly = GetType(FenlaNia.IXLABEXFactory).Assembly
    ReadOnly App As New MxApplicationClass
    ReadOnly Created As New Dictionary(Of String, BaseCommand)(StringComparer.OrdinalIgnoreCase)
    Const Pixels As Integer = 10000
    Dim Doing As String = "start", Deadline As Threading.Timer

    Function Main(args() As String) As Integer
        Dim layers As New List(Of String), mouse As New List(Of String()), gp As String() = Nothing
        Dim list = False, click As String = Nothing, tool As String = Nothing, i = 0
        Do While i < args.Length
            Dim a = args(i), v = If(i + 1 < args.Length, args(i + 1), "")
            Select Case a
                Case "--layer" : layers.Add(v) : i += 1
                Case "--list" : list = True
                Case "--click" : click = v : i += 1
                Case "--tool" : tool = v : i += 1
                Case "--down", "--move", "--up" : mouse.Add({a, v}) : i += 1
                Case "--gp" : gp = args.Skip(i + 1).ToArray() : Exit Do
                Case Else
                    Console.WriteLine("HostExample [--layer path]... [--list] [--click ProgId] [--tool ProgId --down x,y --move x,y --up x,y] [--gp ToolName param...]")
                    Return 2
            End Select
            i += 1
        Loop
        Watch()
        Register()
        ' At start ArcMap builds its command bars, creating each item they list; then the document's layers load.
        For Each t In Product.GetTypes().Where(Function(x) GetType(BaseCommandBar).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
            LoadBar(t)
        Next
        OpenMap(layers)
        If list Then ListAll()
        If click IsNot Nothing Then ClickCommand(click)
        If tool IsNot Nothing Then DragTool(tool, mouse)
        If gp IsNot Nothing AndAlso gp.Length > 0 Then RunTool(gp)
        Return 0
    End Function

    ' The user's part: a dialog that opens is reported and closed; a call that does not come back ends the run.
    Sub Watch()
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                   Dim m = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                   Console.WriteLine("    [" & Doing & "] dialog " & f.GetType().Name & " '" & f.Text & "'" & If(m Is Nothing, "", ": " & CStr(m.GetValue(f))) & " -> closed")
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Deadline = New Threading.Timer(Sub(s)
                                           Console.WriteLine("    [" & Doing & "] no return after 180 s; the run ends")
                                           Environment.Exit(3)
                                       End Sub, Nothing, 180000, Threading.Timeout.Infinite)
    End Sub

    ' Runs one call of the host into the product; an exception is reported, not thrown on.
    Function Try_(what As String, body As Action) As Boolean
        Doing = what
        Try
            body()
            Return True
        Catch ex As Exception
            Dim e = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Console.WriteLine("    [" & what & "] " & e.GetType().Name & ": " & e.Message & " (" & Split(If(e.StackTrace, ""), vbLf).FirstOrDefault()?.Trim() & ")")
            Return False
        End Try
    End Function

    ' Add Data: a layer for each raster or shapefile; the view shows their extent on a square screen of Pixels.
    Sub OpenMap(paths As List(Of String))
        Dim doc = CType(App.Document, IMxDocument), gpu As IGPUtilities = New GPUtilitiesClass, ext As IEnvelope = New EnvelopeClass
        For Each p In paths
            Try_("add layer " & p, Sub()
                                       Dim v As IGPValue = New GPStringClass
                                       v.SetAsText(IO.Path.GetFullPath(p))
                                       Dim l = gpu.DecodeLayer(v)
                                       doc.FocusMap.AddLayer(l)
                                       ext.Union(CType(l, IGeoDataset).Extent)
                                       Console.WriteLine("layer " & l.Name & " (" & l.GetType().Name & ")")
                                   End Sub)
        Next
        If ext.IsEmpty Then ext.PutCoords(0, 0, Pixels, Pixels)
        doc.ActiveView.Extent = ext
        Dim dt = CType(doc.ActiveView.ScreenDisplay.DisplayTransformation, DisplayTransformationClass)
        dt.DeviceWidth = Pixels : dt.DeviceHeight = Pixels
    End Sub

    ' What registering the assembly does: each class's ComRegisterFunction enters it in its component category.
    Sub Register()
        For Each t In Product.GetTypes()
            For Each m In t.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Where(Function(x) x.IsDefined(GetType(ComRegisterFunctionAttribute), False))
                Dim arg As Object = If(m.GetParameters()(0).ParameterType Is GetType(String), "HKEY_CLASSES_ROOT\CLSID\" & t.GUID.ToString("B"), CObj(t))
                Try_("register " & t.FullName, Sub() m.Invoke(Nothing, {arg}))
            Next
        Next
    End Sub

    ' The class a category key names by its CLSID.
    Function Registered(key As String) As Type
        Return Product.GetTypes().FirstOrDefault(Function(t) key.IndexOf(t.GUID.ToString(), StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    ' COM's ProgID of a class: its ProgId attribute, else its full name.
    Function ClassOf(progId As String) As Type
        Return Product.GetTypes().FirstOrDefault(Function(t) String.Equals(If(t.GetCustomAttribute(Of ProgIdAttribute)()?.Value, t.FullName), progId, StringComparison.OrdinalIgnoreCase))
    End Function

    ' Creates a command or tool once, as ArcMap does, and hands it the application in OnCreate.
    Function Create(progId As String) As BaseCommand
        Dim c As BaseCommand = Nothing
        If Created.TryGetValue(progId, c) Then Return c
        Dim t = ClassOf(progId)
        If t Is Nothing OrElse Not GetType(BaseCommand).IsAssignableFrom(t) Then Return Nothing
        If Not Try_(progId & ".New", Sub() c = CType(Activator.CreateInstance(t), BaseCommand)) Then Return Nothing
        Try_(progId & ".OnCreate", Sub() c.OnCreate(App))
        If TypeOf c Is IToolControl Then Try_(progId & ".hWnd", Sub() Console.WriteLine("    " & progId & " control window " & CType(c, IToolControl).hWnd))
        Created(progId) = c
        Return c
    End Function

    Function IsEnabled(c As BaseCommand) As Boolean
        Dim e = False
        Try_(c.GetType().Name & ".Enabled", Sub() e = c.Enabled)
        Return e
    End Function

    Function State(c As BaseCommand) As String
        Return c.GetType().Name & " '" & c.Caption & "' " & If(IsEnabled(c), "enabled", "disabled") & If(TypeOf c Is BaseTool, " (map tool)", "")
    End Function

    Sub LoadBar(t As Type)
        Dim bar As BaseCommandBar = Nothing
        If Not Try_(t.FullName & ".New", Sub() bar = CType(Activator.CreateInstance(t), BaseCommandBar)) Then Return
        Dim reg = MxCommandBars.Registered.Any(Function(k) Registered(k) Is t)
        Console.WriteLine(If(TypeOf bar Is BaseMenu, "menu ", "toolbar ") & bar.Name & " '" & bar.Caption & "' " & t.FullName & If(reg, "", " (not registered: ArcMap would not show it)"))
        For Each it In bar.Items
            Dim c = Create(it.Key)
            Console.WriteLine("  " & If(it.Value, "| ", "") & it.Key & ": " & If(c Is Nothing, "skipped, no class of the product carries this ProgId", State(c)))
        Next
    End Sub

    Function Factory() As IGPFunctionFactory
        Dim t = GPFunctionFactories.Registered.Select(AddressOf Registered).FirstOrDefault(Function(x) x IsNot Nothing)
        Return If(t Is Nothing, Nothing, CType(Activator.CreateInstance(t), IGPFunctionFactory))
    End Function

    ' The categories, the commands no bar holds, and each tool of the factory with the class it creates.
    Sub ListAll()
        For Each cat In {("MxCommands", MxCommands.Registered), ("MxCommandBars", MxCommandBars.Registered), ("GPFunctionFactories", GPFunctionFactories.Registered)}
            Console.WriteLine(cat.Item1 & ": " & String.Join(", ", cat.Item2.Select(Function(k) If(Registered(k)?.FullName, "'" & k & "' (no class)"))))
        Next
        For Each t In Product.GetTypes().Where(Function(x) GetType(BaseCommand).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
            Dim progId = If(t.GetCustomAttribute(Of ProgIdAttribute)()?.Value, t.FullName)
            If Not Created.ContainsKey(progId) Then Console.WriteLine("command " & progId & " (on no bar): " & If(Create(progId) Is Nothing, "not created", State(Created(progId))))
        Next
        Dim f = Factory()
        If f Is Nothing Then Console.WriteLine("no geoprocessing factory registered") : Return
        Dim made As New HashSet(Of Type), ok As New List(Of String), names = f.GetFunctionNames(), licensed = 0
        names.Reset()
        Dim n = names.Next()
        Do While n IsNot Nothing
            Dim fn As IGPFunction = Nothing, nm = n.Name
            Try_("GetFunction " & nm, Sub() fn = f.GetFunction(nm))
            If fn Is Nothing Then
                Console.WriteLine("gp tool " & nm & ": listed, but GetFunction creates nothing")
            Else
                made.Add(fn.GetType())
                Dim full = TryCast(fn.FullName, IGPName)?.Name
                If full <> nm Then
                    Console.WriteLine("gp tool " & nm & ": " & fn.GetType().Name & " names itself '" & full & "'")
                ElseIf f.GetFunctionName(nm)?.Name <> nm Then
                    Console.WriteLine("gp tool " & nm & ": GetFunctionName does not give it")
                Else
                    ok.Add(nm & "=" & fn.GetType().Name)
                    Try_(nm & ".IsLicensed", Sub() If fn.IsLicensed() Then licensed += 1)
                End If
            End If
            n = names.Next()
        Loop
        Console.WriteLine("gp tools (" & ok.Count & " join, " & licensed & " licensed): " & String.Join(", ", ok))
        For Each t In Product.GetTypes().Where(Function(x) GetType(IGPFunction).IsAssignableFrom(x) AndAlso Not x.IsAbstract AndAlso Not made.Contains(x))
            Console.WriteLine("gp tool class " & t.FullName & ": the factory never lists it")
        Next
    End Sub

    Sub ClickCommand(progId As String)
        Dim c = Create(progId)
        If c Is Nothing Then Console.WriteLine("click " & progId & ": no class of the product carries this ProgId") : Return
        If Not IsEnabled(c) Then Console.WriteLine("click " & progId & ": disabled, ArcMap does not call OnClick") : Return
        If Try_(progId & ".OnClick", AddressOf c.OnClick) Then Console.WriteLine("click " & progId & ": OnClick returned")
        ShowMap()
    End Sub

    ' Selecting a tool calls its OnClick; then the mouse events at the screen point of each map coordinate go to the map
    ' window's mouse queue and from there to the tool, but for those a tracking call of the tool took on its own.
    Sub DragTool(progId As String, mouse As List(Of String()))
        Dim c = TryCast(Create(progId), BaseTool)
        If c Is Nothing Then Console.WriteLine("tool " & progId & ": no map tool of the product carries this ProgId") : Return
        If Not IsEnabled(c) Then Console.WriteLine("tool " & progId & ": disabled, ArcMap does not select it") : Return
        Try_(progId & ".OnClick", AddressOf c.OnClick)
        Dim b = CType(App.Document, IMxDocument).ActiveView.Extent
        Dim sd = CType(CType(App.Document, IMxDocument).ActiveView.ScreenDisplay, ScreenDisplayClass)
        For Each m In mouse
            Dim xy = m(1).Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
            Dim action = If(m(0) = "--down", MouseAction.Press, If(m(0) = "--move", MouseAction.Move, MouseAction.Release))
            sd.Mouse.Enqueue(New MouseEvent(action, CInt((xy(0) - b.XMin) / b.Width * Pixels), CInt((b.YMax - xy(1)) / b.Height * Pixels)))
        Next
        Do While sd.Mouse.Count > 0
            Dim e = sd.Mouse.Dequeue()
            sd.MouseAt = e
            Select Case e.Action
                Case MouseAction.Press : Try_(progId & ".OnMouseDown", Sub() c.OnMouseDown(1, 0, e.X, e.Y))
                Case MouseAction.Move : Try_(progId & ".OnMouseMove", Sub() c.OnMouseMove(1, 0, e.X, e.Y))
                Case MouseAction.Release : Try_(progId & ".OnMouseUp", Sub() c.OnMouseUp(1, 0, e.X, e.Y))
            End Select
            Dim p = sd.DisplayTransformation.ToMapPoint(e.X, e.Y)
            Console.WriteLine("tool " & progId & " " & e.Action.ToString().ToLowerInvariant() & " at " & p.X.ToString(CultureInfo.InvariantCulture) & "," & p.Y.ToString(CultureInfo.InvariantCulture) & " (screen " & e.X & "," & e.Y & ")" &
                              If(sd.MouseAt IsNot e, "; the tool tracked the mouse to " & sd.MouseAt.X & "," & sd.MouseAt.Y, ""))
        Loop
        ShowMap()
    End Sub

    Sub ShowMap()
        Dim map = CType(App.Document, IMxDocument).FocusMap, g = CType(map, IGraphicsContainer), n = 0
        g.Reset()
        Do While g.Next() IsNot Nothing
            n += 1
        Loop
        Console.WriteLine("map: " & map.LayerCount & " layers (" & String.Join(", ", Enumerable.Range(0, map.LayerCount).Select(Function(i) map.Layer(i).Name)) & "), " & n & " graphics; windows open: " &
                          String.Join(", ", Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).Select(Function(f) f.GetType().Name)))
    End Sub

    ' ArcToolbox: the tool by its name, its parameters filled from text, Validate, then Execute if licensed and valid.
    Sub RunTool(a() As String)
        Dim f = Factory(), fn As IGPFunction = Nothing, pars As IArray = Nothing
        If f Is Nothing Then Console.WriteLine("no geoprocessing factory registered") : Return
        Try_("GetFunction " & a(0), Sub() fn = f.GetFunction(a(0)))
        If fn Is Nothing Then Console.WriteLine("gp " & a(0) & ": the factory creates nothing under this name") : Return
        Try_(a(0) & ".ParameterInfo", Sub() pars = fn.ParameterInfo)
        If pars Is Nothing Then Console.WriteLine("gp " & a(0) & ": no parameters") : Return
        Dim gpu As IGPUtilities = New GPUtilitiesClass
        For i = 0 To pars.Count - 1
            Dim p = CType(pars.Element(i), IGPParameter), v = gpu.UnpackGPValue(p), text = If(i + 1 < a.Length, a(i + 1), "")
            If v IsNot Nothing AndAlso text <> "" Then
                v.SetAsText(text)
                If TypeOf p Is GPParameterClass Then CType(p, GPParameterClass).Altered = True
            End If
            Console.WriteLine("  param " & i & " " & If(p.DataType?.Name, "?") & " " & If(p.Direction = esriGPParameterDirection.esriGPParameterDirectionInput, "in", "out") & " = '" & If(v?.GetAsText(), "(no value object)") & "'")
        Next
        Dim env As New GPEnvironmentManagerClass, licensed = False, msgs As IGPMessages = Nothing
        Try_(a(0) & ".IsLicensed", Sub() licensed = fn.IsLicensed())
        Try_(a(0) & ".Validate", Sub() msgs = fn.Validate(pars, True, env))
        Messages("Validate", msgs)
        If Not licensed Then Console.WriteLine("gp " & a(0) & ": IsLicensed is False, ArcMap does not run it") : Return
        If msgs IsNot Nothing AndAlso msgs.IsError() Then Console.WriteLine("gp " & a(0) & ": not run, validation failed") : Return
        msgs = New GPMessagesClass
        Try_(a(0) & ".Execute", Sub() fn.Execute(pars, New CancelTrackerClass, env, msgs))
        Messages("Execute", msgs)
    End Sub

    Sub Messages(what As String, msgs As IGPMessages)
        If msgs Is Nothing Then Console.WriteLine("  " & what & ": no messages object") : Return
        Console.WriteLine("  " & what & ": " & msgs.Count & " messages")
        For i = 0 To msgs.Count - 1
            Dim m = msgs.GetMessage(i)
            If m.Type <> esriGPMessageType.esriGPMessageTypeEmpty Then Console.WriteLine("    " & i & " " & m.Type.ToString().Replace("esriGPMessageType", "") & " " & m.ErrorCode & " '" & m.Description & "'")
        Next
    End Sub
End Module
