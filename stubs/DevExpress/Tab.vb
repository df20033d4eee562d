' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' The tab control, on a WinForms TabControl.

Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraTab

    Public Enum TabHeaderLocation
        Top
    End Enum

    Public Enum TabOrientation
        [Default]
        Horizontal
    End Enum

    Public Class PageAppearance
        Public ReadOnly Property Header As New AppearanceObject()
        Public ReadOnly Property HeaderActive As New AppearanceObject()
    End Class

    ''' <summary>
    ''' A TabControl. At EndInit it drops the pages whose PageVisible is False and selects
    ''' SelectedTabPage, which the designer sets before adding the pages.
    ''' </summary>
    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private mSelected As XtraTabPage

        Public ReadOnly Property AppearancePage As New PageAppearance()
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel()
        Public Property HeaderLocation As TabHeaderLocation
        Public Property HeaderOrientation As TabOrientation
        Public Property ShowHeaderFocus As DefaultBoolean
        Public Property ShowTabHeader As DefaultBoolean
        Public Property TabPageWidth As Integer

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                mSelected = value
                If value IsNot Nothing AndAlso TabPages.Contains(value) Then SelectedTab = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each page In TabPages.OfType(Of XtraTabPage)().Where(Function(p) Not p.PageVisible).ToList()
                TabPages.Remove(page)
            Next
            SelectedTabPage = mSelected
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Public Property PageVisible As Boolean = True

        Public Property PageEnabled As Boolean
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

End Namespace
