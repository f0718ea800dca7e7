' Models a gas restriction orifice plate that splits one all-gas feed into a metered stream and a
' remainder. Calculate works in one of two modes. It either sizes the bore for a given mass flow
' or rates the flow for a given bore. Both modes use fixed-point iteration on the
' Reader-Harris/Gallagher discharge coefficient C and an expansion factor Y, then write both
' outlets. Inputs and results live in public properties shared by Calculate, the editor panel and
' the property accessors, so a result of one run seeds the next. The remaining members draw the
' icon, place one inlet and two outlet connectors, and manage the editor window.
Imports WELNOLIO.Interfaces
Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.Interfaces.Enums.GraphicObjects

Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.UnitOperations.UnitOperations

Imports WELNOLIO.Drawing.SkiaSharp.GraphicObjects
Imports System.Math
Imports WELNOLIO.Thermodynamics
Imports WELNOLIO.ExtensionMethods

Imports WELNOLIO.Drawing.SkiaSharp

Imports SkiaSharp
Imports SkiaSharp.Views.Desktop
Imports Eto.Forms
Imports WELNOLIO.UI.Shared

''' <summary>
''' Unit operation that also implements IExternalUnitOperation, so it can be created through
''' ReturnInstance and drawn through Draw.
''' </summary>
Public Class RestrictionOrifice
    Inherits UnitOpBaseClass
    Implements IExternalUnitOperation

#Region "    Constructors"

    ''' <summary>
    ''' CreateNew runs before the names are set, so the given name and description replace the
    ''' ComponentName and ComponentDescription defaults.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal description As String)

        MyBase.New()

        MyBase.CreateNew()

        Me.ComponentName = name
        Me.ComponentDescription = description

    End Sub

    ''' <summary>
    ''' With a width of 100, the preferred box is twice as wide as tall, the proportion of the
    ''' horizontal pipe drawn by DrawROIcon.
    ''' </summary>
    Public Overrides Function GetPreferredGraphicObjectHeight() As Double
        Return 50
    End Function

    Public Overrides Function GetPreferredGraphicObjectWidth() As Double
        Return 100
    End Function

    ''' <summary>
    ''' Bare constructor used by ReturnInstance and by CloneXML, which calls LoadData afterwards;
    ''' unlike the two-argument constructor it does not call CreateNew.
    ''' </summary>
    Public Sub New()

        MyBase.New()

    End Sub

#End Region

#Region "    Properties"

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "RO-"
        End Get
    End Property

    ''' <summary>
    ''' Always True: no member of this class writes the field.
    ''' </summary>
    Private _IsPremium As Boolean = True
    Public ReadOnly Property IsPremium() As Boolean
        Get
            Return _IsPremium
        End Get
    End Property

    ''' <summary>
    ''' Orifice pressure drop, a result: Calculate derives it from PermanentPressureDrop and Beta on
    ''' every pass.
    ''' </summary>
    Public Property PressureDrop As Double = 0.0 'Pa
    ''' <summary>
    ''' Pipe bore D. It sets Beta, and below 71.12 mm it adds the small-pipe term A3 to C.
    ''' </summary>
    Public Property PipeInternalDiameter As Double = 0.0254 'm
    ''' <summary>
    ''' Input in sizing mode, result in rating mode: rating writes the converged flow back, so that
    ''' flow becomes the sizing input if the mode is switched.
    ''' </summary>
    Public Property MassFlowRate As Double = 0.0 'kg/s
    ''' <summary>
    ''' Input in rating mode. In sizing mode it is the first guess (zero or NaN becomes 5% of the
    ''' pipe bore) and is overwritten by the converged bore.
    ''' </summary>
    Public Property OrificeDiameter As Double = 0.005 'm

    ''' <summary>
    ''' Beta, Reynolds, C, AOrifice and Y hold the values of the last pass of the last Calculate.
    ''' </summary>
    Public Property Beta As Double 'Non-Dimensional
    Public Property Reynolds As Double 'Non-Dimensional
    Public Property C As Double 'Non-Dimensional
    Public Property AOrifice As Double 'm2

    ''' <summary>
    ''' Outlet over inlet pressure, computed once per Calculate from PermanentPressureDrop; it only
    ''' picks and feeds the Y correlation.
    ''' </summary>
    Public Property PressureRatio As Double 'Non-Dimensional

    ''' <summary>
    ''' The drop the user specifies; outlet 1 leaves at the inlet pressure minus this value.
    ''' </summary>
    Public Property PermanentPressureDrop As Double 'Pa
    Public Property Y As Double 'Non-Dimensional

    ''' <summary>
    ''' True sizes the orifice for MassFlowRate; False rates MassFlowRate for OrificeDiameter.
    ''' </summary>
    Public Property SizingMode As Boolean = True

    Private Property UOName As String = "Restriction Orifice"
    Private Property UODescription As String = "Restriction Orifice Plate (Gas)"

    Public Overrides Property ObjectClass As SimulationObjectClass = SimulationObjectClass.Separators

    Public Overrides Function GetDisplayName() As String
        Return UOName
    End Function

    Public Overrides Function GetDisplayDescription() As String
        Return UODescription
    End Function

    Private _MobileCompatible As Boolean = False
    Public Overrides ReadOnly Property MobileCompatible As Boolean
        Get
            Return _MobileCompatible
        End Get
    End Property

#End Region

#Region "    Calculations"

    ''' <summary>
    ''' Deep copy through the XML serializer: the state is written out and loaded into a fresh
    ''' instance made by the bare constructor.
    ''' </summary>
    Public Overrides Function CloneXML() As Object
        Dim objdata = WELNOLIO.XMLSerializer.XMLSerializer.Serialize(Me, False)
        Dim obj As New RestrictionOrifice()
        obj.LoadData(objdata)
        Return obj
    End Function

    ''' <summary>
    ''' Deep copy by a Newtonsoft.Json round trip, so only members the JSON serializer writes reach
    ''' the copy.
    ''' </summary>
    Public Overrides Function CloneJSON() As Object
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of RestrictionOrifice)(Newtonsoft.Json.JsonConvert.SerializeObject(Me))
    End Function

    ''' <summary>
    ''' Checks the three ports and the feed phase, iterates in the chosen mode, rejects a flow above
    ''' the feed, then fills the outlets. Every failure raises an exception before either outlet is
    ''' touched.
    ''' </summary>
    Public Overrides Sub Calculate(Optional ByVal args As Object = Nothing)

        ' Port order follows CreateConnectors: outlet 1 is the metered stream, outlet 2 takes what
        ' the orifice does not pass.
        Dim Inlet As MaterialStream = GetInletMaterialStream(0)
        Dim Outlet1 As MaterialStream = GetOutletMaterialStream(0)
        Dim Outlet2 As MaterialStream = GetOutletMaterialStream(1)

        If Inlet Is Nothing Then Throw New Exception("No stream connected to inlet port 1")
        If Outlet1 Is Nothing Then Throw New Exception("No stream connected to outlet port 1")
        If Outlet2 Is Nothing Then Throw New Exception("No stream connected to outlet port 2")

        ' Phase 2 is the phase this check treats as gas. Its molar fraction must be at least
        ' 0.999, and its density, heat capacity ratio and viscosity feed the equations below.
        If Inlet.Phases(2).Properties.molarfraction.GetValueOrDefault < 0.999 Then Throw New Exception("Inlet stream must be 100% gas")

        Dim InPressure As Double = Inlet.GetPressure
        ' The permanent drop is fixed, so this outlet pressure and the ratio below stay the same
        ' on every pass of either loop.
        Dim OutPressure As Double = InPressure - PermanentPressureDrop

        ' Example: 500 kPa in and a permanent drop of 50 kPa give 450 kPa out and a ratio of 0.9.
        PressureRatio = OutPressure / InPressure

        Dim InDensity As Double = Inlet.Phases(2).Properties.density.GetValueOrDefault
        Dim s As Double = Inlet.Phases(2).Properties.idealGasHeatCapacityRatio.GetValueOrDefault
        Dim InViscosity As Double = Inlet.Phases(2).Properties.viscosity.GetValueOrDefault
        Dim InVolumeFlow As Double = Inlet.GetVolumetricFlow

        ' Error holds the change between passes. The tolerance is absolute, in metres in sizing
        ' mode and in m3/s in rating mode, and 100 passes without meeting it raise an exception.
        Dim [Error] As Double = 100000
        Const Tolerance As Double = 0.00000001
        Dim IterationCounter As Integer = 0
        Dim MaxIterations As Integer = 100

        Dim NewValue As Double

        If SizingMode = True Then

            ' Actual volumetric flow at inlet density, fixed for the whole loop because the mass
            ' flow is the input here.
            Dim Volume As Double = Me.MassFlowRate / InDensity

            ' A zero bore would give a zero area and a Reynolds number of 0/0, so the start is 5%
            ' of the pipe bore instead, e.g. 1.27 mm for a 25.4 mm pipe.
            If Me.OrificeDiameter = 0 Or Double.IsNaN(Me.OrificeDiameter) Then Me.OrificeDiameter = 0.05 * Me.PipeInternalDiameter

            Dim A1, A2, A3 As Double

            'Iterate for Orifice Diameter
            Do
                ' Example: d = 5 mm in D = 25.4 mm gives Beta = 0.197 and an area of 1.96e-5 m2.
                Me.Beta = Me.OrificeDiameter / Me.PipeInternalDiameter
                Me.AOrifice = PI * Me.OrificeDiameter ^ 2 / 4
                ' The orifice drop is the permanent drop scaled by 1/(1 - Beta^2); for Beta = 0.5
                ' a 10 kPa permanent drop gives 13.3 kPa.
                Me.PressureDrop = Me.PermanentPressureDrop / (1 - (Me.Beta) ^ 2) 'New Pressure Drop

                ' m*d/(A*mu) reduces to 4m/(pi*d*mu), a Reynolds number on the orifice bore; 0.1
                ' kg/s through 5 mm with mu = 1.8e-5 Pa.s gives about 1.41e6.
                Me.Reynolds = (Me.MassFlowRate * OrificeDiameter) / (Me.AOrifice * InViscosity)

                ' A1 = 19000*Beta/Re and A2 = A1^0.8 feed the Reynolds-dependent Beta^3.5 term of
                ' C.
                A1 = 19000 * Me.Beta / Me.Reynolds
                A2 = A1 ^ 0.8

                ' 71.12 mm is 2.8 in, so the term (2.8 - D in inches, D the pipe bore) reaches
                ' zero at the threshold and only adds to C below it. Example: D = 25.4 mm and
                ' Beta = 0.5 give 0.011 * 0.25 * 1.8 = 0.00495.
                If Me.PipeInternalDiameter * 1000 < 71.12 Then
                    A3 = 0.011 * (0.75 - Me.Beta) * (2.8 - Me.PipeInternalDiameter * 1000 / 25.4)
                Else
                    A3 = 0
                End If

                'Reader-Harris/Gallagher
                Me.C = (0.5961 + 0.0261 * Me.Beta ^ 2 - 0.216 * Me.Beta ^ 8 _
                + 0.000521 * (10 ^ 6 * Me.Beta / Me.Reynolds) ^ 0.7 _
                + (0.0188 + 0.0063 * A2) * Me.Beta ^ 3.5 * (10 ^ 6 / Me.Reynolds) ^ 0.3) _
                + (0 * (1 - 0.11 * A2) * Me.Beta ^ 4 / (1 - Me.Beta ^ 4)) _
                + A3

                ' Y is taken from one of two fits, chosen by pressure ratio, with s the ideal-gas
                ' heat capacity ratio. Example for the upper fit: ratio 0.9, s = 1.4 and Beta =
                ' 0.5 give 1 - 0.0714 * 0.4319 = 0.969.
                If Me.PressureRatio < 0.63 Then
                    Y = 1 - 0.4604 / s - 0.413 / s * Me.Beta ^ 4 + (0.49 + 0.45 * Me.Beta ^ 4) * (Me.PressureRatio / s)
                Else
                    Y = 1 - (1 - Me.PressureRatio) / s * (0.41 + 0.35 * Me.Beta ^ 4)
                End If

                ' Inverts Q = (pi d^2 / 4) * Y * C * sqrt(2 dP / rho) for d. C, Y and dP depend on
                ' d through Beta and Reynolds, so the new bore goes back into the next pass.
                NewValue = ((4 * Volume) / (PI * Me.Y * Me.C) * (InDensity / (2 * Me.PressureDrop)) ^ 0.5) ^ 0.5

                [Error] = Me.OrificeDiameter - NewValue

                ' Writing the bore back is what makes the loop a fixed-point iteration and leaves
                ' the sized result in the property.
                Me.OrificeDiameter = NewValue

                'Loop checks
                IterationCounter += 1
                ' The check comes after the update, so on failure OrificeDiameter keeps the value
                ' from the last pass.
                If IterationCounter >= MaxIterations Then Throw New Exception("Unable to calculate an orifice diameter for the given flow rate")

            Loop Until Abs([Error]) < Tolerance

        Else

            ' A zero flow is replaced by half the feed. That value is only the first guess for
            ' Reynolds; each pass takes the flow of the pass before.
            If MassFlowRate = 0 Then MassFlowRate = Inlet.GetMassFlow * 0.5
            ' Volumetric flow at inlet density; it is the value compared between passes.
            Dim AbsFlow As Double = MassFlowRate / InDensity

            'Iterate for Mass Flow
            Dim A1, A2, A3 As Double
            Do
                ' These are the same Beta, area, drop, Reynolds, C and Y steps as in sizing mode,
                ' but d stays fixed, so only Reynolds changes between passes, through the flow.
                Me.Beta = Me.OrificeDiameter / Me.PipeInternalDiameter
                Me.AOrifice = PI * Me.OrificeDiameter ^ 2 / 4
                Me.PressureDrop = Me.PermanentPressureDrop / (1 - (Me.Beta) ^ 2) 'New Pressure Drop

                Me.Reynolds = (Me.MassFlowRate * OrificeDiameter) / (Me.AOrifice * InViscosity)

                A1 = 19000 * Me.Beta / Me.Reynolds
                A2 = A1 ^ 0.8

                If Me.PipeInternalDiameter * 1000 < 71.12 Then
                    A3 = 0.011 * (0.75 - Me.Beta) * (2.8 - Me.PipeInternalDiameter * 1000 / 25.4)
                Else
                    A3 = 0
                End If

                'Reader-Harris/Gallagher
                Me.C = (0.5961 + 0.0261 * Me.Beta ^ 2 - 0.216 * Me.Beta ^ 8 _
                + 0.000521 * (10 ^ 6 * Me.Beta / Me.Reynolds) ^ 0.7 _
                + (0.0188 + 0.0063 * A2) * Me.Beta ^ 3.5 * (10 ^ 6 / Me.Reynolds) ^ 0.3) _
                + (0 * (1 - 0.11 * A2) * Me.Beta ^ 4 / (1 - Me.Beta ^ 4)) _
                + A3

                If Me.PressureRatio < 0.63 Then
                    Y = 1 - 0.4604 / s - 0.413 / s * Me.Beta ^ 4 + (0.49 + 0.45 * Me.Beta ^ 4) * (Me.PressureRatio / s)
                Else
                    Y = 1 - (1 - Me.PressureRatio) / s * (0.41 + 0.35 * Me.Beta ^ 4)
                End If

                ' This is Q = (pi d^2 / 4) * Y * C * sqrt(2 * dP / rho). Here d is fixed; the
                ' flow feeds Reynolds, and so C, on the next pass, until the flow settles.
                NewValue = (Me.OrificeDiameter ^ 2 / (InDensity / (2 * Me.PressureDrop)) ^ 0.5) * (PI * Me.Y * Me.C) / 4

                [Error] = AbsFlow - NewValue

                AbsFlow = NewValue
                ' Keeping the mass flow in step lets the next pass's Reynolds number use the new
                ' flow.
                MassFlowRate = AbsFlow * InDensity

                'Loop checks
                IterationCounter += 1
                ' As in sizing mode, MassFlowRate keeps the last pass's value when this exception
                ' is raised.
                If IterationCounter >= MaxIterations Then Throw New Exception("Unable to calculate a flow rate for the given orifice diameter")

            Loop Until Abs([Error]) < Tolerance

            MassFlowRate = AbsFlow * InDensity

        End If

        ' Guards the split: outlet 2 gets the feed minus this flow, so it can never be set
        ' negative.
        If MassFlowRate > Inlet.GetMassFlow Then Throw New Exception("Calculated/Specified flow rate is higher than feed flow rate, please adjust parameters")

        'Assign results
        Outlet1.AssignFromPhase(PhaseLabel.Mixture, Inlet, False)
        Outlet1.SetMassFlow(MassFlowRate)
        Outlet1.SetPressure(OutPressure)
        Outlet1.SpecType = StreamSpec.Pressure_and_Enthalpy

        ' Outlet 2 is the remainder: after the copy only its mass flow is changed, to the feed
        ' flow minus outlet 1.
        Outlet2.AssignFromPhase(PhaseLabel.Mixture, Inlet, False)
        Outlet2.SetMassFlow(Inlet.GetMassFlow - MassFlowRate)

    End Sub

#End Region

#Region "Unit Op Functions"

    Public Property InputParameters As New Dictionary(Of String, XFlowsheet.Implementation.DefaultImplementations.Parameter)

    Public Property OutputParameters As New Dictionary(Of String, XFlowsheet.Implementation.DefaultImplementations.Parameter)

    Public Property ConnectionPorts As New List(Of XFlowsheet.Implementation.DefaultImplementations.ConnectionPort)

    ''' <summary>
    ''' Instance initializers run in declaration order, so UOName is already set here; the
    ''' two-argument constructor later replaces this value.
    ''' </summary>
    Public Overrides Property ComponentName As String = UOName

    Public Overrides Property ComponentDescription As String = UODescription

#End Region

#Region "External UO Interface"

    Private Image As SKImage

    ''' <summary>
    ''' This field is excluded from XML and JSON serialization, so saving, CloneXML or CloneJSON
    ''' never writes the open window.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> <System.Xml.Serialization.XmlIgnore> Public editwindow As Editor

    ''' <summary>
    ''' Name and Description return the same fixed texts as GetDisplayName and
    ''' GetDisplayDescription.
    ''' </summary>
    ReadOnly Property Name As String Implements IExternalUnitOperation.Name
        Get
            Return UOName
        End Get
    End Property

    ReadOnly Property Description As String Implements IExternalUnitOperation.Description
        Get
            Return UODescription
        End Get
    End Property

    ''' <summary>
    ''' The type name is ignored; every call returns a new instance from the bare constructor.
    ''' </summary>
    Public Function ReturnInstance(typename As String) As Object Implements IExternalUnitOperation.ReturnInstance
        Return New RestrictionOrifice()
    End Function

    Public Overrides Function GetIconBitmap() As Object
        ' Icons are rendered at 64 by 64 pixels through DrawIcon.
        Return DrawIcon(64, 64).ToBitmap()
    End Function

    Public Overrides Function GetIconBitmapBytes() As Byte()
        Using bmp = DrawIcon(64, 64)
            ' PNG encoding at quality 100; the Using blocks free the image and the encoded data
            ' once the bytes are copied out.
            Using data = bmp.Encode(SKEncodedImageFormat.Png, 100)
                Return data.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Draws the icon on a transparent w by h bitmap at the origin, using the same routine Draw
    ''' uses on the flowsheet.
    ''' </summary>
    Public Function DrawIcon(w As Integer, h As Integer) As SKImage
        Dim bmp As New SKBitmap(w, h, False)
        Dim canvas As New SKCanvas(bmp)
        canvas.Clear(SKColors.Transparent)
        DrawROIcon(canvas, 0F, 0F, w, h)
        Return SKImage.FromBitmap(bmp)
    End Function

    Public Sub Draw(g As Object) Implements IExternalUnitOperation.Draw

        ' The object passed in must be a SkiaSharp SKCanvas; anything else makes DirectCast throw
        ' InvalidCastException.
        Dim canvas = DirectCast(g, SKCanvas)

        ' Draws inside the graphic object's own box, so the icon follows moves and resizes.
        DrawROIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height)

    End Sub

    ''' <summary>
    ''' All sizes are fractions of the box. For 100 by 50 the margin is 2.5, leaving a 95 by 45
    ''' area, a pipe 15.75 high centred at y + 25, and plates 23.6 high that stand out past the
    ''' pipe.
    ''' </summary>
    Private Sub DrawROIcon(canvas As SKCanvas, x As Single, y As Single, w As Integer, h As Integer)

        ' Color palette - metallic pipe-like appearance
        Dim pipeMetal As New SKColor(180, 190, 200)      ' Light metallic body
        Dim pipeDark As New SKColor(70, 80, 90)          ' Darker outline

        ' Calculate basic dimensions - horizontal orientation for orifice plate
        Dim margin As Single = CSng(Math.Min(w, h) * 0.05)
        Dim iconX As Single = x + margin
        Dim iconY As Single = y + margin
        Dim iconWidth As Single = w - 2 * margin
        Dim iconHeight As Single = h - 2 * margin

        ' Orifice plate approach - horizontal pipe with plate
        Dim pipeHeight As Double = iconHeight * 0.35
        Dim centerY As Double = iconY + iconHeight * 0.5

        ' Main pipe body - horizontal cylinder
        Dim pipeRect As New SKRect(iconX, CSng(centerY - pipeHeight * 0.5),
                           iconX + iconWidth, CSng(centerY + pipeHeight * 0.5))

        ' Orifice plate - thin vertical element
        Dim plateThickness As Double = iconWidth * 0.08
        ' 1.5 times the pipe height, so the plates show above and below the pipe.
        Dim plateHeight As Double = pipeHeight * 1.5
        ' The gap between the two plates stands for the bore; the orifice rectangle is 1.2 gaps
        ' wide, so it overlaps the plates' inner edges.
        Dim plateGap As Double = iconWidth * 0.03

        ' Main orifice plate with small gap (restriction)
        Dim plateLeft As New SKRect(CSng(iconX + iconWidth * 0.5 - plateThickness - plateGap * 0.5),
                            CSng(centerY - plateHeight * 0.5),
                            CSng(iconX + iconWidth * 0.5 - plateGap * 0.5),
                            CSng(centerY + plateHeight * 0.5))

        Dim plateRight As New SKRect(CSng(iconX + iconWidth * 0.5 + plateGap * 0.5),
                             CSng(centerY - plateHeight * 0.5),
                             CSng(iconX + iconWidth * 0.5 + plateThickness + plateGap * 0.5),
                             CSng(centerY + plateHeight * 0.5))

        ' Orifice opening (smaller rectangle in center)
        Dim orificeRect As New SKRect(CSng(iconX + iconWidth * 0.5 - plateGap * 0.6),
                              CSng(centerY - plateHeight * 0.45),
                              CSng(iconX + iconWidth * 0.5 + plateGap * 0.6),
                              CSng(centerY + plateHeight * 0.45))

        ' Draw main pipe body
        Using p As New SKPaint
            p.IsAntialias = True
            ' Vertical gradient from opaque at the pipe top to alpha 180 at the bottom; Clamp
            ' holds the end colours past the two points.
            p.Shader = SKShader.CreateLinearGradient(
    New SKPoint(iconX, CSng(centerY - pipeHeight * 0.5)),
    New SKPoint(iconX, CSng(centerY + pipeHeight * 0.5)),
    New SKColor() {pipeMetal.WithAlpha(255), pipeMetal.WithAlpha(180)}, Nothing, SKShaderTileMode.Clamp)
            canvas.DrawRoundRect(pipeRect, 2, 2, p)
        End Using

        ' Add horizontal pipe outline
        Using p As New SKPaint With {
            .Color = pipeDark,
            .Style = SKPaintStyle.Stroke,
            .StrokeWidth = 1.5,
            .IsAntialias = True
        }
            canvas.DrawRoundRect(pipeRect, 2, 2, p)
        End Using

        ' Draw orifice plates
        Using p As New SKPaint With {
            .Color = pipeMetal,
            .Style = SKPaintStyle.Fill,
            .IsAntialias = True
        }
            canvas.DrawRect(plateLeft, p)
            canvas.DrawRect(plateRight, p)
        End Using

        ' Add plate outlines
        Using p As New SKPaint With {
            .Color = pipeDark,
            .Style = SKPaintStyle.Stroke,
            .StrokeWidth = 1.5,
            .IsAntialias = True
        }
            canvas.DrawRect(plateLeft, p)
            canvas.DrawRect(plateRight, p)
        End Using

        ' Draw darker orifice opening (center hole)
        Using p As New SKPaint With {
            .Color = pipeDark,
            .Style = SKPaintStyle.Fill,
            .IsAntialias = True
        }
            ' Drawn last, so the dark hole paints over the plate fill and outlines where they
            ' overlap.
            canvas.DrawRect(orificeRect, p)
        End Using

        ' Add subtle flange indicators on the pipe
        Using p As New SKPaint With {
            .Color = pipeDark,
            .Style = SKPaintStyle.Stroke,
            .StrokeWidth = 1.2,
            .IsAntialias = True
        }
            ' Small tick marks to indicate pipe flanges
            canvas.DrawLine(CSng(iconX + iconWidth * 0.25), CSng(centerY - pipeHeight * 0.5),
                           CSng(iconX + iconWidth * 0.25), CSng(centerY - pipeHeight * 0.8), p)
            ' Ticks sit at one and three quarters of the width and rise from the pipe top by 0.3
            ' pipe heights.
            canvas.DrawLine(CSng(iconX + iconWidth * 0.75), CSng(centerY - pipeHeight * 0.5),
                           CSng(iconX + iconWidth * 0.75), CSng(centerY - pipeHeight * 0.8), p)
        End Using

    End Sub

    ''' <summary>
    ''' The first call creates the ports; later calls only move and rename them to track the
    ''' object's box. The else branch expects both outlets to exist, which holds when the first
    ''' branch made them together.
    ''' </summary>
    Public Sub CreateConnectors() Implements IExternalUnitOperation.CreateConnectors

        If Me.GraphicObject.InputConnectors.Count = 0 Then
            ' Inlet on the left edge at 55% of the height.
            Dim myIC1 As New ConnectionPoint With {
                .IsEnergyConnector = False,
                .Type = ConType.ConIn,
                .Position = New DrawingTools.Point.Point(Me.GraphicObject.X, Me.GraphicObject.Y + 0.55 * Me.GraphicObject.Height),
                .ConnectorName = "Inlet Port 1"
            }
            Me.GraphicObject.InputConnectors.Add(myIC1)
        Else
            Me.GraphicObject.InputConnectors(0).Position = New DrawingTools.Point.Point(Me.GraphicObject.X, Me.GraphicObject.Y + 0.55 * Me.GraphicObject.Height)
            Me.GraphicObject.InputConnectors(0).ConnectorName = "Inlet Port 1"
        End If

        ' Outlets sit on the right edge at 34% and 78% of the height; index 0 is the metered
        ' outlet and index 1 the remainder in Calculate.
        If Me.GraphicObject.OutputConnectors.Count = 0 Then
            'Outlet stream
            Dim myOC1 As New ConnectionPoint With {
                .IsEnergyConnector = False,
                .Type = ConType.ConOut,
                .Position = New DrawingTools.Point.Point(Me.GraphicObject.X + Me.GraphicObject.Width, Me.GraphicObject.Y + 0.34 * Me.GraphicObject.Height),
                .ConnectorName = "Outlet Port 1"
            }
            Me.GraphicObject.OutputConnectors.Add(myOC1)
            Dim myOC2 As New ConnectionPoint With {
                .IsEnergyConnector = False,
                .Type = ConType.ConOut,
                .Position = New DrawingTools.Point.Point(Me.GraphicObject.X + Me.GraphicObject.Width, Me.GraphicObject.Y + 0.78 * Me.GraphicObject.Height),
                .ConnectorName = "Outlet Port 2"
            }
            Me.GraphicObject.OutputConnectors.Add(myOC2)
        Else
            Me.GraphicObject.OutputConnectors(0).Position = New DrawingTools.Point.Point(Me.GraphicObject.X + Me.GraphicObject.Width, Me.GraphicObject.Y + 0.34 * Me.GraphicObject.Height)
            Me.GraphicObject.OutputConnectors(1).Position = New DrawingTools.Point.Point(Me.GraphicObject.X + Me.GraphicObject.Width, Me.GraphicObject.Y + 0.78 * Me.GraphicObject.Height)
            Me.GraphicObject.OutputConnectors(0).ConnectorName = "Outlet Port 1"
            Me.GraphicObject.OutputConnectors(1).ConnectorName = "Outlet Port 2"
        End If

        ' Only material ports are used, so the energy connector is switched off.
        Me.GraphicObject.EnergyConnector.Active = False

    End Sub

    Public Overrides Sub DisplayEditForm()

        ' A new Editor is made both when none exists and when the last one has been disposed.
        If editwindow Is Nothing Then
            editwindow = New Editor With {.SimObject = Me}
        ElseIf editwindow.IsDisposed Then
            editwindow = New Editor With {.SimObject = Me}
        End If

        FlowSheet.DisplayForm(editwindow)

    End Sub

    Public Overrides Sub UpdateEditForm()

        If editwindow IsNot Nothing AndAlso Not editwindow.IsDisposed Then
            ' UpdateInfo touches controls, so a call from another thread is marshalled to the
            ' window's thread with Invoke.
            If editwindow.InvokeRequired Then
                editwindow.Invoke(Sub()
                                      editwindow?.UpdateInfo()
                                  End Sub)
            Else
                editwindow?.UpdateInfo()
            End If
        End If

    End Sub

    Public Overrides Sub CloseEditForm()
        editwindow?.Close()
    End Sub

    Public Overrides Function GetEditingForm() As System.Windows.Forms.Form

        Return Nothing

    End Function

    Public Sub PopulateEditorPanel(ctner As Object) Implements IExternalUnitOperation.PopulateEditorPanel

        Dim layout = DirectCast(ctner, DynamicLayout)

        ' Values are shown in the selected unit system and converted back to SI on edit; the
        ' handlers keep using the unit system read here.
        Dim unitsel = FlowSheet.FlowsheetOptions.SelectedUnitSystem
        Dim nf As String = FlowSheet.FlowsheetOptions.NumberFormat

        Common.CreateAndAddLabelRow(layout, "Calculation Mode")
        Common.CreateAndAddCheckBoxRow(layout, "Sizing Mode: Calculate Orifice Diameter from Mass Flow Rate", Me.SizingMode,
            Sub(sender, e)
                ' Like the text rows below, this requests a recalculation only when the global
                ' setting asks for it.
                Me.SizingMode = sender.Checked.GetValueOrDefault()
                If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then Me.FlowSheet.RequestCalculation(Nothing, False)
            End Sub)

        Common.CreateAndAddLabelRow(layout, "Input Parameters")
        Common.CreateAndAddTextBoxRow(layout, nf, String.Format("Pipe Internal Diameter ({0})", unitsel.diameter), Me.PipeInternalDiameter.ConvertFromSI(unitsel.diameter),
            Sub(sender, e)
                ' Text that is not a valid expression leaves the property unchanged.
                If sender.Text.IsValidDoubleExpression() Then
                    Me.PipeInternalDiameter = sender.Text.ParseExpressionToDouble().ConvertToSI(unitsel.diameter)
                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then Me.FlowSheet.RequestCalculation(Nothing, False)
                End If
            End Sub
        )
        Common.CreateAndAddTextBoxRow(layout, nf, String.Format("Orifice Diameter ({0})", unitsel.diameter), Me.OrificeDiameter.ConvertFromSI(unitsel.diameter),
            Sub(sender, e)
                If sender.Text.IsValidDoubleExpression() Then
                    Me.OrificeDiameter = sender.Text.ParseExpressionToDouble().ConvertToSI(unitsel.diameter)
                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then Me.FlowSheet.RequestCalculation(Nothing, False)
                End If
            End Sub
        )
        Common.CreateAndAddTextBoxRow(layout, nf, String.Format("Permanent Pressure Drop ({0})", unitsel.deltaP), Me.PermanentPressureDrop.ConvertFromSI(unitsel.deltaP),
            Sub(sender, e)
                If sender.Text.IsValidDoubleExpression() Then
                    Me.PermanentPressureDrop = sender.Text.ParseExpressionToDouble().ConvertToSI(unitsel.deltaP)
                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then Me.FlowSheet.RequestCalculation(Nothing, False)
                End If
            End Sub
        )
        Common.CreateAndAddTextBoxRow(layout, nf, String.Format("Mass Flow Rate ({0})", unitsel.massflow), Me.MassFlowRate.ConvertFromSI(unitsel.massflow),
            Sub(sender, e)
                If sender.Text.IsValidDoubleExpression() Then
                    Me.MassFlowRate = sender.Text.ParseExpressionToDouble().ConvertToSI(unitsel.massflow)
                    If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then Me.FlowSheet.RequestCalculation(Nothing, False)
                End If
            End Sub
        )

        Common.CreateAndAddLabelRow(layout, "Output Parameters")
        ' These labels take their text from the results held when the panel is built.
        Common.CreateAndAddTwoLabelsRow(layout, "Orifice Pressure Drop", $"{Me.PressureDrop.ConvertFromSI(unitsel.deltaP).ToString(nf)} {unitsel.deltaP}")
        Common.CreateAndAddTwoLabelsRow(layout, "Orifice Area", $"{Me.AOrifice.ConvertFromSI(unitsel.area).ToString(nf)} {unitsel.area}")
        Common.CreateAndAddTwoLabelsRow(layout, "Beta (d/D)", Me.Beta.ToString(nf))
        Common.CreateAndAddTwoLabelsRow(layout, "Discharge Coefficient (C)", Me.C.ToString(nf))
        Common.CreateAndAddTwoLabelsRow(layout, "Expansion Factor (Y)", Me.Y.ToString(nf))
        Common.CreateAndAddTwoLabelsRow(layout, "Reynolds Number", Me.Reynolds.ToString(nf))

    End Sub

#End Region

#Region "Property Packages"

    Public Overrides Function GetProperties(proptype As PropertyType) As String()

        Select Case proptype
            ' The read lists return all ten names, inputs and results; WR returns only the four
            ' inputs SetPropertyValue accepts. Other types get Nothing.
            Case PropertyType.ALL, PropertyType.RW, PropertyType.RO

                Return {"Orifice Pressure Drop", "Permanent Pressure Drop", "Pipe Internal Diameter", "Orifice Diameter", "Orifice Area", "Mass Flow Rate", "Beta", "C", "Y", "Reynolds Number"}

            Case PropertyType.WR

                Return {"Permanent Pressure Drop", "Pipe Internal Diameter", "Orifice Diameter", "Mass Flow Rate"}

        End Select

        Return Nothing

    End Function

    Public Overrides Function GetPropertyValue(prop As String, Optional su As IUnitsOfMeasure = Nothing) As Object

        ' Without a unit system, the SI system is used for conversion.
        If su Is Nothing Then su = New SharedClasses.SystemsOfUnits.SI

        Select Case prop

            Case "Orifice Pressure Drop"
                Return PressureDrop.ConvertFromSI(su.deltaP)
            Case "Permanent Pressure Drop"
                Return PermanentPressureDrop.ConvertFromSI(su.deltaP)
            Case "Pipe Internal Diameter"
                Return PipeInternalDiameter.ConvertFromSI(su.diameter)
            Case "Orifice Diameter"
                Return OrificeDiameter.ConvertFromSI(su.diameter)
            Case "Orifice Area"
                Return AOrifice.ConvertFromSI(su.area)
            Case "Mass Flow Rate"
                Return MassFlowRate.ConvertFromSI(su.massflow)
            ' Beta, C, Y and Reynolds are dimensionless and returned unconverted; an unknown name
            ' gives Nothing.
            Case "Beta"
                Return Beta
            Case "C"
                Return C
            Case "Y"
                Return Y
            Case "Reynolds Number"
                Return Reynolds

        End Select

        Return Nothing

    End Function

    Public Overrides Function GetPropertyUnit(prop As String, Optional su As IUnitsOfMeasure = Nothing) As String

        If su Is Nothing Then su = New SharedClasses.SystemsOfUnits.SI

        Select Case prop

            Case "Orifice Pressure Drop"
                Return su.deltaP
            Case "Permanent Pressure Drop"
                Return su.deltaP
            Case "Pipe Internal Diameter"
                Return su.diameter
            Case "Orifice Diameter"
                Return su.diameter
            Case "Orifice Area"
                Return su.area
            Case "Mass Flow Rate"
                Return su.massflow
            ' Dimensionless and unknown properties have an empty unit.
            Case Else
                Return ""
        End Select

    End Function

    Public Overrides Function SetPropertyValue(prop As String, propval As Object, Optional su As IUnitsOfMeasure = Nothing) As Boolean

        If su Is Nothing Then su = New SharedClasses.SystemsOfUnits.SI

        Select Case prop

            Case "Permanent Pressure Drop"
                Me.PermanentPressureDrop = Convert.ToDouble(propval).ConvertToSI(su.deltaP)

            Case "Pipe Internal Diameter"
                Me.PipeInternalDiameter = Convert.ToDouble(propval).ConvertToSI(su.diameter)

            Case "Orifice Diameter"
                Me.OrificeDiameter = Convert.ToDouble(propval).ConvertToSI(su.diameter)

            Case "Mass Flow Rate"
                Me.MassFlowRate = Convert.ToDouble(propval).ConvertToSI(su.massflow)

        End Select

        Return True

    End Function

#End Region

End Class
