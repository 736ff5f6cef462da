' Stand-in for the DevExpress WinForms editors: XtraForm, XtraMessageBox, LabelControl and SimpleButton as plain WinForms controls.
Namespace DevExpress.XtraEditors

    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property IconOptions As FormIconOptions

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub
    End Class

    Public NotInheritable Class FormIconOptions
        Private ReadOnly _form As Form

        Friend Sub New(form As Form)
            _form = form
        End Sub

        Public Property Icon As Icon
            Get
                Return _form.Icon
            End Get
            Set(value As Icon)
                _form.Icon = value
            End Set
        End Property
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            ' Shows the plain WinForms MessageBox, unlike DevExpress, whose XtraMessageBox draws
            ' its own skinned dialog.
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

    ''' <summary>Font and BackColor go straight to the owning control.</summary>
    Public NotInheritable Class AppearanceObject
        Private ReadOnly _owner As Control

        Public ReadOnly Property Options As New AppearanceOptions()

        Friend Sub New(owner As Control)
            _owner = owner
        End Sub

        Public Property Font As Font
            Get
                Return _owner.Font
            End Get
            Set(value As Font)
                _owner.Font = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _owner.BackColor
            End Get
            Set(value As Color)
                _owner.BackColor = value
            End Set
        End Property
    End Class

    Public NotInheritable Class AppearanceOptions
        ''' <summary>
        ''' Both flags are only held and nothing reads them here, whereas in DevExpress an
        ''' appearance setting takes effect only while its Use flag is on.
        ''' </summary>
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
    End Class

    Public Class LabelControl
        Inherits Label

        ''' <summary>
        ''' Only held: the label never parses tags, unlike the DevExpress LabelControl, which
        ''' renders HTML-like formatting while this is True.
        ''' </summary>
        Public Property AllowHtmlString As Boolean
        Public Property StyleController As Object
        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub New()
            Appearance = New AppearanceObject(Me)
            AutoSize = True
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Property StyleController As Object
        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property ImageOptions As SimpleButtonImageOptions

        Public Sub New()
            Appearance = New AppearanceObject(Me)
            ImageOptions = New SimpleButtonImageOptions(Me)
        End Sub
    End Class

    Public NotInheritable Class SimpleButtonImageOptions
        Private ReadOnly _button As Button

        ''' <summary>Held only; the stand-in does not draw SVG.</summary>
        Public Property SvgImage As Utils.Svg.SvgImage

        Friend Sub New(button As Button)
            _button = button
        End Sub

        Public Property Image As Image
            Get
                Return _button.Image
            End Get
            Set(value As Image)
                _button.Image = value
            End Set
        End Property
    End Class

End Namespace
