' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.Windows.Forms,
' the input validator, the minimise-to-tray helper and BigMessageBox.
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace RenleTro.Windows.Forms

    ''' <summary>Checks controls' text as it changes and reports whether all of them are valid.</summary>
    Public Class FormValidator
        ''' <summary>ctrl: the control just checked; allValid: whether every registered control is valid.</summary>
        Public Delegate Sub ControlValidatedDelegate(ctrl As Control, allValid As Boolean)
        Public Event ControlValidated As ControlValidatedDelegate

        Private ReadOnly mTests As New Dictionary(Of Control, Func(Of Control, Boolean))

        Public Sub AddNotBlank(ctrl As Control, initialText As String)
            AddCustom(ctrl, initialText, Function(c) Not String.IsNullOrWhiteSpace(c.Text), True)
        End Sub

        Public Sub AddCustomRegEx(ctrl As Control, initialText As String, pattern As String, validateNow As Boolean)
            AddCustom(ctrl, initialText, Function(c) Regex.IsMatch(If(c.Text, ""), pattern), validateNow)
        End Sub

        ''' <summary>A dotted IPv4 address.</summary>
        Public Sub AddIPAddress(ctrl As Control, initialText As String)
            Dim b As Byte
            AddCustom(ctrl, initialText, Function(c)
                                             Dim parts = If(c.Text, "").Trim().Split("."c)
                                             Return parts.Length = 4 AndAlso parts.All(Function(p) Byte.TryParse(p, NumberStyles.None, CultureInfo.InvariantCulture, b))
                                         End Function, True)
        End Sub

        ''' <summary>Puts initialText into the control and checks it with test on every text change;
        ''' validateNow also checks (and raises ControlValidated) at once.</summary>
        Public Sub AddCustom(ctrl As Control, initialText As String, test As Func(Of Control, Boolean), validateNow As Boolean)
            ctrl.Text = initialText
            mTests(ctrl) = test
            AddHandler ctrl.TextChanged, Sub(s, e) Check(ctrl)
            If validateNow Then Check(ctrl)
        End Sub

        Private Sub Check(ctrl As Control)
            RaiseEvent ControlValidated(ctrl, AllControlsAreValid())
        End Sub

        Public Function IsControlValid(ctrl As Control) As Boolean
            Dim test As Func(Of Control, Boolean) = Nothing
            Return Not mTests.TryGetValue(ctrl, test) OrElse test(ctrl)
        End Function

        Public Function AllControlsAreValid() As Boolean
            Return mTests.Keys.All(AddressOf IsControlValid)
        End Function
    End Class

    ''' <summary>While Enabled, minimising the form hides it to a tray icon; double-clicking the icon restores it.</summary>
    Public Class MinToSysTrayMgr
        Private ReadOnly mForm As Form
        Private ReadOnly mIcon As New NotifyIcon

        Public Property Enabled As Boolean

        Public Sub New(form As Form, enabled As Boolean)
            mForm = form
            Me.Enabled = enabled
            AddHandler form.Resize, AddressOf OnResize
            AddHandler form.FormClosed, Sub(s, e) mIcon.Dispose()
            AddHandler mIcon.DoubleClick, AddressOf Restore
        End Sub

        Private Sub OnResize(sender As Object, e As EventArgs)
            If Enabled AndAlso mForm.WindowState = FormWindowState.Minimized Then
                mIcon.Icon = If(mForm.Icon, SystemIcons.Application)
                mIcon.Text = Left(mForm.Text, 63)
                mIcon.Visible = True
                mForm.Hide()
            End If
        End Sub

        Private Sub Restore(sender As Object, e As EventArgs)
            mIcon.Visible = False
            mForm.Show()
            mForm.WindowState = FormWindowState.Normal
            mForm.Activate()
        End Sub
    End Class

    Public NotInheritable Class BigMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon,
                                    defaultButton As MessageBoxDefaultButton, options As MessageBoxOptions) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton, options)
        End Function
    End Class

End Namespace
