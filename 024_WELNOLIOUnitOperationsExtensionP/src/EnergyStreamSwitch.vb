' Routes the whole energy flow of one inlet energy stream to one of two outlets. The choice comes
' from a user-written Boolean expression, evaluated with the inlet heat flow bound as HF.
' CreateConnectors lays out one energy inlet and two energy outlets, and Calculate reads the
' streams through those connector indices. The editor form is created lazily and kept in EditForm.
' Draw renders the switch icon, caching a decoded SkiaSharp image only on Mac. SaveData refuses to
' run below access level 1, and CloneXML goes through SaveData, so it has the same requirement.
Imports System.Drawing.Imaging
Imports System.IO
Imports WELNOLIO.Drawing.SkiaSharp.GraphicObjects
Imports WELNOLIO.Interfaces
Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.Interfaces.Enums.GraphicObjects
Imports WELNOLIO.Thermodynamics
Imports WELNOLIO.Thermodynamics.BaseClasses
Imports WELNOLIO.UnitOperations.UnitOperations
Imports SkiaSharp
Imports WELNOLIO.DrawingTools.Point
Imports WELNOLIO.SharedClasses
Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.UnitOperations.Streams
Imports WELNOLIO.SharedClasses.Flowsheet
Imports WELNOLIO.UI.[Shared]

<System.Serializable()> _
Public Class EnergyStreamSwitch

    Inherits UnitOpBaseClass

    Implements Interfaces.IExternalUnitOperation

    ''' <summary>
    ''' Starts as True and has no setter or other assignment here, so IsPremium always reports True.
    ''' </summary>
    Private _IsPremium As Boolean = True

    Public ReadOnly Property IsPremium As Boolean
        Get
            Return _IsPremium
        End Get
    End Property

    ''' <summary>
    ''' These two values seed several properties. GetDisplayName and GetDisplayDescription return
    ''' them directly, so renaming ComponentName does not change the display name.
    ''' </summary>
    Private _name As Object = "Energy Stream Switch"
    Private _desc As Object = "Routes an Energy Stream based on a logical expression"

    ''' <summary>
    ''' Not serialized, so a loaded or cloned instance starts without a form and DisplayEditForm
    ''' builds one on demand.
    ''' </summary>
    <System.NonSerialized()> <System.Xml.Serialization.XmlIgnore()> Public EditForm As EditingForm_ESSwitch

    Public Overrides Function GetDisplayName() As String
        Return _name
    End Function

    Public Overrides Function GetDisplayDescription() As String
        Return _desc
    End Function

    Public Overrides Property ComponentName As String = _name

    Public Overrides Property ComponentDescription As String = _desc

    Private ReadOnly Property IExternalUnitOperation_Name As String = _name Implements Interfaces.IExternalUnitOperation.Name

    Public ReadOnly Property Prefix As String = "ESSW-" Implements Interfaces.IExternalUnitOperation.Prefix

    Public ReadOnly Property Description As String = _desc Implements Interfaces.IExternalUnitOperation.Description

    Public Overrides Property ObjectClass As Enums.SimulationObjectClass = SimulationObjectClass.Switches Implements Interfaces.IExternalUnitOperation.ObjectClass

    ''' <summary>
    ''' Defaults to empty. An expression that fails to compile is caught in Calculate, which then
    ''' leaves both outlet flows unchanged.
    ''' </summary>
    Public Property Expression As String = ""

    ''' <summary>
    ''' Recompiled on every Calculate from the current Expression, so edits take effect on the next
    ''' run without any explicit reset.
    ''' </summary>
    <System.NonSerialized()> Protected CompiledExpression As Flee.PublicTypes.IGenericExpression(Of Boolean)
    ''' <summary>
    ''' Built lazily in Calculate. Because it is not serialized, a deserialized instance rebuilds it
    ''' on its first run.
    ''' </summary>
    <System.NonSerialized()> Protected m_eopt As Flee.PublicTypes.ExpressionContext

    Public Overrides ReadOnly Property MobileCompatible As Boolean = False

    ''' <summary>
    ''' Ignores typename and always returns a fresh default-constructed switch.
    ''' </summary>
    Public Function ReturnInstance(typename As String) As Object Implements Interfaces.IExternalUnitOperation.ReturnInstance
        Return New EnergyStreamSwitch()
    End Function

    ''' <summary>
    ''' Handles three cases: no form yet, a form that was closed and disposed, and a live form. The
    ''' first two build and show a new form bound to this object; a live form is only brought to
    ''' front.
    ''' </summary>
    Public Overrides Sub DisplayEditForm()

        If EditForm Is Nothing Then
            EditForm = New EditingForm_ESSwitch With {.SimObject = Me}
            EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
            EditForm.Tag = "ObjectEditor"
            FlowSheet.DisplayForm(EditForm)
        Else
            If EditForm.IsDisposed Then
                EditForm = New EditingForm_ESSwitch With {.SimObject = Me}
                EditForm.ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
                EditForm.Tag = "ObjectEditor"
                FlowSheet.DisplayForm(EditForm)
            Else
                EditForm.Activate()
            End If
        End If

    End Sub

    ''' <summary>
    ''' When called off the UI thread, the refresh is queued with BeginInvoke and runs
    ''' asynchronously on the form's thread.
    ''' </summary>
    Public Overrides Sub UpdateEditForm()

        If Not EditForm Is Nothing Then
            If Not EditForm.IsDisposed Then
                If EditForm.InvokeRequired Then
                    EditForm.BeginInvoke(New VoidCallback(Sub() EditForm.UpdateInfo()))
                Else
                    EditForm.UpdateInfo()
                End If
            End If
        End If

    End Sub

    Public Overrides Function GetIconBitmap() As Object
        Return My.Resources.switch_energy
    End Function

    ''' <summary>
    ''' Encodes the icon resource to PNG bytes in memory on each call.
    ''' </summary>
    Public Overrides Function GetIconBitmapBytes() As Byte()
        Using ms As New MemoryStream()
            My.Resources.switch_energy.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Clears the reference only after closing a live form. A form already disposed stays
    ''' referenced, which DisplayEditForm handles through its IsDisposed check.
    ''' </summary>
    Public Overrides Sub CloseEditForm()

        If Not EditForm Is Nothing Then
            If Not EditForm.IsDisposed Then
                EditForm.Close()
                EditForm = Nothing
            End If
        End If

    End Sub

    Public Sub Draw(g As Object) Implements Interfaces.IExternalUnitOperation.Draw

        Dim canvas = DirectCast(g, SKCanvas)

        ' On Mac the icon is saved to a temporary file, decoded with SkiaSharp and cached in
        ' Image, so this happens once per instance. Other platforms convert the resource on every
        ' draw and dispose the result afterwards.
        If GlobalSettings.Settings.RunningPlatform() = GlobalSettings.Settings.Platform.Mac Then

            If Image Is Nothing Then
                ImagePath = Path.GetTempFileName()
                My.Resources.switch_energy.Save(ImagePath)
                Using fs As New FileStream(ImagePath, FileMode.Open)
                    Using sKBitmap = SkiaSharp.SKBitmap.Decode(fs)
                        Image = SKImage.FromBitmap(sKBitmap)
                    End Using
                End Using
                ' Failure to delete the temporary file is ignored, and the cached image is still
                ' used.
                Try
                    File.Delete(ImagePath)
                Catch ex As Exception
                End Try
            End If

            Using paint As New SKPaint With {.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, .FilterQuality = SKFilterQuality.High}
                canvas.DrawImage(Image, New SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint)
            End Using

        Else

            Using paint As New SKPaint With {.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, .FilterQuality = SKFilterQuality.High}
                Using iconImage As SKImage = My.Resources.switch_energy.ToSKImage()
                    canvas.DrawImage(iconImage, New SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint)
                End Using
            End Using

        End If

    End Sub

    Private ImagePath As String = ""
    Private Image As SKImage

    ''' <summary>
    ''' The inlet sits at the middle of the left edge and the outlets at the top-right and
    ''' bottom-right corners. With X=100, Y=50, Width=40, Height=20 that gives inlet (100,60),
    ''' outlet 1 (140,50) and outlet 2 (140,70). Existing connectors are only moved, so their
    ''' attachments survive.
    ''' </summary>
    Public Sub CreateConnectors() Implements Interfaces.IExternalUnitOperation.CreateConnectors

        Dim conpt1 As New ConnectionPoint

        conpt1.Position = New Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
        conpt1.Type = Enums.GraphicObjects.ConType.ConEn

        Dim conpt2 As New ConnectionPoint

        conpt2.Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y)
        conpt2.Type = Enums.GraphicObjects.ConType.ConEn

        Dim conpt3 As New ConnectionPoint

        conpt3.Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height)
        conpt3.Type = Enums.GraphicObjects.ConType.ConEn

        With GraphicObject.InputConnectors
            If .Count <> 0 Then
                .Item(0).Position = New Point(GraphicObject.X, GraphicObject.Y + 0.5 * GraphicObject.Height)
            Else
                .Add(conpt1)
            End If
            .Item(0).ConnectorName = "Inlet"
        End With

        With GraphicObject.OutputConnectors
            ' A non-empty output list is assumed to hold at least two connectors, since Item(1) is
            ' read without a count check.
            If .Count <> 0 Then
                .Item(0).Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y)
                .Item(1).Position = New Point(GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height)
            Else
                .Add(conpt2)
                .Add(conpt3)
            End If
            .Item(0).ConnectorName = "Outlet 1"
            .Item(1).ConnectorName = "Outlet 2"
        End With

        ' The generic energy connector is switched off because the routed energy enters and leaves
        ' through the three connectors above.
        GraphicObject.EnergyConnector.Active = False

    End Sub

    ''' <summary>
    ''' Deep copy made by serializing to JSON and back, so members that are not JSON-serialized are
    ''' left at their defaults in the copy.
    ''' </summary>
    Public Overrides Function CloneJSON() As Object
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of EnergyStreamSwitch)(Newtonsoft.Json.JsonConvert.SerializeObject(Me))
    End Function

    Public Overrides Function CloneXML() As Object
        Dim obj As New EnergyStreamSwitch()
        DirectCast(obj, Interfaces.ICustomXMLSerialization).LoadData(Me.SaveData)
        Return obj
    End Function

    Public Overrides Function LoadData(data As List(Of System.Xml.Linq.XElement)) As Boolean

        XMLSerializer.XMLSerializer.Deserialize(Me, data, False)

        Return True

    End Function

    Public Overrides Function SaveData() As List(Of System.Xml.Linq.XElement)

        ' Throws before serializing, which also makes CloneXML fail at the same access level.
        If Support.Initialization.GetAccessLevel() < 1 Then
            Throw New Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.")
        End If

        Return XMLSerializer.XMLSerializer.Serialize(Me)

    End Function

    ''' <summary>
    ''' CreateNew runs before the name and description are assigned, so these arguments override the
    ''' defaults from the field initializers.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Description As String)
        MyBase.CreateNew()
        Me.ComponentName = Name
        Me.ComponentDescription = Description
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Calculate(Optional ByVal args As Object = Nothing)

        ' Inlet index 0 and outlet indices 0 and 1 match the connector order that CreateConnectors
        ' sets up.
        Dim ein = GetInletEnergyStream(0)
        Dim eout0 = GetOutletEnergyStream(0)
        Dim eout1 = GetOutletEnergyStream(1)

        ' The context is created once per instance. Importing System.Math lets expressions call
        ' functions such as Abs or Max.
        If m_eopt Is Nothing Then
            m_eopt = New Flee.PublicTypes.ExpressionContext()
            m_eopt.Imports.AddType(GetType(System.Math))
        End If

        ' Clearing and re-adding HF on each run binds the current value. GetValueOrDefault
        ' supplies 0 when the inlet energy flow is unset.
        m_eopt.Variables.Clear()

        m_eopt.Variables.Add("HF", ein.EnergyFlow.GetValueOrDefault())

        Try

            ' Example: with Expression "HF > 100" and an inlet of 150, the result is True, so
            ' outlet 1 gets 150 and outlet 2 gets 0. With an inlet of 80, outlet 1 gets 0 and
            ' outlet 2 gets 80.
            CompiledExpression = m_eopt.CompileGeneric(Of Boolean)(Expression)

            If CompiledExpression.Evaluate() Then
                eout0.EnergyFlow = ein.EnergyFlow
                eout1.EnergyFlow = 0.0
            Else
                eout0.EnergyFlow = 0.0
                eout1.EnergyFlow = ein.EnergyFlow
            End If

        Catch ex As Exception

            ' The exception is stored under a new GUID key, and that key is passed with the
            ' flowsheet message so the message can be linked to its details.
            Dim excid As String = Guid.NewGuid.ToString()
            ExceptionProcessing.ExceptionList.Exceptions.Add(excid, ex)
            FlowSheet.ShowMessage("Failed to parse expression: " + ex.Message, IFlowsheet.MessageType.GeneralError, excid)

        End Try

    End Sub

    ''' <summary>
    ''' Sets EnergyFlow to Nothing on every attached outlet stream, so downstream objects see it as
    ''' uncalculated. Unattached outlets are skipped.
    ''' </summary>
    Public Overrides Sub DeCalculate()

        For Each conpout As Interfaces.IConnectionPoint In GraphicObject.OutputConnectors
            If conpout.IsAttached = True Then
                Dim estr As Thermodynamics.Streams.EnergyStream = FlowSheet.SimulationObjects(conpout.AttachedConnector.AttachedTo.Name)
                estr.EnergyFlow = Nothing
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each text change writes straight into Expression. Nothing is compiled or checked until the
    ''' next Calculate.
    ''' </summary>
    Public Sub PopulateEditorPanel(ctner As Object) Implements Interfaces.IExternalUnitOperation.PopulateEditorPanel

        Dim container As Eto.Forms.DynamicLayout = ctner

        container.CreateAndAddLabelRow("Expression (with Inlet Stream variables")
        container.CreateAndAddMultilineTextBoxRow(Expression, False, False,
            Sub(ta, e)
                Expression = ta.Text
            End Sub)

        container.CreateAndAddDescriptionRow("Variables (for Inlet Stream):" & vbCrLf &
            "HF = Heat Flow (kW)" & vbCrLf &
            "If the expression is evaluated as TRUE, the Inlet Stream will be routed to Outlet Stream 1, otherwise it will be routed to Outlet Stream 2.", False)

    End Sub

    ''' <summary>
    ''' Returns the property name unchanged as its description.
    ''' </summary>
    Public Overrides Function GetPropertyDescription(ByVal p As String) As String

        Return p

    End Function

End Class
