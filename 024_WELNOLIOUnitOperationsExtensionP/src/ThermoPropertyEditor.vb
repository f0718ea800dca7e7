' Defines a flowsheet unit operation that hands its inlet material stream to its outlet and
' exposes the binary interaction parameters of the flowsheet's property packages as editable
' object properties. GetProperties builds names of the form 'tag: comp1 / comp2: parameter' for
' each supported package and each compound pair. GetPropertyValue and SetPropertyValue parse that
' same format back to find the package, the pair and the field, so all three must agree on it. The
' editor panel shows one text box per name, reading through GetPropertyValue and writing through
' SetPropertyValue. Drawing, connectors, cloning and the editor window lifecycle follow the base
' unit operation contract, with one inlet and one outlet.
Imports Eto.Forms
Imports Eto.Drawing
Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.Interfaces
Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.SharedClasses
Imports WELNOLIO.GlobalSettings
Imports System.Linq
Imports SkiaSharp
Imports SkiaSharp.Views.Desktop
Imports WELNOLIO.Interfaces.Enums.GraphicObjects
Imports WELNOLIO.Thermodynamics.BaseClasses
Imports WELNOLIO.Thermodynamics.ThermodynamicSystems
Imports WELNOLIO.Thermodynamics.PropertyPackages
Imports WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
Imports WELNOLIO.Drawing.SkiaSharp.GraphicObjects
Imports WELNOLIO.XMLSerializer
Imports WELNOLIO.ExtensionMethods
Imports System.Xml.Serialization
Imports WELNOLIO.UnitOperations.ExtensionPack.My
Imports WELNOLIO.UI.Shared

''' <summary>
''' Extension unit implementing the external unit operation interface, so the host creates it
''' through ReturnInstance and reads its name, prefix and description from the members below.
''' </summary>
Public Class ThermoPropertyEditor

    Inherits UnitOperations.UnitOpBaseClass

    Implements Interfaces.IExternalUnitOperation

    ''' <summary>
    ''' _IsPremium starts True and nothing here changes it, so IsPremium always reports True for
    ''' this unit.
    ''' </summary>
    Private _IsPremium As Boolean = True

    Public ReadOnly Property IsPremium As Boolean Implements Interfaces.IExternalUnitOperation.IsPremium
        Get
            Return _IsPremium
        End Get
    End Property

    ''' <summary>
    ''' Used when a name and description are supplied. CreateNew runs first, so the base setup is
    ''' done before the given name and description replace the defaults taken from _name and _desc.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Description As String)
        MyBase.CreateNew()
        Me.ComponentName = Name
        Me.ComponentDescription = Description
    End Sub

    ''' <summary>
    ''' The editor form is excluded from XML saving and from JSON, so clones and saved files never carry it.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> <Xml.Serialization.XmlIgnore>
    Public EditForm As EditingForm_ThermoPropertyEditor

    ''' <summary>
    ''' Keeps one editor window per unit. A new form is built when none exists or the previous one
    ''' was disposed; otherwise the open form is brought to the front. The two creation branches are
    ''' identical, so any change to form setup must be made in both.
    ''' </summary>
    Public Overrides Sub DisplayEditForm()
        If EditForm Is Nothing Then
            EditForm = New EditingForm_ThermoPropertyEditor With {.SimObject = Me}
            EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
            EditForm.Tag = "ObjectEditor"
            FlowSheet.DisplayForm(EditForm)
        Else
            If EditForm.IsDisposed Then
                EditForm = New EditingForm_ThermoPropertyEditor With {.SimObject = Me}
                EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
                EditForm.Tag = "ObjectEditor"
                FlowSheet.DisplayForm(EditForm)
            Else
                EditForm.Activate()
            End If
        End If
    End Sub

    Public Overrides Sub UpdateEditForm()
        ' Nothing happens when the form was never opened or is already disposed, so a refresh
        ' request after the window has closed does not touch a dead form.
        If EditForm IsNot Nothing Then
            If Not EditForm.IsDisposed Then
                ' The refresh is queued only when this is called from a thread other than the
                ' form's. A call on the form's thread refreshes it directly.
                If EditForm.InvokeRequired Then
                    EditForm.BeginInvoke(Sub() EditForm.UpdateInfo())
                Else
                    EditForm.UpdateInfo()
                End If
            End If
        End If
    End Sub

    Public Overrides Sub CloseEditForm()
        ' The reference is cleared only when the form was still alive. A disposed form keeps its
        ' reference, which DisplayEditForm replaces the next time the editor is opened.
        If EditForm IsNot Nothing Then
            If Not EditForm.IsDisposed Then
                EditForm.Close()
                EditForm = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' These are typed as Object but hold strings. They feed the display methods and the initial
    ''' values of the name, description and interface properties below. Field initializers run in
    ''' declaration order, so these must stay declared before those properties, or the properties
    ''' would start as Nothing.
    ''' </summary>
    Private _name As Object = "Thermo Property Editor", _desc As Object = "Exposes Properties and Interaction Parameters from added Property Packages"

    Public Overrides Function GetDisplayName() As String
        Return _name
    End Function

    Public Overrides Function GetDisplayDescription() As String
        Return _desc
    End Function

    Public Overrides Property ComponentName As String = _name

    Public Overrides Property ComponentDescription As String = _desc

    Private ReadOnly Property IExternalUnitOperation_Name As String = _name Implements IExternalUnitOperation.Name

    Public ReadOnly Property Prefix As String = "TPV-" Implements IExternalUnitOperation.Prefix

    Public ReadOnly Property Description As String = _desc Implements IExternalUnitOperation.Description

    Public Overrides Property ObjectClass As SimulationObjectClass = SimulationObjectClass.Other

    Public Overrides ReadOnly Property MobileCompatible As Boolean = False

    ''' <summary>
    ''' Parameterless constructor used by ReturnInstance, by CloneXML and by JSON deserialization.
    ''' It leaves the name and description at their defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' ImagePath and Image serve only the Mac drawing branch. Image caches the decoded icon, so the
    ''' temp-file round trip happens once per instance.
    ''' </summary>
    Private ImagePath As String = ""
    Private Image As SkiaSharp.SKImage

    Public Sub Draw(g As Object) Implements Interfaces.IExternalUnitOperation.Draw

        ' The host passes an SKCanvas typed as Object; any other type makes DirectCast throw.
        Dim canvas = DirectCast(g, SKCanvas)

        ' On Mac the resource bitmap is written to a temporary file, decoded with SkiaSharp and
        ' kept in Image. Other platforms convert the resource on every call and dispose the result
        ' right after drawing.
        If GlobalSettings.Settings.RunningPlatform() = GlobalSettings.Settings.Platform.Mac Then
            If Image Is Nothing Then
                ImagePath = IO.Path.GetTempFileName()
                My.Resources.thermoprops.Save(ImagePath)
                Using fs As New System.IO.FileStream(ImagePath, IO.FileMode.Open)
                    Using bmp = SKBitmap.Decode(fs)
                        Image = SKImage.FromBitmap(bmp)
                    End Using
                End Using
                ' The temp file is only scratch space, so a failed delete is ignored and drawing
                ' goes on with the cached image.
                Try
                    IO.File.Delete(ImagePath)
                Catch ex As Exception
                End Try
            End If

            Using p As New SKPaint With {.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, .FilterQuality = SKFilterQuality.High}
                ' The icon is stretched to the graphic object's bounds. For example, X=100, Y=50,
                ' Width=40 and Height=20 give the rectangle from (100,50) to (140,70).
                canvas.DrawImage(Image, New SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), p)
            End Using
        Else
            Using p As New SKPaint With {.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, .FilterQuality = SKFilterQuality.High}
                Using im = My.Resources.thermoprops.ToSKImage()
                    canvas.DrawImage(im, New SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), p)
                End Using
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Keeps one inlet on the left edge and one outlet on the right edge, both at mid-height;
    ''' Calculate uses index 0 of each.
    ''' </summary>
    Public Sub CreateConnectors() Implements IExternalUnitOperation.CreateConnectors

        Dim myIC0 As New ConnectionPoint
        Dim myOC0 As New ConnectionPoint

        myIC0.Position = New WELNOLIO.DrawingTools.Point.Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
        myIC0.Type = ConType.ConIn
        myOC0.Position = New WELNOLIO.DrawingTools.Point.Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + 0.5 * GraphicObject.Height)
        myOC0.Type = ConType.ConOut

        ' Existing connectors are moved rather than replaced, so streams already attached stay
        ' connected; only an empty list gets the new point. With X=100, Y=50, Width=40 and
        ' Height=20 the inlet sits at (100,60) and the outlet at (140,60).
        With GraphicObject.InputConnectors
            If .Count <> 0 Then
                .Item(0).Position = New WELNOLIO.DrawingTools.Point.Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
            Else
                .Add(myIC0)
            End If
            .Item(0).ConnectorName = "Source Stream"
        End With

        With GraphicObject.OutputConnectors
            If .Count <> 0 Then
                .Item(0).Position = New WELNOLIO.DrawingTools.Point.Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + 0.5 * GraphicObject.Height)
            Else
                .Add(myOC0)
            End If
            .Item(0).ConnectorName = "Target Stream"
        End With

        ' This unit takes no energy stream, so its energy port is switched off.
        GraphicObject.EnergyConnector.Active = False

    End Sub

    ''' <summary>
    ''' Copies through the XML form: this object's SaveData output is loaded into a fresh instance,
    ''' so the copy carries only what the serializer writes.
    ''' </summary>
    Public Overrides Function CloneXML() As Object

        Dim obj As ICustomXMLSerialization = New ThermoPropertyEditor()
        obj.LoadData(Me.SaveData)
        Return obj

    End Function

    Public Overrides Function CloneJSON() As Object

        ' Copy made by serializing this object to JSON text and reading it back as a new
        ' ThermoPropertyEditor.
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of ThermoPropertyEditor)(Newtonsoft.Json.JsonConvert.SerializeObject(Me))

    End Function

    Public Overrides Function LoadData(data As List(Of System.Xml.Linq.XElement)) As Boolean
        ' Always reports success. Any exception from the serializer propagates to the caller
        ' rather than turning into a False result.
        XMLSerializer.XMLSerializer.Deserialize(Me, data)
        Return True
    End Function

    Public Overrides Function SaveData() As List(Of System.Xml.Linq.XElement)

        Return XMLSerializer.XMLSerializer.Serialize(Me)

    End Function

    ' === UI ===

    Public Sub PopulateEditorPanel(ByVal container As Object) Implements IExternalUnitOperation.PopulateEditorPanel

        ' The host hands over an Eto DynamicLayout, and the flowsheet number format is used to
        ' display each value.
        Dim rootLayout = DirectCast(container, DynamicLayout)
        Dim nf = FlowSheet.FlowsheetOptions.NumberFormat

        Common.CreateAndAddLabelRow(rootLayout, "Thermo Property Editor")
        Common.CreateAndAddDescriptionRow(rootLayout, "Exposes Binary Interaction Parameters (BIPs) from the available Property Packages (PR, SRK, PR78, NRTL, UNIQUAC, Wilson). Edit the BIPs through the 'Object Properties' list on the flowsheet or via scripting. Connect a Source Stream and a Target Stream; the outlet will be assigned from the inlet.")

        ' Without any property package the panel ends after the description, so no BIP rows
        ' appear.
        If FlowSheet.PropertyPackages IsNot Nothing AndAlso FlowSheet.PropertyPackages.Count > 0 Then

            Common.CreateAndAddLabelRow(rootLayout, "Binary Interaction Parameters")

            ' One row is added per name from GetProperties, in that order. The row label is the
            ' full encoded name, and the change handler passes the same name back to
            ' SetPropertyValue.
            Dim bips = GetProperties(PropertyType.ALL)
            If bips IsNot Nothing AndAlso bips.Length > 0 Then
                For Each propertyName In bips
                    Dim value As Double = 0.0
                    ' If the lookup throws, or its result cannot be converted to Double, the row
                    ' shows 0.
                    Try
                        value = Convert.ToDouble(GetPropertyValue(propertyName))
                    Catch
                    End Try
                    Common.CreateAndAddTextBoxRow(rootLayout, nf, propertyName, value, Sub(tb, e)
                                                                                           ' Text that is not a valid numeric expression is
                                                                                           ' ignored, so the model keeps its previous value.
                                                                                           ' The solver is asked to recalculate only when the
                                                                                           ' global setting for editor changes is on.
                                                                                           If tb.Text.IsValidDoubleExpression Then
                                                                                               SetPropertyValue(propertyName, tb.Text.ParseExpressionToDouble())
                                                                                               If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                   FlowSheet.RequestCalculation()
                                                                                               End If
                                                                                           End If
                                                                                       End Sub, Nothing)
                Next
            Else
                Common.CreateAndAddDescriptionRow(rootLayout, "No BIPs available in the current Property Packages for the selected compounds.")
            End If

        End If

    End Sub

    Public Overrides Function GetIconBitmap() As Object
        Return My.Resources.thermoprops
    End Function

    ''' <summary>
    ''' Returns the same icon resource used by Draw, encoded as PNG bytes.
    ''' </summary>
    Public Overrides Function GetIconBitmapBytes() As Byte()
        Using ms = New IO.MemoryStream()
            My.Resources.thermoprops.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' The typename argument is ignored; every call returns a new default instance.
    ''' </summary>
    Public Function ReturnInstance(typename As String) As Object Implements IExternalUnitOperation.ReturnInstance
        Return New ThermoPropertyEditor()
    End Function

    Public Overrides Sub Validate()
    End Sub

    Public Overrides Sub PerformPostCalcValidation()
    End Sub

    Public Overrides Sub Calculate(Optional ByVal args As Object = Nothing)

        ' Throws before any stream is touched when the support status check fails, so the
        ' calculation of this unit ends with an error and no material is passed on.
        If Support.Initialization.GetSupportStatus() = False Then
            Throw New Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.")
        End If

        ' Inlet and outlet index 0 are the ports laid out by CreateConnectors. The outlet's Assign
        ' receives the whole inlet stream.
        Dim inputMaterial = Me.GetInletMaterialStream(0)

        Dim outletMaterial = Me.GetOutletMaterialStream(0)

        outletMaterial.Assign(inputMaterial)

    End Sub

    ''' <summary>
    ''' Builds the list of editable BIP names as 'tag: comp1 / comp2: parameter' for every package
    ''' whose ComponentName matches one of the listed model names. Packages of any other model add
    ''' nothing, and the proptype argument does not filter the result.
    ''' </summary>
    Public Overrides Function GetProperties(proptype As PropertyType) As String()

        Dim proplist As New List(Of String)

        ' The order follows the package collection, then each model's outer and inner parameter
        ' dictionaries.
        For Each pp As PropertyPackage In FlowSheet.PropertyPackages.Values
            Select Case pp.ComponentName
                Case "Peng-Robinson (PR)",
                     "Soave-Redlich-Kwong (SRK)",
                     "Peng-Robinson 1978 (PR78)",
                     "Soave-Redlich-Kwong (SRK) Pro",
                     "Peng-Robinson 1978 (PR78) Pro"
                    Dim model = pp.GetModel
                    For Each ip In model.InteractionParameters
                        For Each ip2 In ip.Value
                            ' A pair is listed only when both compounds are among the flowsheet's
                            ' selected compounds. For example, with tag PP_1 and compounds Methane
                            ' and Ethane, the cubic case adds 'PP_1: Methane / Ethane: kij'.
                            If FlowSheet.SelectedCompounds.ContainsKey(ip.Key) And
                                    FlowSheet.SelectedCompounds.ContainsKey(ip2.key) Then
                                proplist.Add(String.Format("{0}: {1} / {2}: kij", pp.Tag, ip.Key, ip2.Key))
                            End If
                        Next
                    Next
                ' Each NRTL pair gives seven names: A, B and C in both directions, plus alpha12.
                ' UNIQUAC pairs give the same six without alpha12, and Wilson pairs give two, A12
                ' and A21.
                Case "NRTL", "NRTL (Pro)"
                    Dim model = DirectCast(pp.GetModel, NRTL)
                    For Each ip In model.InteractionParameters
                        For Each ip2 In ip.Value
                            If FlowSheet.SelectedCompounds.ContainsKey(ip.Key) And
                                    FlowSheet.SelectedCompounds.ContainsKey(ip2.Key) Then
                                proplist.Add(String.Format("{0}: {1} / {2}: A12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: A21", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: B12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: B21", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: C12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: C21", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: alpha12", pp.Tag, ip.Key, ip2.Key))
                            End If
                        Next
                    Next
                Case "UNIQUAC", "UNIQUAC (Pro)"
                    Dim model = DirectCast(pp.GetModel, UNIQUAC)
                    For Each ip In model.InteractionParameters
                        For Each ip2 In ip.Value
                            If FlowSheet.SelectedCompounds.ContainsKey(ip.Key) And
                                    FlowSheet.SelectedCompounds.ContainsKey(ip2.Key) Then
                                proplist.Add(String.Format("{0}: {1} / {2}: A12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: A21", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: B12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: B21", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: C12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: C21", pp.Tag, ip.Key, ip2.Key))
                            End If
                        Next
                    Next
                Case "Wilson"
                    Dim model = DirectCast(pp.GetModel, Thermodynamics.WilsonModel)
                    For Each ip In model.BIPs
                        For Each ip2 In ip.Value
                            If FlowSheet.SelectedCompounds.ContainsKey(ip.Key) And
                                    FlowSheet.SelectedCompounds.ContainsKey(ip2.Key) Then
                                proplist.Add(String.Format("{0}: {1} / {2}: A12", pp.Tag, ip.Key, ip2.Key))
                                proplist.Add(String.Format("{0}: {1} / {2}: A21", pp.Tag, ip.Key, ip2.Key))
                            End If
                        Next
                    Next
            End Select
        Next

        Return proplist.ToArray

    End Function

    ''' <summary>
    ''' Decodes a name produced by GetProperties. For 'PP_1: Methane / Ethane: kij', the colon split
    ''' gives 'PP_1', ' Methane / Ethane' and ' kij'. The middle part is trimmed and split at the
    ''' slash into 'Methane' and 'Ethane'. The tag is not trimmed, and tags and compound names must
    ''' not contain ':' or '/' for the parts to come out right.
    ''' </summary>
    Public Overrides Function GetPropertyValue(prop As String, Optional su As IUnitsOfMeasure = Nothing) As Object

        Dim packageTag = prop.Split(":")(0)

        Dim value As Object

        Dim comp1 = prop.Split(":")(1).Trim.Split("/")(0).Trim
        Dim comp2 = prop.Split(":")(1).Trim.Split("/")(1).Trim
        Dim propname = prop.Split(":")(2).Trim

        ' When several packages share the tag, the first one found is used.
        Dim pp = FlowSheet.PropertyPackages.Values.Where(Function(p) p.Tag = packageTag).FirstOrDefault()

        Select Case pp.ComponentName
            Case "Peng-Robinson (PR)",
                 "Soave-Redlich-Kwong (SRK)",
                 "Peng-Robinson 1978 (PR78)",
                 "Soave-Redlich-Kwong (SRK) Pro",
                 "Peng-Robinson 1978 (PR78) Pro"
                ' For the cubic models the parameter-name part is not checked; kij is read
                ' whatever the third part says.
                value = pp.GetModel().InteractionParameters(comp1)(comp2).kij
            Case "NRTL", "NRTL (Pro)"
                Dim model = DirectCast(pp.GetModel, NRTL)
                If propname = "A12" Then
                    value = model.InteractionParameters(comp1)(comp2).A12
                ElseIf propname = "A21" Then
                    value = model.InteractionParameters(comp1)(comp2).A21
                ElseIf propname = "B12" Then
                    value = model.InteractionParameters(comp1)(comp2).B12
                ElseIf propname = "B21" Then
                    value = model.InteractionParameters(comp1)(comp2).B21
                ElseIf propname = "C12" Then
                    value = model.InteractionParameters(comp1)(comp2).C12
                ElseIf propname = "C21" Then
                    value = model.InteractionParameters(comp1)(comp2).C21
                ElseIf propname = "alpha12" Then
                    value = model.InteractionParameters(comp1)(comp2).alpha12
                End If
            Case "UNIQUAC", "UNIQUAC (Pro)"
                Dim model = DirectCast(pp.GetModel, UNIQUAC)
                If propname = "A12" Then
                    value = model.InteractionParameters(comp1)(comp2).A12
                ElseIf propname = "A21" Then
                    value = model.InteractionParameters(comp1)(comp2).A21
                ElseIf propname = "B12" Then
                    value = model.InteractionParameters(comp1)(comp2).B12
                ElseIf propname = "B21" Then
                    value = model.InteractionParameters(comp1)(comp2).B21
                ElseIf propname = "C12" Then
                    value = model.InteractionParameters(comp1)(comp2).C12
                ElseIf propname = "C21" Then
                    value = model.InteractionParameters(comp1)(comp2).C21
                End If
            Case "Wilson"
                Dim model = DirectCast(pp.GetModel, Thermodynamics.WilsonModel)
                If propname = "A12" Then
                    ' Wilson parameters are stored as a two-element array per pair: index 0 is
                    ' reported as A12 and index 1 as A21.
                    value = model.BIPs(comp1)(comp2)(0)
                ElseIf propname = "A21" Then
                    value = model.BIPs(comp1)(comp2)(1)
                End If
        End Select

        Return value

    End Function

    Public Overrides Function GetPropertyUnit(prop As String, Optional su As IUnitsOfMeasure = Nothing) As String
        ' BIPs are handled as plain numbers, so no unit is reported. The su argument is ignored
        ' here, as it is in the value methods.
        Return ""
    End Function

    ''' <summary>
    ''' Uses the same name format and parsing as GetPropertyValue, including the first-match rule
    ''' for shared tags. The value is written into the model object of the matched package.
    ''' </summary>
    Public Overrides Function SetPropertyValue(prop As String, propval As Object, Optional su As IUnitsOfMeasure = Nothing) As Boolean

        Dim packageTag = prop.Split(":")(0)

        Dim comp1 = prop.Split(":")(1).Trim.Split("/")(0).Trim
        Dim comp2 = prop.Split(":")(1).Trim.Split("/")(1).Trim
        Dim propname = prop.Split(":")(2).Trim

        Dim pp = FlowSheet.PropertyPackages.Values.Where(Function(p) p.Tag = packageTag).FirstOrDefault()

        Select Case pp.ComponentName
            Case "Peng-Robinson (PR)",
                 "Soave-Redlich-Kwong (SRK)",
                 "Peng-Robinson 1978 (PR78)",
                 "Soave-Redlich-Kwong (SRK) Pro",
                 "Peng-Robinson 1978 (PR78) Pro"
                ' As on the read side, the cubic models write kij without checking the
                ' parameter-name part.
                pp.GetModel().InteractionParameters(comp1)(comp2).kij = propval
            Case "NRTL", "NRTL (Pro)"
                Dim model = DirectCast(pp.GetModel, NRTL)
                If propname = "A12" Then
                    model.InteractionParameters(comp1)(comp2).A12 = propval
                ElseIf propname = "A21" Then
                    model.InteractionParameters(comp1)(comp2).A21 = propval
                ElseIf propname = "B12" Then
                    model.InteractionParameters(comp1)(comp2).B12 = propval
                ElseIf propname = "B21" Then
                    model.InteractionParameters(comp1)(comp2).B21 = propval
                ElseIf propname = "C12" Then
                    model.InteractionParameters(comp1)(comp2).C12 = propval
                ElseIf propname = "C21" Then
                    model.InteractionParameters(comp1)(comp2).C21 = propval
                ElseIf propname = "alpha12" Then
                    model.InteractionParameters(comp1)(comp2).alpha12 = propval
                End If
            Case "UNIQUAC", "UNIQUAC (Pro)"
                Dim model = DirectCast(pp.GetModel, UNIQUAC)
                If propname = "A12" Then
                    model.InteractionParameters(comp1)(comp2).A12 = propval
                ElseIf propname = "A21" Then
                    model.InteractionParameters(comp1)(comp2).A21 = propval
                ElseIf propname = "B12" Then
                    model.InteractionParameters(comp1)(comp2).B12 = propval
                ElseIf propname = "B21" Then
                    model.InteractionParameters(comp1)(comp2).B21 = propval
                ElseIf propname = "C12" Then
                    model.InteractionParameters(comp1)(comp2).C12 = propval
                ElseIf propname = "C21" Then
                    model.InteractionParameters(comp1)(comp2).C21 = propval
                End If
            Case "Wilson"
                Dim model = DirectCast(pp.GetModel, Thermodynamics.WilsonModel)
                If propname = "A12" Then
                    ' Writes into the same two-element array that GetPropertyValue reads: index 0
                    ' for A12 and index 1 for A21.
                    model.BIPs(comp1)(comp2)(0) = propval
                ElseIf propname = "A21" Then
                    model.BIPs(comp1)(comp2)(1) = propval
                End If
        End Select

        ' True is returned even when the parameter name matched no branch and nothing was written.
        Return True

    End Function

End Class
