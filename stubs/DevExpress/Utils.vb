' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' Shared settings objects: appearance, image options, look and feel, and the enums the designers set.

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Center
    End Enum

    Public Enum GroupElementLocation
        [Default]
        BeforeText
    End Enum

    ''' <summary>
    ''' Colours and font of a control part. Given an owner control, a font and an opaque back colour
    ''' are passed on to it; without one (captions, tab headers) the values are only kept.
    ''' </summary>
    Public Class AppearanceObject
        Private ReadOnly mOwner As Control
        Private mFont As Font
        Private mBackColor As Color

        Public Sub New(Optional owner As Control = Nothing)
            mOwner = owner
        End Sub

        Public Property Font As Font
            Get
                Return mFont
            End Get
            Set(value As Font)
                mFont = value
                If mOwner IsNot Nothing Then mOwner.Font = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return mBackColor
            End Get
            Set(value As Color)
                mBackColor = value
                ' WinForms text boxes refuse transparent back colours.
                If mOwner IsNot Nothing AndAlso value.A = 255 Then mOwner.BackColor = value
            End Set
        End Property

        Public Property BackColor2 As Color
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    ''' <summary>Images of a button, bar item or group caption: kept, not drawn.</summary>
    Public Class ImageOptions
        Public Property Image As Image
        Public Property SvgImage As Svg.SvgImage
        Public Property SvgImageSize As Size
        Public Property Location As GroupElementLocation
        Public ReadOnly Property ImageUri As New DxImageUri()
    End Class

    Public Class DxImageUri
        Public Property Uri As String
    End Class

End Namespace

Namespace DevExpress.Utils.Svg

    ''' <summary>A vector image from the form resources; never drawn.</summary>
    Public Class SvgImage
    End Class

End Namespace

Namespace DevExpress.Utils.Behaviors

    ''' <summary>Holds no behaviours: the forms attach none.</summary>
    Public Class BehaviorManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    ''' <summary>Skin settings: kept, the controls draw in the system style.</summary>
    Public Class UserLookAndFeel
        Public Property SkinName As String
        Public Property UseDefaultLookAndFeel As Boolean = True
    End Class

End Namespace
