' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' The layout control: places each item's control in the item's cell with its caption before it.

Imports DevExpress.Utils

Namespace DevExpress.XtraLayout

    Public Class BaseLayoutItem
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Text As String
        ''' <summary>Position and size of the item's cell inside the root group.</summary>
        Public Property Location As Point
        Public Property Size As Size
        ''' <summary>Size of the caption area before the control.</summary>
        Public Property TextSize As Size
        Public Property TextVisible As Boolean = True

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control
        Public Property ControlAlignment As ContentAlignment
        Public Property CustomizationFormText As String
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem

        Public Property AllowHotTrack As Boolean
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property EnableIndentsWithoutBorders As DefaultBoolean
        Public Property GroupBordersVisible As Boolean = True
    End Class

    ''' <summary>
    ''' A panel that, once initialised, puts every control item of Root in its cell: a 10-pixel
    ''' margin round the root, 2 pixels round each cell, the caption (TextSize wide, then 4 pixels)
    ''' on the left and the control filling the rest.
    ''' </summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Public Property Root As LayoutControlGroup

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If Root Is Nothing Then Return
            For Each item In Root.Items.OfType(Of LayoutControlItem)()
                If item.Control Is Nothing Then Continue For
                Dim x As Integer = 12 + item.Location.X
                Dim y As Integer = 12 + item.Location.Y
                Dim captionWidth As Integer = If(item.TextVisible, item.TextSize.Width + 4, 0)
                item.Control.SetBounds(x + captionWidth, y, item.Size.Width - 4 - captionWidth, item.Size.Height - 4)
                If item.TextVisible Then
                    Controls.Add(New Label With {.Text = item.Text, .AutoSize = True, .Location = New Point(x, y + 3)})
                End If
            Next
        End Sub
    End Class

End Namespace
