Imports System.IO
Imports System.Reflection
Imports Python.Runtime

''' <summary>
''' Calls ThermoPack (the Python package thermopack, in the ThermoPack folder beside this assembly) through
''' Python.NET: the component string from the stream's compounds, the equation of state, and per phase the
''' fugacity coefficients, enthalpy, entropy (J/mol, J/(mol K); "dep": the residual part) and Z.
''' </summary>
Public Class ThermoPackFunctions

    Private Shared Identifiers As Dictionary(Of String, String)

    Private eos As PyObject

    Private eosKey As String = ""

    ''' <summary>
    ''' ThermoPack's identifiers of the stream's compounds, comma-separated (e.g. "C1,C2,C3"); a compound with
    ''' no identifier leaves its item empty.
    ''' </summary>
    Public Function GetCstring(ByVal ppName As String, ByVal model As TPModel, ByVal ms As WELNOLIO.Thermodynamics.Streams.MaterialStream) As String

        If Identifiers Is Nothing Then Identifiers = Table().ToDictionary(Function(row) row(0).ToLower(), Function(row) row(2))

        Return String.Join(",", ms.Phases(0).Compounds.Keys.Select(Function(n) If(Identifiers.ContainsKey(n.ToLower()), Identifiers(n.ToLower()), "")))

    End Function

    ''' <summary>
    ''' The compound table shipped with the package: rows of name, CAS number and ThermoPack identifier.
    ''' </summary>
    Public Shared Function Table() As List(Of String())
        Dim rows As New List(Of String())
        Using sr As New StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("WELNOLIO.Extensions.PropertyPackages.ThermoPack.ThermoPackFluidIdentifiers.txt"))
            sr.ReadLine()
            While Not sr.EndOfStream
                rows.Add(sr.ReadLine().Split(vbTab))
            End While
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Creates the model (thermopack.cubic.PengRobinson78 or SoaveRedlichKwong) for the components, unless the
    ''' same one is already there.
    ''' </summary>
    Public Sub InitializeEOS(ByVal model As TPModel, ByVal cstring As String)

        If eos IsNot Nothing AndAlso eosKey = model.ToString() & "|" & cstring Then Exit Sub

        ' A compound without an identifier: no model (SupportsComponent says so; a calculation throws).
        eos = Nothing
        eosKey = ""
        If cstring.Split(","c).Contains("") Then Exit Sub

        WELNOLIO.GlobalSettings.Settings.InitializePythonEnvironment("")

        Using Py.GIL()
            Dim sys = Py.Import("sys")
            Dim path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ThermoPack")
            If Not sys.GetAttr("path").InvokeMethod("__contains__", New PyString(path)).IsTrue() Then
                sys.GetAttr("path").InvokeMethod("append", New PyString(path))
            End If
            eos = Py.Import("thermopack.cubic").InvokeMethod(model.ToString(), New PyString(cstring))
        End Using

        eosKey = model.ToString() & "|" & cstring

    End Sub

    ''' <summary>
    ''' "enthalpy", "enthalpydep", "entropy", "entropydep" or "z" of the phase ("L" or "V") of composition Vx.
    ''' </summary>
    Public Function CalcProp(ByVal prop As String, ByVal Vx As Array, ByVal T As Double, ByVal P As Double, ByVal phase As String) As Double

        RequireModel()
        Using Py.GIL()
            Dim args = Arguments(Vx, T, P, phase)
            Dim kw As New PyDict()
            Dim name As String
            Select Case prop
                Case "enthalpy", "enthalpydep"
                    name = "enthalpy"
                Case "entropy", "entropydep"
                    name = "entropy"
                Case "z"
                    name = "zfac"
                Case Else
                    Throw New ArgumentException("ThermoPack: unknown property " & prop)
            End Select
            If prop.EndsWith("dep") Then kw("residual") = PyObject.FromManagedObject(True)
            Return eos.InvokeMethod(name, New PyTuple(args), kw).GetItem(0).As(Of Double)()
        End Using

    End Function

    ''' <summary>
    ''' Fugacity coefficients of the phase ("L" or "V") of composition Vx.
    ''' </summary>
    Public Function CalcFugacity(ByVal Vx As Array, ByVal T As Double, ByVal P As Double, ByVal phase As String) As Double()

        RequireModel()
        Using Py.GIL()
            Dim lnphi = eos.InvokeMethod("thermo", Arguments(Vx, T, P, phase)).GetItem(0)
            Return Enumerable.Range(0, Vx.Length).Select(Function(i) Math.Exp(lnphi.GetItem(i).As(Of Double)())).ToArray()
        End Using

    End Function

    ''' <summary>
    ''' No model (a compound without an identifier): thrown before Python is touched, which may not be started yet.
    ''' </summary>
    Private Sub RequireModel()
        If eos Is Nothing Then Throw New InvalidOperationException("ThermoPack: a compound of the stream has no ThermoPack identifier.")
    End Sub

    Private Function Arguments(ByVal Vx As Array, ByVal T As Double, ByVal P As Double, ByVal phase As String) As PyObject()
        Dim x As New PyList(Vx.Cast(Of Double)().Select(Function(v) CType(New PyFloat(v), PyObject)).ToArray())
        Return {New PyFloat(T), New PyFloat(P), x, eos.GetAttr(If(phase = "L", "LIQPH", "VAPPH"))}
    End Function

End Class
