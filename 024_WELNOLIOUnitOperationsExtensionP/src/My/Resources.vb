Namespace My.Resources

    ''' <summary>
    ''' The icons embedded from the Resources folder (blank placeholders for the missing originals).
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The resource name is built as
        ''' "WELNOLIO.UnitOperations.ExtensionPack.Resources.&lt;name&gt;.png", so the file must be
        ''' embedded under exactly that name.
        ''' </summary>
        Private Function Load(name As String) As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.ExtensionPack.Resources." & name & ".png"))
        End Function

        ''' <summary>
        ''' Each read decodes the stream again and returns a new Bitmap; nothing is cached here.
        ''' </summary>
        Friend ReadOnly Property switch_energy As System.Drawing.Bitmap
            Get
                Return Load("switch_energy")
            End Get
        End Property

        Friend ReadOnly Property thermoprops As System.Drawing.Bitmap
            Get
                Return Load("thermoprops")
            End Get
        End Property

        Friend ReadOnly Property msmapper As System.Drawing.Bitmap
            Get
                Return Load("msmapper")
            End Get
        End Property

    End Module

End Namespace
