' Builds a flowsheet unit operation that copies a source material stream into a target stream and
' then rewrites chosen parts of the copy. Calculate is the core path: it reads the first inlet and
' outlet streams and assigns inlet to outlet. It then applies the optional flash-spec,
' temperature, pressure and total-flow overrides, then the per-compound amount overrides, and last
' the compound-to-compound mass flow maps. The editor panel and two pop-up forms edit the same
' fields and lists that Calculate reads and that SaveData and LoadData write to and read from XML.
' Drawing and connector setup give the object one inlet on the left edge and one outlet on the
' right.
Imports WELNOLIO.UnitOperations.UnitOperations
Imports WELNOLIO.Interfaces
Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.Interfaces.Enums.GraphicObjects
Imports System.Xml.Serialization
Imports SkiaSharp
Imports System.Linq
Imports WELNOLIO.ExtensionMethods
Imports WELNOLIO.DrawingTools.Point
Imports WELNOLIO.Drawing.SkiaSharp.GraphicObjects
Imports WELNOLIO.SharedClasses.Extras
Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.GlobalSettings
Imports WELNOLIO.Support
Imports Newtonsoft.Json
Imports System.IO
Imports WELNOLIO.ExtensionMethods.Eto
Imports Eto.Forms
Imports WELNOLIO.SharedClasses.UnitOperations
Imports WELNOLIO.UI.Shared
Imports System.ComponentModel
Imports System.Xml.Linq

''' <summary>
''' Unit operation with one source and one target connector; all user settings live in the private
''' fields below and are exposed through plain get/set properties that the editor, the serializers
''' and Calculate share.
''' </summary>
<System.Serializable>
Public Class MaterialStreamMapper

    Inherits UnitOpBaseClass
    Implements IExternalUnitOperation

    ''' <summary>
    ''' No setter exists anywhere in the class, so IsPremium always reports True.
    ''' </summary>
    Private _IsPremium As Boolean = True

    ''' <summary>
    ''' Cached editor window, marked NonSerialized and XmlIgnore so it stays out of saved data;
    ''' DisplayEditForm rebuilds it when it is Nothing or disposed.
    ''' </summary>
    <NonSerialized> <XmlIgnore> Public EditForm As EditingForm_MSMapper

    ''' <summary>
    ''' Default name and description; they also seed _ComponentName, _ComponentDescription and the
    ''' interface Name and Description further down, which works because these fields are declared,
    ''' and therefore initialized, before those initializers run.
    ''' </summary>
    Dim _name As Object = "Material Stream Mapper", _desc As Object = "Maps/Routes Properties and Compound Amounts from one Material Stream to another"

    ''' <summary>
    ''' Temporary path used only while Draw converts the icon resource on its first call.
    ''' </summary>
    Dim ImagePath As String = ""
    ''' <summary>
    ''' Decoded icon, built on the first Draw call and reused for every later one.
    ''' </summary>
    Dim Image As SKImage

    Public ReadOnly Property IsPremium() As Boolean
        Get
            Return _IsPremium
        End Get
    End Property

    ''' <summary>
    ''' When enabled, Calculate writes OverrideFlashSpecValue into the outlet's SpecType and sets
    ''' the outlet's OverrideSingleCompoundFlashBehavior to True.
    ''' </summary>
    Private _OverrideFlashSpec As Boolean = False
    Private _OverrideFlashSpecValue As StreamSpec = StreamSpec.Temperature_and_Pressure

    ''' <summary>
    ''' Total flow override; OverrideFlowType picks the mass, molar or volumetric setter in
    ''' Calculate, and the value is converted from OverrideFlowUnits to SI first.
    ''' </summary>
    Private _OverrideFlow As Boolean = False
    Private _OverrideFlowType As FlowSpec = FlowSpec.Mass_Flow
    Private _OverrideFlowValue As Double = 1.0
    Private _OverrideFlowUnits As String = "kg/s"

    ''' <summary>
    ''' Temperature override, default 298.15 K, converted from OverrideTemperatureUnits to SI before
    ''' use.
    ''' </summary>
    Private _OverrideTemperature As Boolean = False
    Private _OverrideTemperatureValue As Double = 298.15
    Private _OverrideTemperatureUnits As String = "K"

    ''' <summary>
    ''' Pressure override, default 101325 Pa, converted from OverridePressureUnits to SI before use.
    ''' </summary>
    Private _OverridePressure As Boolean = False
    Private _OverridePressureValue As Double = 101325.0
    Private _OverridePressureUnits As String = "Pa"

    ''' <summary>
    ''' Per-compound amount overrides, matched by compound name; the overrides form adds an entry
    ''' only when none exists for that name, and Calculate applies them in list order.
    ''' </summary>
    Private _CompoundAmountOverrides As New List(Of CompoundAmountOverride)
    ''' <summary>
    ''' Each entry is a two-element array: index 0 is the source compound and index 1 the target;
    ''' the mappings form keeps one entry per source and edits the target in place.
    ''' </summary>
    Private _CompoundMaps As New List(Of String())

    Public Property OverrideFlashSpec As Boolean
        Get
            Return _OverrideFlashSpec
        End Get
        Set(value As Boolean)
            _OverrideFlashSpec = value
        End Set
    End Property

    Public Property OverrideFlashSpecValue As StreamSpec
        Get
            Return _OverrideFlashSpecValue
        End Get
        Set(value As StreamSpec)
            _OverrideFlashSpecValue = value
        End Set
    End Property

    Public Property OverrideFlow As Boolean
        Get
            Return _OverrideFlow
        End Get
        Set(value As Boolean)
            _OverrideFlow = value
        End Set
    End Property

    Public Property OverrideFlowType As FlowSpec
        Get
            Return _OverrideFlowType
        End Get
        Set(value As FlowSpec)
            _OverrideFlowType = value
        End Set
    End Property

    Public Property OverrideFlowValue As Double
        Get
            Return _OverrideFlowValue
        End Get
        Set(value As Double)
            _OverrideFlowValue = value
        End Set
    End Property

    Public Property OverrideFlowUnits As String
        Get
            Return _OverrideFlowUnits
        End Get
        Set(value As String)
            _OverrideFlowUnits = value
        End Set
    End Property

    Public Property OverrideTemperature As Boolean
        Get
            Return _OverrideTemperature
        End Get
        Set(value As Boolean)
            _OverrideTemperature = value
        End Set
    End Property

    Public Property OverrideTemperatureValue As Double
        Get
            Return _OverrideTemperatureValue
        End Get
        Set(value As Double)
            _OverrideTemperatureValue = value
        End Set
    End Property

    Public Property OverrideTemperatureUnits As String
        Get
            Return _OverrideTemperatureUnits
        End Get
        Set(value As String)
            _OverrideTemperatureUnits = value
        End Set
    End Property

    Public Property OverridePressure As Boolean
        Get
            Return _OverridePressure
        End Get
        Set(value As Boolean)
            _OverridePressure = value
        End Set
    End Property

    Public Property OverridePressureValue As Double
        Get
            Return _OverridePressureValue
        End Get
        Set(value As Double)
            _OverridePressureValue = value
        End Set
    End Property

    Public Property OverridePressureUnits As String
        Get
            Return _OverridePressureUnits
        End Get
        Set(value As String)
            _OverridePressureUnits = value
        End Set
    End Property

    ''' <summary>
    ''' LoadData assigns a fresh list through this setter before filling it.
    ''' </summary>
    Public Property CompoundAmountOverrides As List(Of CompoundAmountOverride)
        Get
            Return _CompoundAmountOverrides
        End Get
        Set(value As List(Of CompoundAmountOverride))
            _CompoundAmountOverrides = value
        End Set
    End Property

    ''' <summary>
    ''' LoadData assigns a fresh list through this setter before filling it.
    ''' </summary>
    Public Property CompoundMaps As List(Of String())
        Get
            Return _CompoundMaps
        End Get
        Set(value As List(Of String()))
            _CompoundMaps = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the fixed default name, not the user-editable ComponentName.
    ''' </summary>
    Public Overrides Function GetDisplayName() As String

        Return _name

    End Function

    Public Overrides Function GetDisplayDescription() As String

        Return _desc

    End Function

    Private _ComponentName As String = _name

    Private _ComponentDescription As String = _desc

    Public Overrides Property ComponentName() As String
        Get
            Return _ComponentName
        End Get
        Set(ByVal value As String)
            _ComponentName = value
        End Set
    End Property

    Public Overrides Property ComponentDescription() As String
        Get
            Return _ComponentDescription
        End Get
        Set(ByVal value As String)
            _ComponentDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Interface name and description are fixed from the defaults when the object is created;
    ''' renaming ComponentName later does not change them.
    ''' </summary>
    Private ReadOnly Property IExternalUnitOperation_Name As String = _name Implements IExternalUnitOperation.Name

    Public ReadOnly Property Prefix As String = "MSMAP-" Implements IExternalUnitOperation.Prefix

    Public ReadOnly Property Description As String = _desc Implements IExternalUnitOperation.Description

    Public Overrides Property ObjectClass As SimulationObjectClass = CType(10, SimulationObjectClass)

    Public Overrides ReadOnly Property MobileCompatible As Boolean = False

#Region "    WELNOLIO Functions "

    ''' <summary>
    ''' Opens the editor, building a new window when none exists or the old one was disposed;
    ''' otherwise it only activates the existing window, so a second copy is not opened.
    ''' </summary>
    Public Overrides Sub DisplayEditForm()
        If EditForm Is Nothing Then
            EditForm = New EditingForm_MSMapper() With {.SimObject = Me}
            EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
            EditForm.Tag = "ObjectEditor"
            FlowSheet.DisplayForm(EditForm)
        Else
            If ((EditForm.IsDisposed)) Then
                EditForm = New EditingForm_MSMapper() With {.SimObject = Me}
                EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
                EditForm.Tag = "ObjectEditor"
                FlowSheet.DisplayForm(EditForm)
            Else
                EditForm.Activate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes an open editor; when called off the UI thread, the refresh is queued with
    ''' BeginInvoke, because UI controls must be touched from their own thread.
    ''' </summary>
    Public Overrides Sub UpdateEditForm()
        If Not EditForm Is Nothing Then
            If Not EditForm.IsDisposed Then
                If EditForm.InvokeRequired Then
                    EditForm.BeginInvoke(New Action(Sub()
                                                        EditForm.UpdateInfo()
                                                    End Sub))
                Else
                    EditForm.UpdateInfo()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes a live editor and clears the reference, so the next DisplayEditForm builds a new one.
    ''' </summary>
    Public Overrides Sub CloseEditForm()
        If Not EditForm Is Nothing Then
            If Not EditForm.IsDisposed Then
                EditForm.Close()
                EditForm = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the icon on the SkiaSharp canvas passed in as Object, stretched to the graphic
    ''' object's bounds.
    ''' </summary>
    Public Sub Draw(ByVal g As Object) Implements IExternalUnitOperation.Draw

        Dim canvas = DirectCast(g, SKCanvas)

        ' First draw only: the resource bitmap is saved to a temporary file and decoded back with
        ' SkiaSharp into an SKImage that is cached in Image.
        If Image Is Nothing Then
            ImagePath = Path.GetTempFileName()
            My.Resources.msmapper.Save(ImagePath)
            Using s As New FileStream(ImagePath, FileMode.Open)
                Using bmp As SKBitmap = SkiaSharp.SKBitmap.Decode(s)
                    Image = SKImage.FromBitmap(bmp)
                End Using
            End Using
            ' A failed delete of the temporary file is swallowed, so drawing goes on even if the
            ' file is left behind.
            Try
                File.Delete(ImagePath)
            Catch ex As Exception

            End Try
        End If

        ' Antialiasing follows the global drawing setting; the target rectangle spans (X, Y) to (X
        ' + Width, Y + Height), e.g. X=100, Y=50, Width=40, Height=20 gives 100,50 to 140,70.
        Using p As New SKPaint With {.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, .FilterQuality = SKFilterQuality.High}
            canvas.DrawImage(Image, New SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), p)
        End Using

    End Sub

    ''' <summary>
    ''' Sets up one material inlet at the middle of the left edge and one outlet at the middle of
    ''' the right edge, e.g. X=100, Y=50, Width=40, Height=20 puts the inlet at (100, 60) and the
    ''' outlet at (140, 60).
    ''' </summary>
    Public Sub CreateConnectors() Implements IExternalUnitOperation.CreateConnectors

        Dim ic1 = New ConnectionPoint
        ic1.Position = New Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
        ic1.Type = ConType.ConIn

        Dim oc1 = New ConnectionPoint
        oc1.Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + 0.5 * GraphicObject.Height)
        oc1.Type = ConType.ConOut

        ' An existing connector is moved rather than replaced, so a stream already attached stays
        ' attached after the object is moved or resized; a new connector is added only when the
        ' list is empty.
        With GraphicObject.InputConnectors
            If .Count <> 0 Then
                .Item(0).Position = New Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
            Else
                .Add(ic1)
            End If
            ' Connector 0 is the source on both branches; Calculate reads it through
            ' GetInletMaterialStream(0).
            .Item(0).ConnectorName = "Source Stream"
        End With

        With GraphicObject.OutputConnectors
            If .Count <> 0 Then
                .Item(0).Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + 0.5 * GraphicObject.Height)
            Else
                .Add(oc1)
            End If
            .Item(0).ConnectorName = "Target Stream"
        End With

        ' No energy stream is involved, so the energy connector is switched off.
        GraphicObject.EnergyConnector.Active = False

    End Sub

#End Region

#Region "    XML Serialization "

    ''' <summary>
    ''' Clones by round-tripping through SaveData and LoadData, so it copies only what those two
    ''' methods write and read and is subject to the access-level check in SaveData.
    ''' </summary>
    Public Overrides Function CloneXML() As Object
        Dim obj As ICustomXMLSerialization = New MaterialStreamMapper()
        obj.LoadData(Me.SaveData)
        Return obj
    End Function

    ''' <summary>
    ''' Clones through a Newtonsoft.Json serialize and deserialize pair; unlike CloneXML it does not
    ''' pass through SaveData.
    ''' </summary>
    Public Overrides Function CloneJSON() As Object
        Return JsonConvert.DeserializeObject(Of MaterialStreamMapper)(JsonConvert.SerializeObject(Me))
    End Function

    ''' <summary>
    ''' Restores the scalar settings with the shared XML deserializer, then rebuilds both lists from
    ''' the container elements SaveData writes; the names CompoundAmountOverrides and
    ''' CompoundMappings must match on both sides.
    ''' </summary>
    Public Overrides Function LoadData(data As List(Of System.Xml.Linq.XElement)) As Boolean

        XMLSerializer.XMLSerializer.Deserialize(Me, data, False)

        ' The list is replaced, not appended to, so loading twice does not double the entries.
        CompoundAmountOverrides = New List(Of CompoundAmountOverride)

        ' Each child of the CompoundAmountOverrides container is one override, and its own child
        ' elements are handed to CompoundAmountOverride.LoadData.
        For Each xel As XElement In (From xel2 As XElement In data Select xel2 Where xel2.Name = "CompoundAmountOverrides").SingleOrDefault.Elements.ToList
            Dim element = New CompoundAmountOverride
            element.LoadData(xel.Elements.ToList)
            CompoundAmountOverrides.Add(element)
        Next

        CompoundMaps = New List(Of String())

        ' Each child of CompoundMappings becomes a {From, To} pair read from its attributes; the
        ' child's element name is not checked.
        For Each xel As XElement In (From xel2 As XElement In data Select xel2 Where xel2.Name = "CompoundMappings").SingleOrDefault.Elements
            CompoundMaps.Add(New String() {xel.@From, xel.@To})
        Next

        Return True

    End Function

    ''' <summary>
    ''' Serializes the scalar settings, then appends two containers, CompoundMappings and
    ''' CompoundAmountOverrides, each holding one child per list entry.
    ''' </summary>
    Public Overrides Function SaveData() As List(Of XElement)

        ' Saving throws when the access level is below 1; CloneXML calls this method, so cloning
        ' fails the same way.
        If Initialization.GetAccessLevel < 1 Then
            Throw New Exception(String.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName))
        End If

        Dim elements As List(Of XElement) = XMLSerializer.XMLSerializer.Serialize(Me, False)

        With elements

            ' The container is appended first, so .Item(.Count - 1) inside the loop refers to it
            ' and each map is nested inside it rather than added at the top level.
            .Add(New XElement("CompoundMappings"))

            For Each ov In CompoundMaps
                ' Example: the pair {"A", "B"} is written as a CompoundMap element with From="A"
                ' and To="B", which LoadData reads back through the same attribute names.
                .Item(.Count - 1).Add(New XElement("CompoundMap", {New XAttribute("From", ov(0)), New XAttribute("To", ov(1))}))
            Next

            ' Appended after the mapping loop, so from here on .Item(.Count - 1) is this new
            ' container and the override children go into it.
            .Add(New XElement("CompoundAmountOverrides"))

            For Each ov In CompoundAmountOverrides
                .Item(.Count - 1).Add(New XElement("CompoundAmountOverride", ov.SaveData().ToArray()))
            Next

        End With

        Return elements

    End Function

#End Region

    ''' <summary>
    ''' Builds a fully set-up instance through the base CreateNew, then applies the given name and
    ''' description.
    ''' </summary>
    Public Sub New(Name As String, Description As String)

        MyBase.CreateNew()
        Me.ComponentName = Name
        Me.ComponentDescription = Description

    End Sub

    ''' <summary>
    ''' Bare constructor, used by ReturnInstance and CloneXML; it does not call CreateNew.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "    IExternalUnitOperation "

    ''' <summary>
    ''' Fills the given Eto DynamicLayout; each control writes straight into a field and, if the
    ''' global setting allows it, asks the flowsheet for a new calculation.
    ''' </summary>
    Public Overloads Sub PopulateEditorPanel(container As Object) Implements IExternalUnitOperation.PopulateEditorPanel

        Dim layout = DirectCast(container, DynamicLayout)

        Dim nf = FlowSheet.FlowsheetOptions.NumberFormat

        ' The unit arrays are indexed by the dropdowns' SelectedIndex, so each array must be in
        ' the same order as the list passed to its dropdown.
        Dim units1 = {"kg/s", "kg/h", "lbm/h", "mol/s", "kmol/h", "lbmol/h", "m3/h", "ft3/s"}
        Dim units2 = {"K", "C", "F", "R"}
        Dim units3 = {"Pa", "kPa", "bar", "atm", "psi", "mmHg", "MPa"}
        Dim flowTypes = {"Mass Flow", "Molar Flow", "Volumetric Flow"}

        ' Flow Override section

        CreateAndAddLabelRow(layout, "Material Stream Mapper")
        CreateAndAddDescriptionRow(layout, "Maps properties and compound amounts from a source stream to a target stream, with optional overrides for flow, temperature, pressure, flash specification, and individual compound amounts/mappings.", False)

        CreateAndAddLabelRow(layout, "Flow Override")
        CreateAndAddCheckBoxRow(layout, "Override Flow", OverrideFlow, Sub(chk, e)
                                                                           OverrideFlow = chk.Checked.GetValueOrDefault()
                                                                           If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                               FlowSheet.RequestCalculation(Nothing, False)
                                                                           End If
                                                                       End Sub, Nothing)
        ' Text that is not a valid numeric expression is ignored, and the old value is kept.
        CreateAndAddTextBoxRow(layout, nf, "Flow Value", OverrideFlowValue, Sub(tb, e)
                                                                                If tb.Text.IsValidDoubleExpression Then
                                                                                    OverrideFlowValue = tb.Text.ParseExpressionToDouble()
                                                                                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                        FlowSheet.RequestCalculation(Nothing, False)
                                                                                    End If
                                                                                End If
                                                                            End Sub, Nothing)
        ' The dropdown position is cast straight to FlowSpec, so flowTypes must list its entries
        ' in that enum's numeric order.
        CreateAndAddDropDownRow(layout, "Flow Type", flowTypes.ToList(), CInt(OverrideFlowType), Sub(dd, e)
                                                                                                    OverrideFlowType = CType(dd.SelectedIndex, FlowSpec)
                                                                                                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                        FlowSheet.RequestCalculation(Nothing, False)
                                                                                                    End If
                                                                                                End Sub, Nothing)
        ' A stored unit that is not in units1 shows as the first entry; the stored string stays
        ' unchanged until the user picks a unit.
        Dim flowUnitIdx = Array.IndexOf(units1, OverrideFlowUnits)
        If flowUnitIdx < 0 Then flowUnitIdx = 0
        CreateAndAddDropDownRow(layout, "Flow Units", units1.ToList(), flowUnitIdx, Sub(dd, e)
                                                                                        OverrideFlowUnits = units1(dd.SelectedIndex)
                                                                                        If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                            FlowSheet.RequestCalculation(Nothing, False)
                                                                                        End If
                                                                                    End Sub, Nothing)

        ' Temperature Override section

        CreateAndAddLabelRow(layout, "Temperature Override")
        CreateAndAddCheckBoxRow(layout, "Override Temperature", OverrideTemperature, Sub(chk, e)
                                                                                            OverrideTemperature = chk.Checked.GetValueOrDefault()
                                                                                            If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                FlowSheet.RequestCalculation(Nothing, False)
                                                                                            End If
                                                                                        End Sub, Nothing)
        CreateAndAddTextBoxRow(layout, nf, "Temperature Value", OverrideTemperatureValue, Sub(tb, e)
                                                                                              If tb.Text.IsValidDoubleExpression Then
                                                                                                  OverrideTemperatureValue = tb.Text.ParseExpressionToDouble()
                                                                                                  If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                      FlowSheet.RequestCalculation(Nothing, False)
                                                                                                  End If
                                                                                              End If
                                                                                          End Sub, Nothing)
        ' Same fallback as flow units: an unknown stored unit shows as K but is not overwritten
        ' until a unit is picked.
        Dim tempUnitIdx = Array.IndexOf(units2, OverrideTemperatureUnits)
        If tempUnitIdx < 0 Then tempUnitIdx = 0
        CreateAndAddDropDownRow(layout, "Temperature Units", units2.ToList(), tempUnitIdx, Sub(dd, e)
                                                                                               OverrideTemperatureUnits = units2(dd.SelectedIndex)
                                                                                               If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                   FlowSheet.RequestCalculation(Nothing, False)
                                                                                               End If
                                                                                           End Sub, Nothing)

        ' Pressure Override section

        CreateAndAddLabelRow(layout, "Pressure Override")
        CreateAndAddCheckBoxRow(layout, "Override Pressure", OverridePressure, Sub(chk, e)
                                                                                      OverridePressure = chk.Checked.GetValueOrDefault()
                                                                                      If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                          FlowSheet.RequestCalculation(Nothing, False)
                                                                                      End If
                                                                                  End Sub, Nothing)
        CreateAndAddTextBoxRow(layout, nf, "Pressure Value", OverridePressureValue, Sub(tb, e)
                                                                                        If tb.Text.IsValidDoubleExpression Then
                                                                                            OverridePressureValue = tb.Text.ParseExpressionToDouble()
                                                                                            If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                FlowSheet.RequestCalculation(Nothing, False)
                                                                                            End If
                                                                                        End If
                                                                                    End Sub, Nothing)
        ' Same fallback: an unknown stored unit shows as Pa but is not overwritten until a unit is
        ' picked.
        Dim pressUnitIdx = Array.IndexOf(units3, OverridePressureUnits)
        If pressUnitIdx < 0 Then pressUnitIdx = 0
        CreateAndAddDropDownRow(layout, "Pressure Units", units3.ToList(), pressUnitIdx, Sub(dd, e)
                                                                                             OverridePressureUnits = units3(dd.SelectedIndex)
                                                                                             If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                 FlowSheet.RequestCalculation(Nothing, False)
                                                                                             End If
                                                                                         End Sub, Nothing)

        ' Flash Specification section

        Dim psStrings = {"Temperature and Pressure (TP)", "Pressure and Enthalpy (PH)", "Pressure and Entropy (PS)", "Pressure and Vapor Fraction (PVF)", "Temperature and Vapor Fraction (TVF)"}

        CreateAndAddLabelRow(layout, "Flash Specification Override")
        CreateAndAddCheckBoxRow(layout, "Override Flash Spec", OverrideFlashSpec, Sub(chk, e)
                                                                                     OverrideFlashSpec = chk.Checked.GetValueOrDefault()
                                                                                     If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                         FlowSheet.RequestCalculation(Nothing, False)
                                                                                     End If
                                                                                 End Sub, Nothing)
        ' Same positional cast as the flow type: psStrings must follow StreamSpec's numeric order.
        CreateAndAddDropDownRow(layout, "Flash Spec", psStrings.ToList(), CInt(OverrideFlashSpecValue), Sub(dd, e)
                                                                                                            OverrideFlashSpecValue = CType(dd.SelectedIndex, StreamSpec)
                                                                                                            If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
                                                                                                                FlowSheet.RequestCalculation(Nothing, False)
                                                                                                            End If
                                                                                                        End Sub, Nothing)

        ' Compound overrides and mappings section

        CreateAndAddLabelRow(layout, "Compound-Level Overrides")

        ' Both compound forms are built fresh on each click from the flowsheet's current compound
        ' list and the current lists.
        CreateAndAddButtonRow(layout, "Compound Amount Overrides...", Nothing, Sub(btn, e)
                                                                                   ShowCompoundOverridesForm(nf)
                                                                               End Sub)
        CreateAndAddButtonRow(layout, "Compound Mappings...", Nothing, Sub(btn, e)
                                                                           ShowCompoundMappingsForm(nf)
                                                                       End Sub)

    End Sub

    ''' <summary>
    ''' Opens a separate window with one block of controls per selected compound; every control
    ''' looks up that compound's override by name when its event fires, so the controls only take
    ''' effect while an override exists.
    ''' </summary>
    Private Sub ShowCompoundOverridesForm(ByVal nf As String)

        Dim el = WELNOLIO.UI.Shared.Common.GetDefaultContainer()

        CreateAndAddLabelRow(el, "Compound Amount Overrides")
        CreateAndAddDescriptionRow(el, "Set per-compound amount overrides on the outlet stream. Override type: Mass Flow, Molar Flow, or Percentage of Source flow.", False)

        Dim overrideTypes = {"Mass Flow", "Molar Flow", "Percentage of Source"}

        Dim compNames As List(Of String) = FlowSheet.SelectedCompounds.Values.Select(Function(c) c.Name).ToList
        For Each comp In compNames

            Dim existing = CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
            Dim hasOverride = existing IsNot Nothing
            ' Values are read once while the form is built; a compound without an override shows
            ' Mass Flow, 1.0 and kg/s.
            Dim ovType As Integer = If(existing IsNot Nothing, CInt(existing.OverrideType), CInt(CompoundAmountOverrideType.MassFlow))
            Dim ovValue As Double = If(existing IsNot Nothing, existing.OverrideValue, 1.0)
            Dim ovUnits As String = If(existing IsNot Nothing, existing.Units, "kg/s")

            CreateAndAddLabelRow(el, comp)
            ' Enabling adds an override with the type, value and units captured when the form was
            ' built. Edits made while the override was off found no entry and were dropped, so
            ' they are not used. Disabling removes the entry.
            CreateAndAddCheckBoxRow(el, "Enable Override", hasOverride, Sub(chk, e)
                                                                            Dim enabled = chk.Checked.GetValueOrDefault()
                                                                            Dim existingOv = CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
                                                                            If enabled Then
                                                                                If existingOv Is Nothing Then
                                                                                    CompoundAmountOverrides.Add(New CompoundAmountOverride() With {.Compound = comp, .OverrideType = CType(ovType, CompoundAmountOverrideType), .OverrideValue = ovValue, .Units = ovUnits})
                                                                                End If
                                                                            Else
                                                                                If existingOv IsNot Nothing Then CompoundAmountOverrides.Remove(existingOv)
                                                                            End If
                                                                            If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then FlowSheet.RequestCalculation(Nothing, False)
                                                                        End Sub, Nothing)
            ' The index is cast to CompoundAmountOverrideType, so overrideTypes must follow that
            ' enum's numeric order.
            CreateAndAddDropDownRow(el, "Override Type", overrideTypes.ToList(), ovType, Sub(dd, e)
                                                                                             Dim ov = CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
                                                                                             If ov IsNot Nothing Then
                                                                                                 ov.OverrideType = CType(dd.SelectedIndex, CompoundAmountOverrideType)
                                                                                                 If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then FlowSheet.RequestCalculation(Nothing, False)
                                                                                             End If
                                                                                         End Sub, Nothing)
            CreateAndAddTextBoxRow(el, nf, "Value", ovValue, Sub(tb, e)
                                                                 If tb.Text.IsValidDoubleExpression Then
                                                                     Dim ov = CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
                                                                     If ov IsNot Nothing Then
                                                                         ov.OverrideValue = tb.Text.ParseExpressionToDouble()
                                                                         If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then FlowSheet.RequestCalculation(Nothing, False)
                                                                     End If
                                                                 End If
                                                             End Sub, Nothing)
            ' For the percentage type, Calculate ignores the units and uses the value directly as
            ' a percent; mass and molar types go through ConvertToSI with the chosen unit.
            Dim unitList As String() = {"kg/s", "kg/h", "lbm/h", "mol/s", "kmol/h", "lbmol/h", "%"}
            Dim unitIdx = Array.IndexOf(unitList, ovUnits)
            If unitIdx < 0 Then unitIdx = 0
            CreateAndAddDropDownRow(el, "Units", unitList.ToList(), unitIdx, Sub(dd, e)
                                                                                 Dim ov = CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
                                                                                 If ov IsNot Nothing Then
                                                                                     ov.Units = unitList(dd.SelectedIndex)
                                                                                     If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then FlowSheet.RequestCalculation(Nothing, False)
                                                                                 End If
                                                                             End Sub, Nothing)
        Next

        WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Compound Amount Overrides", 560, 600, el).Show()

    End Sub

    ''' <summary>
    ''' Opens a window with one dropdown per compound choosing where its mass flow is sent; (none)
    ''' at index 0 means no map.
    ''' </summary>
    Private Sub ShowCompoundMappingsForm(ByVal nf As String)

        Dim el = WELNOLIO.UI.Shared.Common.GetDefaultContainer()

        CreateAndAddLabelRow(el, "Compound Mappings")
        CreateAndAddDescriptionRow(el, "Map source compounds to target compounds: the mass flow of the source compound in the inlet stream is redirected to the target compound in the outlet stream. Select the same compound to disable mapping.", False)

        Dim compNames As List(Of String) = FlowSheet.SelectedCompounds.Values.Select(Function(c) c.Name).ToList

        Dim dropItems As New List(Of String)
        dropItems.Add("(none)")
        dropItems.AddRange(compNames)

        For Each comp In compNames

            ' A compound has at most one map as source, found by index 0; a saved target missing
            ' from the list shows as (none).
            Dim existing As String() = CompoundMaps.FirstOrDefault(Function(m) m(0) = comp)
            Dim mappedTo As String = If(existing Is Nothing, "(none)", existing(1))
            Dim selIdx As Integer = dropItems.IndexOf(mappedTo)
            If selIdx < 0 Then selIdx = 0

            CreateAndAddDropDownRow(el, comp & " ->", dropItems, selIdx,
                                    Sub(dd, e)
                                        ' Choosing (none) deletes the map; otherwise an existing
                                        ' pair gets its new target in place, or a new pair is
                                        ' added. Picking the compound itself stores a self map,
                                        ' which Calculate turns into zeroing and then restoring
                                        ' that compound's inlet mass flow.
                                        Dim targetComp = dropItems(dd.SelectedIndex)
                                        Dim m = CompoundMaps.FirstOrDefault(Function(x) x(0) = comp)
                                        If targetComp = "(none)" Then
                                            If m IsNot Nothing Then CompoundMaps.Remove(m)
                                        Else
                                            If m Is Nothing Then
                                                CompoundMaps.Add(New String() {comp, targetComp})
                                            Else
                                                m(1) = targetComp
                                            End If
                                        End If
                                        If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then FlowSheet.RequestCalculation(Nothing, False)
                                    End Sub, Nothing)
        Next

        WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Compound Mappings", 520, 500, el).Show()

    End Sub

#End Region

#Region "    Auxiliary "

    ''' <summary>
    ''' Returns the icon resource as is.
    ''' </summary>
    Public Overrides Function GetIconBitmap() As Object
        Return My.Resources.msmapper
    End Function

    ''' <summary>
    ''' Returns the same icon encoded as PNG bytes.
    ''' </summary>
    Public Overrides Function GetIconBitmapBytes() As Byte()
        Using stream As New MemoryStream()
            My.Resources.msmapper.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Ignores typename and returns a new bare instance.
    ''' </summary>
    Public Function ReturnInstance(typename As String) As Object Implements IExternalUnitOperation.ReturnInstance

        Return New MaterialStreamMapper()

    End Function

#End Region

#Region "    Calculation Routines "

    Public Overrides Sub Validate()
    End Sub

    Public Overrides Sub PerformPostCalcValidation()
    End Sub

    ''' <summary>
    ''' Builds the outlet from the inlet in a fixed order: copy, flash spec, temperature, pressure,
    ''' total flow, compound overrides, then compound maps. A later step overwrites an earlier one
    ''' on the same quantity, so a map involving compound X wins over an amount override on X.
    ''' </summary>
    Public Overrides Sub Calculate(Optional ByVal args As Object = Nothing)

        ' Uses connector 0 on each side, the ones CreateConnectors names Source Stream and Target
        ' Stream.
        Dim msin = Me.GetInletMaterialStream(0)
        Dim msout = Me.GetOutletMaterialStream(0)

        ' Starts the outlet from the inlet; with every override off and both lists empty, the only
        ' changes after Assign are the equilibrium flag and the single-compound flag set to False.
        msout.Assign(msin)
        msout.AtEquilibrium = False

        ' The single-compound flag is set on both branches, so the outlet never keeps whatever
        ' value it had before this call.
        If OverrideFlashSpec Then
            msout.SpecType = OverrideFlashSpecValue
            msout.OverrideSingleCompoundFlashBehavior = True
        Else
            msout.OverrideSingleCompoundFlashBehavior = False
        End If

        ' Both the temperature and pressure overrides switch the flash spec to PT; they run after
        ' the flash-spec override, so with both enabled the PT call is the last spec call made.
        If OverrideTemperature Then
            msout.SetFlashSpec("PT")
            msout.SetTemperature(OverrideTemperatureValue.ConvertToSI(OverrideTemperatureUnits))
        End If

        If OverridePressure Then
            msout.SetFlashSpec("PT")
            msout.SetPressure(OverridePressureValue.ConvertToSI(OverridePressureUnits))
        End If

        ' The value is converted from the stored units to SI before it is applied, e.g. 3600 with
        ' kg/h under Mass_Flow amounts to 1 kg/s.
        If OverrideFlow Then
            Select Case OverrideFlowType
                Case FlowSpec.Mass_Flow
                    msout.SetMassFlow(OverrideFlowValue.ConvertToSI(OverrideFlowUnits))
                Case FlowSpec.Molar_Flow
                    msout.SetMolarFlow(OverrideFlowValue.ConvertToSI(OverrideFlowUnits))
                Case FlowSpec.Volumetric_Flow
                    msout.SetVolumetricFlow(OverrideFlowValue.ConvertToSI(OverrideFlowUnits))
            End Select
        End If

        ' Runs after the total flow override, so the per-compound values are set on the already
        ' rescaled outlet.
        For Each ov In CompoundAmountOverrides
            Select Case ov.OverrideType
                Case CompoundAmountOverrideType.MassFlow
                    msout.SetOverallCompoundMassFlow(ov.Compound, ov.OverrideValue.ConvertToSI(ov.Units))
                Case CompoundAmountOverrideType.MolarFlow
                    msout.SetOverallCompoundMolarFlow(ov.Compound, ov.OverrideValue.ConvertToSI(ov.Units))
                ' The percentage is taken of the inlet's compound mass flow, not the outlet's: a
                ' value of 25 with 4 kg/s of that compound in the inlet gives 1 kg/s on the
                ' outlet.
                Case CompoundAmountOverrideType.PercentageOfSource
                    Dim amount = msin.GetCompoundMassFlow(ov.Compound) * ov.OverrideValue / 100
                    msout.SetOverallCompoundMassFlow(ov.Compound, amount)
            End Select
        Next

        ' Each map reads the source compound's mass flow from the inlet, zeroes the source on the
        ' outlet, then passes that inlet flow for the target, without the target's own amount.
        ' Because inputs come from msin, A->B plus B->A swaps the two. A->B then B->C leaves A and
        ' B at zero and gives C B's inlet flow.
        For Each cmap In CompoundMaps
            Dim input As Double = msin.GetCompoundMassFlow(cmap(0))
            msout.SetOverallCompoundMassFlow(cmap(0), 0.0)
            msout.SetOverallCompoundMassFlow(cmap(1), input)
        Next

    End Sub

#End Region

End Class
