' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' Bar items and the ribbon: the ribbon is a ToolStrip of its pages' item links, the status bar a StatusStrip.

Imports DevExpress.Utils

Namespace DevExpress.XtraBars

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    ''' <summary>
    ''' A bar item, shown as a ToolStripButton (a BarStaticItem as a status label). Caption and
    ''' Enabled are those of that strip item; clicking it while enabled raises ItemClick.
    ''' </summary>
    Public Class BarItem
        Private ReadOnly mLink As ToolStripItem

        Public Event ItemClick(sender As Object, e As ItemClickEventArgs)

        Public Sub New()
            mLink = If(TypeOf Me Is BarStaticItem, New ToolStripStatusLabel(), DirectCast(New ToolStripButton(), ToolStripItem))
            AddHandler mLink.Click, AddressOf LinkClicked
        End Sub

        Public Property Id As Integer
        Public Property Name As String
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Property Caption As String
            Get
                Return mLink.Text
            End Get
            Set(value As String)
                mLink.Text = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return mLink.Enabled
            End Get
            Set(value As Boolean)
                mLink.Enabled = value
            End Set
        End Property

        Friend ReadOnly Property Link As ToolStripItem
            Get
                Return mLink
            End Get
        End Property

        Private Sub LinkClicked(sender As Object, e As EventArgs)
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem
    End Class

End Namespace

Namespace DevExpress.XtraBars.Ribbon

    Public Enum RibbonControlStyle
        [Default]
        Office2013
    End Enum

    Public Enum RibbonQuickAccessToolbarLocation
        [Default]
        Hidden
    End Enum

    ''' <summary>
    ''' A ToolStrip docked at the top. At EndInit it shows, page by page, each group's caption and
    ''' item links between separators, and fills its StatusBar with that bar's item links.
    ''' </summary>
    Public Class RibbonControl
        Inherits ToolStrip
        Implements ISupportInitialize

        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem()
        Public ReadOnly Property SearchEditItem As New BarItem()
        ''' <summary>Every bar item of the form; only the linked ones are shown.</summary>
        Public Shadows ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property Pages As New List(Of RibbonPage)
        Public Property MaxItemId As Integer
        Public Property RibbonStyle As RibbonControlStyle
        Public Property ShowApplicationButton As DefaultBoolean
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property StatusBar As RibbonStatusBar

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            MyBase.Items.Clear()
            For Each group In Pages.SelectMany(Function(p) p.Groups)
                If MyBase.Items.Count > 0 Then MyBase.Items.Add(New ToolStripSeparator())
                MyBase.Items.Add(New ToolStripLabel(group.Text) With {.ForeColor = SystemColors.GrayText})
                For Each item In group.ItemLinks
                    MyBase.Items.Add(item.Link)
                Next
            Next
            If StatusBar IsNot Nothing Then
                For Each item In StatusBar.ItemLinks
                    StatusBar.Items.Add(item.Link)
                Next
                ' Docked before the grid fills the rest of the form.
                StatusBar.SendToBack()
            End If
        End Sub
    End Class

    Public Class RibbonPage
        Public Property Name As String
        Public Property Text As String
        Public Property MergeOrder As Integer
        Public ReadOnly Property Groups As New List(Of RibbonPageGroup)
    End Class

    Public Class RibbonPageGroup
        Public Property Name As String
        Public Property Text As String
        Public Property AllowTextClipping As Boolean = True
        Public Property CaptionButtonVisible As DefaultBoolean
        Public ReadOnly Property ItemLinks As New List(Of BarItem)
    End Class

    Public Class RibbonStatusBar
        Inherits StatusStrip

        Public Property Ribbon As RibbonControl
        Public ReadOnly Property ItemLinks As New List(Of BarItem)
    End Class

End Namespace
