' UnitOpEditorForm: the dockable Windows Forms editor of the VB unit operations (018, 024), laid out as the
' C# editors (012-016, 022): General Info, then Parameters, Results and Connections tabs of
' Parameter | Value | Unit grids. One definition, compiled into each VB project (linked source); each
' editor fills the rows (FillRows) and takes the edits (SetValue) of its SimObject.
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking
Imports WELNOLIO.Interfaces
Imports WELNOLIO.UnitOperations.UnitOperations

''' <summary>
''' Derived editors only add rows in FillRows and apply edits in SetValue. The name in a row's first
''' cell is the key passed back to SetValue, so names added in FillRows must match the ones SetValue
''' checks.
''' </summary>
Public MustInherit Class UnitOpEditorForm(Of T As UnitOpBaseClass)

    Inherits DockContent

    ''' <summary>The unit operation shown; set before the form loads.</summary>
    Public SimObject As T

    ''' <summary>
    ''' Stays False while the grids are rebuilt, so CellValueChanged events raised by filling rows
    ''' are not sent to SetValue as edits.
    ''' </summary>
    Protected Loaded As Boolean = False

    ''' <summary>Adds the rows of gridInput (AddInput) and gridOutput (AddResult).</summary>
    Protected MustOverride Sub FillRows()

    ''' <summary>Takes the text typed (or picked) in the value cell of the input row with this name.</summary>
    Protected MustOverride Sub SetValue(name As String, value As String)

    ''' <summary>
    ''' Read from the flowsheet on every access, so a change of unit system shows at the next
    ''' UpdateInfo.
    ''' </summary>
    Protected ReadOnly Property Units As IUnitsOfMeasure
        Get
            Return SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ShowHint = GlobalSettings.Settings.DefaultEditFormLocation
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        UpdateInfo()
    End Sub

    ''' <summary>Rebuilds the whole editor from the unit operation.</summary>
    Public Sub UpdateInfo()
        Loaded = False
        Dim obj = SimObject
        Text = obj.GraphicObject.Tag & " (" & obj.GetDisplayName() & ")"
        lblTag.Text = obj.GraphicObject.Tag
        ' A calculated object shows that status even if ErrorMessage is set; the error shows only
        ' when Calculated is false.
        If obj.Calculated Then
            lblStatus.Text = "Calculated (" & obj.LastUpdated.ToString() & ")"
            lblStatus.ForeColor = System.Drawing.Color.Blue
        ElseIf obj.ErrorMessage <> "" Then
            lblStatus.Text = "Error (" & obj.ErrorMessage & ")"
            lblStatus.ForeColor = System.Drawing.Color.Red
        Else
            lblStatus.Text = "Not calculated"
            lblStatus.ForeColor = System.Drawing.Color.Black
        End If
        ' Input ports show the object attached from, output ports the object attached to;
        ' unattached ports get an empty cell.
        gridConnections.Rows.Clear()
        For Each cp In obj.GraphicObject.InputConnectors
            gridConnections.Rows.Add(cp.ConnectorName, If(cp.IsAttached, cp.AttachedConnector.AttachedFrom.Tag, ""))
        Next
        For Each cp In obj.GraphicObject.OutputConnectors
            gridConnections.Rows.Add(cp.ConnectorName, If(cp.IsAttached, cp.AttachedConnector.AttachedTo.Tag, ""))
        Next
        ' The grids are cleared first because FillRows only appends rows.
        gridInput.Rows.Clear()
        gridOutput.Rows.Clear()
        FillRows()
        Loaded = True
    End Sub

    ''' <summary>Numbers in the flowsheet's number format, small ones in exponent form.</summary>
    Protected Function Format(v As Object) As String
        If TypeOf v Is Double Then
            Dim d = CDbl(v)
            ' Non-zero values below 0.001 in magnitude use exponent form, e.g. 0.0005 gives
            ' "5.000E-004"; zero and larger values use the flowsheet's NumberFormat.
            Return If(d <> 0 AndAlso Math.Abs(d) < 0.001, d.ToString("E3"), d.ToString(SimObject.FlowSheet.FlowsheetOptions.NumberFormat))
        End If
        ' Anything that is not a Double, integers included, is shown with ToString, and Nothing as
        ' an empty string.
        Return If(v Is Nothing, "", v.ToString())
    End Function

    ''' <summary>An editable row; with options the value is picked from a list.</summary>
    Protected Sub AddInput(name As String, value As String, unit As String, Optional options As IEnumerable(Of String) = Nothing)
        ' The three cells follow NewGrid's columns: name, value (text or combo) and unit.
        Dim row As New DataGridViewRow
        row.Cells.Add(New DataGridViewTextBoxCell With {.Value = name})
        If options Is Nothing Then
            row.Cells.Add(New DataGridViewTextBoxCell With {.Value = value})
        Else
            Dim cb As New DataGridViewComboBoxCell
            cb.Items.AddRange(options.ToArray())
            cb.Value = value
            row.Cells.Add(cb)
        End If
        row.Cells.Add(New DataGridViewTextBoxCell With {.Value = unit})
        gridInput.Rows.Add(row)
    End Sub

    Protected Sub AddResult(name As String, value As String, unit As String)
        gridOutput.Rows.Add(name, value, unit)
    End Sub

    ''' <summary>The value cell of the input row with this name.</summary>
    Protected Function InputValue(name As String) As String
        ' First throws if no row has this name, so callers may only ask for rows FillRows added.
        Dim row = gridInput.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = name)
        Return If(row.Cells(1).Value, "").ToString()
    End Function

    Private Sub gridInput_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles gridInput.CellValueChanged
        ' Skips edits made while rebuilding, edits in the name or unit columns, and header events
        ' (negative row index).
        If Not Loaded OrElse e.ColumnIndex <> 1 OrElse e.RowIndex < 0 Then Return
        Dim row = gridInput.Rows(e.RowIndex)
        SetValue(CStr(row.Cells(0).Value), If(row.Cells(1).Value, "").ToString())
        ' The solver runs after this event has finished, since the editor is rebuilt after it.
        If GlobalSettings.Settings.CallSolverOnEditorPropertyChanged Then
            ' BeginInvoke posts the work to the message loop, so the calculation and rebuild run
            ' after this handler returns.
            BeginInvoke(New MethodInvoker(Sub()
                                              SimObject.FlowSheet.RequestCalculation(Nothing, False)
                                              ' The form may be closed before the posted call
                                              ' runs, so the rebuild is skipped if it is disposed.
                                              If Not IsDisposed Then UpdateInfo()
                                          End Sub))
        End If
    End Sub

    Private Sub gridInput_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles gridInput.CurrentCellDirtyStateChanged
        ' Committing at once makes a combo pick raise CellValueChanged right away, instead of only
        ' when the cell loses focus.
        If gridInput.IsCurrentCellDirty AndAlso TypeOf gridInput.CurrentCell Is DataGridViewComboBoxCell Then gridInput.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub gridInput_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles gridInput.DataError
        ' Cancelling stops the grid's default error dialog for value cells it cannot format or
        ' commit.
        e.Cancel = True
    End Sub

#Region "Designer-generated code (UI)"

    Private GroupBox5 As GroupBox
    Private lblTag, lblStatus, Label11, Label12 As Label
    Private tabControl1 As TabControl
    Private tabPageParams, tabPageResults, tabPageConnections As TabPage
    ''' <summary>
    ''' WithEvents is needed for the Handles clauses of the gridInput handlers above.
    ''' </summary>
    Protected WithEvents gridInput As DataGridView
    Protected gridOutput, gridConnections As DataGridView

    Private Sub InitializeComponent()
        GroupBox5 = New GroupBox With {.Text = "General Info", .Location = New System.Drawing.Point(10, 6), .Size = New System.Drawing.Size(460, 72),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Label11 = New Label With {.Text = "Object", .AutoSize = True, .Location = New System.Drawing.Point(9, 22)}
        Label12 = New Label With {.Text = "Status", .AutoSize = True, .Location = New System.Drawing.Point(9, 47)}
        lblTag = New Label With {.AutoSize = True, .Location = New System.Drawing.Point(133, 22)}
        lblStatus = New Label With {.AutoSize = True, .Location = New System.Drawing.Point(133, 47)}
        GroupBox5.Controls.AddRange({lblTag, lblStatus, Label12, Label11})

        gridInput = NewGrid("gridInput", "Parameter")
        gridInput.Columns(0).ReadOnly = True
        gridInput.Columns(2).ReadOnly = True
        gridOutput = NewGrid("gridOutput", "Property")
        gridOutput.ReadOnly = True
        gridConnections = NewGrid("gridConnections", "Port")
        gridConnections.Columns.RemoveAt(2)
        gridConnections.Columns(1).HeaderText = "Connected Object"
        gridConnections.ReadOnly = True

        tabPageParams = New TabPage With {.Text = "Parameters"}
        tabPageParams.Controls.Add(gridInput)
        tabPageResults = New TabPage With {.Text = "Results"}
        tabPageResults.Controls.Add(gridOutput)
        tabPageConnections = New TabPage With {.Text = "Connections"}
        tabPageConnections.Controls.Add(gridConnections)
        tabControl1 = New TabControl With {.Name = "tabControl1", .Location = New System.Drawing.Point(10, 84), .Size = New System.Drawing.Size(460, 476),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        tabControl1.Controls.AddRange({tabPageParams, tabPageResults, tabPageConnections})

        SuspendLayout()
        ClientSize = New System.Drawing.Size(480, 570)
        Controls.Add(tabControl1)
        Controls.Add(GroupBox5)
        DockAreas = DockAreas.Float Or DockAreas.DockLeft Or DockAreas.DockRight
        ResumeLayout(False)
    End Sub

    Private Shared Function NewGrid(name As String, firstHeader As String) As DataGridView
        ' All three grids share this setup; the connections grid then drops the unit column.
        Dim g As New DataGridView With {.Name = name, .Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.CellSelect,
            .BackgroundColor = System.Drawing.SystemColors.Window, .BorderStyle = BorderStyle.None,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        g.RowTemplate.Height = 22
        g.Columns.Add("colName", firstHeader)
        g.Columns.Add("colValue", "Value")
        g.Columns.Add("colUnit", "Unit")
        ' The fill weights split the width 55:25:20 between name, value and unit.
        g.Columns(0).FillWeight = 55
        g.Columns(1).FillWeight = 25
        g.Columns(2).FillWeight = 20
        Return g
    End Function

#End Region

End Class
