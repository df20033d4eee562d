' Stand-in for the DevExpress WinForms controls, written for this project, built on System.Windows.Forms.
' The editors: each is the nearest WinForms control, with the DevExpress settings on Properties.

Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    ''' <summary>A one-line text editor on a TextBox; EditValueChanged follows the text.</summary>
    Public Class TextEdit
        Inherits TextBox

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties = New RepositoryItemTextEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
        Public Property StyleController As Object

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    ''' <summary>A multi-line text editor.</summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            ScrollBars = ScrollBars.Vertical
        End Sub
    End Class

    ''' <summary>A drop-down list of Properties.Items, with free text unless the text editor is hidden.</summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Public Sub New()
            Properties = New RepositoryItemComboBox(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
    End Class

    ''' <summary>
    ''' Lists the rows of Properties.DataSource (a list, or a DataTable through IListSource) by
    ''' Properties.DisplayMember. It starts with no row chosen; choosing one raises EditValueChanged
    ''' and GetSelectedDataRow returns it. Text may also hold a value that is not in the list.
    ''' </summary>
    Public Class LookUpEdit
        Inherits ComboBox

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties = New RepositoryItemLookUpEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemLookUpEdit
        Public Property StyleController As Object

        Public Function GetSelectedDataRow() As Object
            Return SelectedItem
        End Function

        Friend Sub ListRows()
            Items.Clear()
            Dim rows As Object = Properties.DataSource
            If TypeOf rows Is IListSource Then rows = DirectCast(rows, IListSource).GetList()
            If TypeOf rows Is IEnumerable Then
                For Each row As Object In DirectCast(rows, IEnumerable)
                    Items.Add(row)
                Next
            End If
            DisplayMember = Properties.DisplayMember
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    ''' <summary>An on/off switch on a CheckBox that shows OnText or OffText.</summary>
    Public Class ToggleSwitch
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemToggleSwitch(Me)
            ShowState()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemToggleSwitch

        Public Property IsOn As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property

        Friend Sub ShowState()
            Text = If(Checked, Properties.OnText, Properties.OffText)
        End Sub

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            ShowState()
        End Sub
    End Class

    ''' <summary>A check box whose caption is Properties.Caption.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemCheckEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property ImageOptions As New ImageOptions()
    End Class

    ''' <summary>A label that sizes itself to its text.</summary>
    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public ReadOnly Property AppearanceCaption As New AppearanceObject()
        Public ReadOnly Property CaptionImageOptions As New ImageOptions()
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel()

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A save-file dialog: ShowDialog hands its settings to a SaveFileDialog (which cannot be inherited).</summary>
    Public Class XtraSaveFileDialog
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property DefaultExt As String
        Public Property FileName As String
        Public Property Filter As String
        Public Property Title As String

        Public Function ShowDialog() As DialogResult
            Using dialog As New SaveFileDialog With {.DefaultExt = DefaultExt, .FileName = FileName, .Filter = Filter, .Title = Title}
                ShowDialog = dialog.ShowDialog()
                FileName = dialog.FileName
            End Using
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Enum TextEditStyles
        Standard
        HideTextEditor
    End Enum

    Public Enum BorderStyles
        [Default]
        NoBorder
    End Enum

    ''' <summary>A button of a button editor; the WinForms combo box draws its own drop-down button.</summary>
    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
        End Sub
    End Class

    ''' <summary>The items of a ComboBoxEdit: its ComboBox's own item list.</summary>
    Public Class ComboBoxItemCollection
        Private ReadOnly mOwner As ComboBox

        Friend Sub New(owner As ComboBox)
            mOwner = owner
        End Sub

        Public Function Add(item As Object) As Integer
            Return mOwner.Items.Add(item)
        End Function

        Public Sub AddRange(items As Object())
            mOwner.Items.AddRange(items)
        End Sub

        Public Sub Clear()
            mOwner.Items.Clear()
        End Sub

        Public Sub BeginUpdate()
            mOwner.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            mOwner.EndUpdate()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The settings object behind an editor's Properties.</summary>
    Public Class RepositoryItem
        Implements ISupportInitialize

        Public Sub New(owner As Control)
            Appearance = New AppearanceObject(owner)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private ReadOnly mOwner As TextBox

        Public Sub New(owner As TextBox)
            MyBase.New(owner)
            mOwner = owner
        End Sub

        Public Property MaxLength As Integer
            Get
                Return mOwner.MaxLength
            End Get
            Set(value As Integer)
                mOwner.MaxLength = value
            End Set
        End Property

        Public Property UseSystemPasswordChar As Boolean
            Get
                Return mOwner.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                mOwner.UseSystemPasswordChar = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        Public Sub New(owner As Control)
            MyBase.New(owner)
        End Sub

        Public ReadOnly Property Buttons As New List(Of EditorButton)
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly mOwner As ComboBox
        Private mStyle As TextEditStyles

        Public Sub New(owner As ComboBox)
            MyBase.New(owner)
            mOwner = owner
            Items = New ComboBoxItemCollection(owner)
        End Sub

        Public ReadOnly Property Items As ComboBoxItemCollection

        ''' <summary>HideTextEditor allows only picks from the list.</summary>
        Public Property TextEditStyle As TextEditStyles
            Get
                Return mStyle
            End Get
            Set(value As TextEditStyles)
                mStyle = value
                mOwner.DropDownStyle = If(value = TextEditStyles.HideTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemButtonEdit

        Private ReadOnly mOwner As LookUpEdit
        Private mDataSource As Object
        Private mDisplayMember As String = ""

        Public Sub New(owner As LookUpEdit)
            MyBase.New(owner)
            mOwner = owner
        End Sub

        Public Property NullText As String

        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(value As Object)
                mDataSource = value
                mOwner.ListRows()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return mDisplayMember
            End Get
            Set(value As String)
                mDisplayMember = value
                mOwner.ListRows()
            End Set
        End Property
    End Class

    Public Class RepositoryItemToggleSwitch
        Inherits RepositoryItem

        Private ReadOnly mOwner As ToggleSwitch
        Private mOnText As String = "On"
        Private mOffText As String = "Off"

        Public Sub New(owner As ToggleSwitch)
            MyBase.New(owner)
            mOwner = owner
        End Sub

        Public Property OnText As String
            Get
                Return mOnText
            End Get
            Set(value As String)
                mOnText = value
                mOwner.ShowState()
            End Set
        End Property

        Public Property OffText As String
            Get
                Return mOffText
            End Get
            Set(value As String)
                mOffText = value
                mOwner.ShowState()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private ReadOnly mOwner As CheckBox

        Public Sub New(owner As CheckBox)
            MyBase.New(owner)
            mOwner = owner
        End Sub

        Public Property Caption As String
            Get
                Return mOwner.Text
            End Get
            Set(value As String)
                mOwner.Text = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider

    ''' <summary>An ErrorProvider; ClearErrors removes every error shown.</summary>
    Public Class DXErrorProvider
        Inherits ErrorProvider

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Sub ClearErrors()
            Clear()
        End Sub
    End Class

End Namespace
