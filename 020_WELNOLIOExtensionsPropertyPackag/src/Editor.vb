Imports System.Windows.Forms

''' <summary>
''' The ThermoPack packages' editor: the models offered and the compounds ThermoPack knows, with their CAS
''' numbers and ThermoPack identifiers (a compound missing here is not supported).
''' </summary>
Public Class Editor

    Inherits Form

    Public Sub New()

        Text = "ThermoPack Property Package"
        Width = 520
        Height = 480

        Dim info As New Label With {
            .Dock = DockStyle.Top,
            .Height = 48,
            .Padding = New Padding(6),
            .Text = "Models: " & String.Join(", ", [Enum].GetNames(GetType(TPModel))) & vbCrLf &
                    "Compounds and their ThermoPack identifiers:"
        }

        Dim grid As New DataGridView With {
            .Dock = DockStyle.Fill,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .RowHeadersVisible = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        }
        For Each h In {"Compound", "CAS Number", "ThermoPack ID"}
            grid.Columns.Add(h, h)
        Next
        For Each row In ThermoPackFunctions.Table()
            grid.Rows.Add(row(0), row(1), row(2))
        Next

        Controls.Add(grid)
        Controls.Add(info)

    End Sub

End Class
