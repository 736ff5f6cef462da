Imports System.IO
Imports System.Reflection
Imports DevExpress.Utils.Svg

''' <summary>
''' The images and the public key embedded in the program, each under its file name.
''' </summary>
Friend NotInheritable Class EmbeddedResources

    ''' <summary>
    ''' Resource names are bare file names, so GetManifestResourceStream finds a resource only if it
    ''' was embedded under exactly that name; otherwise it returns Nothing and the property that
    ''' asked for it fails.
    ''' </summary>
    Private Shared Function GetStream(ByVal name As String) As Stream
        Return Assembly.GetExecutingAssembly().GetManifestResourceStream(name)
    End Function

    Friend Shared ReadOnly Property web_merce_96 As Image
        Get
            ' Each access decodes a new Image from a new stream, and that stream is left open
            ' because Image.FromStream needs it while the image is in use; the caller owns the
            ' result.
            Return Image.FromStream(GetStream("web_merce_96.png"))
        End Get
    End Property

    Friend Shared ReadOnly Property menu_reset_48 As Image
        Get
            Return Image.FromStream(GetStream("menu_reset_48.png"))
        End Get
    End Property

    Friend Shared ReadOnly Property basic_triangle_right_solid As SvgImage
        Get
            Return New SvgImage(GetStream("basic_triangle_right_solid.svg"))
        End Get
    End Property

    Friend Shared ReadOnly Property width_96x96 As SvgImage
        Get
            Return New SvgImage(GetStream("width_96x96.svg"))
        End Get
    End Property

    ''' <summary>
    ''' The PEM text of the licence's public key.
    ''' </summary>
    Friend Shared Function secure_pubkey() As Byte()
        Using stream As Stream = GetStream("secure_pubkey.pem"), buffer As New MemoryStream()
            stream.CopyTo(buffer)
            ' The bytes come back exactly as stored, so the PEM text is still in the file's
            ' encoding and the caller has to decode it.
            Return buffer.ToArray()
        End Using
    End Function

    Friend Shared Function GetPublicKeyBytes() As Byte()
        Return secure_pubkey()
    End Function

End Class
