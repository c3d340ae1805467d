' Stand-in for the maker's NorthernApex.Windows.Forms helpers (FormValidator, FormUtilities),
' written from the calls in src/ (not the maker's code).
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace NorthernApex.Windows.Forms

    ''' <summary>
    ''' Validates the controls registered with it: a number within a range, or text that must not
    ''' be empty, or text matching a pattern. A control is validated again whenever its text changes
    ''' and when it loses focus; an invalid one is marked with an ErrorProvider, and each validation
    ''' raises ControlValidated.
    ''' </summary>
    Public Class FormValidator

        Public Event ControlValidated(control As Control, isValid As Boolean)
        Public Event MovingFocusToControl(control As Control)

        Private Enum RuleKind
            Text
            Number
            Pattern
        End Enum

        Private Class Rule
            Public Kind As RuleKind
            Public Minimum As Double
            Public Maximum As Double
            Public Decimals As Integer
            Public AllowEmpty As Boolean
            Public Pattern As String
            Public Message As String
        End Class

        Private ReadOnly mRules As New Dictionary(Of Control, Rule)
        Private ReadOnly mOrder As New List(Of Control)
        Private mErrors As ErrorProvider

        ''' <summary>
        ''' Shows value in the control; valid while its text is not empty.
        ''' </summary>
        Public Sub RegisterControl(control As Control, value As Object)
            control.Text = If(value Is Nothing, "", Convert.ToString(value, CultureInfo.CurrentCulture))
            Register(control, New Rule With {.Kind = RuleKind.Text, .Message = "A value is required."})
        End Sub

        ''' <summary>
        ''' Shows value with this many decimals; valid while the text is a number from minimum to
        ''' maximum with at most that many decimals (or empty, when allowEmpty). isReadOnly makes a
        ''' text box read-only.
        ''' </summary>
        Public Sub RegisterControl(control As Control, value As Object, minimum As Double, maximum As Double, decimals As Integer, allowEmpty As Boolean, isReadOnly As Boolean)
            If decimals < 0 Then decimals = 0
            control.Text = FormatNumber(value, decimals)
            SetReadOnly(control, isReadOnly)
            Register(control, New Rule With {
                .Kind = RuleKind.Number, .Minimum = minimum, .Maximum = maximum, .Decimals = decimals,
                .AllowEmpty = allowEmpty,
                .Message = String.Format(CultureInfo.CurrentCulture, "Enter a number from {0} to {1}.", minimum, maximum)})
        End Sub

        ''' <summary>
        ''' As the overload with decimals, for whole numbers.
        ''' </summary>
        Public Sub RegisterControl(control As Control, value As Object, minimum As Double, maximum As Double, allowEmpty As Boolean, isReadOnly As Boolean)
            RegisterControl(control, value, minimum, maximum, 0, allowEmpty, isReadOnly)
        End Sub

        ''' <summary>
        ''' Validates the control's text against a regular expression ("" or Nothing: any text);
        ''' required makes empty text invalid. message is shown beside an invalid control. The
        ''' text is left as it is.
        ''' </summary>
        Public Sub RegisterValidator(control As Control, pattern As String, message As String, required As Boolean)
            Register(control, New Rule With {.Kind = RuleKind.Pattern, .Pattern = pattern, .AllowEmpty = Not required, .Message = message})
        End Sub

        ''' <summary>
        ''' Registers the control again after RemoveControl: as RegisterControl(control, value).
        ''' </summary>
        Public Sub AddControl(control As Control, value As Object)
            RegisterControl(control, value)
        End Sub

        ''' <summary>
        ''' Stops validating the control and clears its error mark.
        ''' </summary>
        Public Sub RemoveControl(control As Control)
            If control Is Nothing OrElse Not mRules.ContainsKey(control) Then Return
            RemoveHandler control.TextChanged, AddressOf OnControlChanged
            RemoveHandler control.Validated, AddressOf OnControlChanged
            mRules.Remove(control)
            mOrder.Remove(control)
            If mErrors IsNot Nothing Then mErrors.SetError(control, "")
        End Sub

        ''' <summary>
        ''' Whether the control's current text passes its rule; True for a control not registered.
        ''' </summary>
        Public Function IsValid(control As Control) As Boolean
            Dim rule As Rule = Nothing
            If control Is Nothing OrElse Not mRules.TryGetValue(control, rule) Then Return True
            Return Check(rule, control.Text)
        End Function

        Private Sub Register(control As Control, rule As Rule)
            If control Is Nothing Then Throw New ArgumentNullException(NameOf(control))
            If Not mRules.ContainsKey(control) Then
                AddHandler control.TextChanged, AddressOf OnControlChanged
                AddHandler control.Validated, AddressOf OnControlChanged
                mOrder.Add(control)
            End If
            mRules(control) = rule
            Validate(control)
        End Sub

        Private Sub OnControlChanged(sender As Object, e As EventArgs)
            Dim c As Control = TryCast(sender, Control)
            If c IsNot Nothing AndAlso mRules.ContainsKey(c) Then Validate(c)
        End Sub

        ' Checks the control, marks or clears its error and raises ControlValidated.
        Private Function Validate(control As Control) As Boolean
            Dim rule As Rule = mRules(control)
            Dim ok As Boolean = Check(rule, control.Text)
            If mErrors Is Nothing Then mErrors = New ErrorProvider()
            mErrors.SetError(control, If(ok, "", If(rule.Message, "")))
            RaiseEvent ControlValidated(control, ok)
            Return ok
        End Function

        Private Shared Function Check(rule As Rule, text As String) As Boolean
            text = If(text, "")
            If text.Trim().Length = 0 Then
                Return rule.AllowEmpty
            End If
            Select Case rule.Kind
                Case RuleKind.Number
                    Dim value As Double
                    If Not Double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, value) Then Return False
                    If value < rule.Minimum OrElse value > rule.Maximum Then Return False
                    Return DecimalPlaces(text.Trim()) <= rule.Decimals
                Case RuleKind.Pattern
                    If String.IsNullOrEmpty(rule.Pattern) Then Return True
                    Return Regex.IsMatch(text, rule.Pattern)
                Case Else
                    Return True
            End Select
        End Function

        Private Shared Function DecimalPlaces(text As String) As Integer
            Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim i As Integer = text.IndexOf(sep, StringComparison.Ordinal)
            If i < 0 Then Return 0
            Dim digits As Integer = 0
            For Each c As Char In text.Substring(i + sep.Length)
                If Char.IsDigit(c) Then digits += 1 Else Exit For
            Next
            Return digits
        End Function

        Private Shared Function FormatNumber(value As Object, decimals As Integer) As String
            If value Is Nothing Then Return ""
            Dim d As Double
            Try
                d = Convert.ToDouble(value, CultureInfo.CurrentCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return Convert.ToString(value, CultureInfo.CurrentCulture)
            End Try
            Return d.ToString("F" & decimals.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture)
        End Function

        Private Shared Sub SetReadOnly(control As Control, isReadOnly As Boolean)
            Dim box As TextBoxBase = TryCast(control, TextBoxBase)
            If box IsNot Nothing Then box.ReadOnly = isReadOnly
        End Sub
    End Class

    Public NotInheritable Class FormUtilities
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Enables or disables the control and every control inside it.
        ''' </summary>
        Public Shared Sub SetContainerAndChildControlEnabled(control As Control, enabled As Boolean)
            If control Is Nothing Then Return
            control.Enabled = enabled
            For Each child As Control In control.Controls
                SetContainerAndChildControlEnabled(child, enabled)
            Next
        End Sub
    End Class

End Namespace
