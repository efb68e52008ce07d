Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

Namespace Forms.Input

''' <summary>
''' Provides member to prevent the entry of
''' non number
''' </summary>
Friend Class NumericTextBoxRestrictor
    Implements IRestrictableInput

    Private Const gCLASS_NAME As String = "NTFSSecurityManagementSuite.UserInterface.EventHandlers.GenericTextBoxBase"

    Private _textbox As TextBoxBase
    Private _blnIsRestrictZero As Boolean = False
    Private _blnAllowShift As Boolean = False

    ''' <summary>
    ''' Initializes the instances
    ''' </summary>
    Friend Sub New(ByVal objTextBox As TextBoxBase)

        ' A Nothing text box leaves _textbox unset, so RestrictNonNumberedInput later attaches no
        ' handlers.
        If objTextBox IsNot Nothing Then
            _textbox = objTextBox

        End If

    End Sub

    ''' <summary>
    ''' Determine whether 0 is included in the entry 
    ''' or not.
    ''' </summary>
    Public WriteOnly Property IsRestrictZero() As Boolean Implements IRestrictableInput.IsRestrictZero

        Set(ByVal Value As Boolean)

            _blnIsRestrictZero = Value

        End Set

    End Property

    ''' <summary>
    ''' Add events to restrict the entry of invalid letter
    ''' </summary>
    Public Sub RestrictNonNumberedInput() Implements IRestrictableInput.RestrictNonNumberedInput

        Try
            ' Add events 
            If _textbox IsNot Nothing Then

                ' KeyDown fires before KeyPress for the same keystroke, so the flag it sets
                ' decides whether KeyPress rejects the character.
                AddHandler _textbox.KeyDown, AddressOf _textbox_KeyDown
                AddHandler _textbox.KeyPress, AddressOf _textbox_KeyPress

            End If

        Catch excRestrictNonNumberedInput As Exception

            WriteToLog(Err.Number, excRestrictNonNumberedInput.Message, gCLASS_NAME, "RestrictNonNumberedInput")

        End Try

    End Sub

    ''' <summary>
    ''' Provides member to determine whether shift key is pressed
    ''' </summary>
    Private Sub _textbox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        'Initializing the blnAllowShift to false
        _blnAllowShift = False
        ' Any key other than a top-row digit, keypad digit, Backspace or comma flags the keystroke
        ' for rejection; "A" sets the flag, "5" leaves it clear.
        If e.KeyCode < Keys.D0 OrElse e.KeyCode > Keys.D9 Then
            'Determine whether the keystroke is a number from the top of the keyboard
            If e.KeyCode < Keys.NumPad0 OrElse e.KeyCode > Keys.NumPad9 Then
                'Determine whether the keystroke is a number from the keypad
                If Not e.KeyCode = Keys.Back And Not e.KeyCode = Keys.Oemcomma Then
                    'Determine whether the keystroke is a backspace
                    'Determine whether the keystroke is a comma
                    'Comma is include because it allow enter the most operator
                    _blnAllowShift = True
                End If
            End If
        End If

        'Check whether the shift key is pressed
        If Control.ModifierKeys = Keys.Shift Then
            ' Holding only Shift rejects any key, so the symbols on the digit row are blocked as
            ' well.
            _blnAllowShift = True
        End If

    End Sub

    ''' <summary>
    ''' Provides member to prevent the entry of invalid letter
    ''' </summary>
    Private Sub _textbox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        'Avoid the entry of invalid data
        If _blnIsRestrictZero = True Then

            'Determine whether the textbox contain data
            If _textbox.TextLength > 0 Then

                ' Once text exists, a comma is rejected when zero is restricted.
                If _blnAllowShift = True OrElse (_blnIsRestrictZero = True And e.KeyChar = ",") Then

                    e.Handled = True

                End If

                'The textbox doesn't contain data
            ElseIf _blnAllowShift = True OrElse (_textbox.TextLength = 0 And (_blnIsRestrictZero = True And e.KeyChar = "0" Or e.KeyChar = ",")) Then

                e.Handled = True

            End If

        End If

        ' This check runs whatever IsRestrictZero holds: flagged keys are always rejected, and on
        ' an empty box a leading comma is too. And binds tighter than Or, so a leading "0" is
        ' rejected only when IsRestrictZero is set.
        If _blnAllowShift = True OrElse _
        (_textbox.TextLength = 0 And (_blnIsRestrictZero = True And e.KeyChar = "0" Or e.KeyChar = ",")) Then

            e.Handled = True
        End If

    End Sub

End Class

End Namespace
