' Collects one value from the user in a dialog and checks that its text parses as the .NET type
' chosen through InputType. Setting InputType writes three flags and the text box limits. The
' KeyPress handler reads those flags to drop keystrokes outside the allowed characters, and the
' Validating handler parses the whole text with the current culture, cancelling validation when
' parsing fails. OK and Cancel set DialogResult and close the form; InputPanel1 is enabled when
' the text box gets focus and disabled on a close that is not cancelled.
Option Explicit On

Public Class frmInputBox

    ''' <summary>
    ''' Reads and writes the text box directly, so it returns the raw text, never a parsed number;
    ''' callers must convert it themselves.
    ''' </summary>
    Public Property Value() As String
        Get
            Return txtValue.Text
        End Get
        Set(ByVal Value As String)
            txtValue.Text = Value
        End Set
    End Property

    Private nInputType As TypeCode = TypeCode.String
    Public Property InputType() As TypeCode
        Get
            Return nInputType
        End Get
        Set(ByVal Value As TypeCode)
            nInputType = Value
            ' TypeCodes not listed here, such as Boolean or DateTime, leave the flags and text box
            ' limits as they were, while IsValidValue returns False for them.
            Select Case nInputType
                Case TypeCode.SByte, TypeCode.Int16, 
                     TypeCode.Int32, TypeCode.Int64
                    blnNumeric = True
                    blnFloat = False
                    blnSign = True

                    ' Integer types take up to 20 typed characters, sign included, which holds
                    ' every Int64 and UInt64 value; other numeric types are capped at 10.
                    txtValue.MaxLength = 20
                    ' Every non-String case forces Multiline off, so a MultiLine setting made
                    ' before InputType is undone; set InputType first.
                    txtValue.Multiline = False
                    txtValue.AcceptsReturn = False

                Case TypeCode.Byte, TypeCode.UInt16, 
                     TypeCode.UInt32, TypeCode.UInt64
                    blnNumeric = True
                    blnFloat = False
                    blnSign = False

                    txtValue.MaxLength = 20
                    txtValue.Multiline = False
                    txtValue.AcceptsReturn = False

                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    blnNumeric = True
                    blnFloat = True
                    blnSign = True

                    txtValue.MaxLength = 10
                    txtValue.Multiline = False
                    txtValue.AcceptsReturn = False

                Case TypeCode.Char
                    blnNumeric = False
                    blnFloat = False
                    blnSign = False

                    txtValue.MaxLength = 1
                    txtValue.Multiline = False
                    txtValue.AcceptsReturn = False

                Case TypeCode.String
                    blnNumeric = False
                    blnFloat = False
                    blnSign = False

                    ' Multiline is left untouched here, so for strings the MultiLine property
                    ' alone decides it; Short.MaxValue allows 32767 characters.
                    txtValue.AcceptsReturn = True
                    txtValue.MaxLength = Short.MaxValue

            End Select
            If (blnNumeric) Then
                txtValue.TextAlign = HorizontalAlignment.Right
            Else
                txtValue.TextAlign = HorizontalAlignment.Left
            End If
        End Set
    End Property

    Public Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal Value As String)
            lblMessage.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Filters only typed characters, and only the character set, not their order or count: with
    ''' Int32, "12-3" gets through here and is rejected later when Validating parses it.
    ''' </summary>
    Private Sub txtValue_KeyPress(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) _
            Handles txtValue.KeyPress
        If (Not blnNumeric) Then Return

        'Keep processing only if valid character.
        Dim strValidChars As String = "0123456789" & Chars.BACK
        If (blnFloat) Then
            strValidChars &= Chars.DecimalSeparator
        End If
        If (blnSign) Then
            strValidChars &= "+-"
        End If
        ' Setting Handled discards the keystroke, so with an unsigned type a typed "-" never
        ' reaches the box.
        If (strValidChars.IndexOf(e.KeyChar) < 0) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Parses the text only to see whether it throws, then drops the result. Integer styles allow
    ''' surrounding whitespace and a leading sign; Float also allows a decimal point and an
    ''' exponent. Example: "300" as Byte overflows and returns False.
    ''' </summary>
    Private Function IsValidValue(ByVal Value As String, _
        ByVal provider As System.Globalization.CultureInfo) As Boolean
        Try
            Select Case nInputType
                Case TypeCode.Byte
                    Dim b As Byte = Byte.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.Char
                    Return Value.Length = 1
                Case TypeCode.Decimal
                    Dim d As Decimal = Decimal.Parse(Value _
                        , System.Globalization.NumberStyles.Float, provider)
                Case TypeCode.Double
                    Dim d As Double = Double.Parse(Value _
                        , System.Globalization.NumberStyles.Float, provider)
                Case TypeCode.Int16
                    Dim i As Int16 = Int16.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.Int32
                    Dim i As Int32 = Int32.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.Int64
                    Dim i As Int64 = Int64.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.SByte
                    Dim s As SByte = SByte.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.Single
                    Dim f As Single = Single.Parse(Value _
                        , System.Globalization.NumberStyles.Float, provider)
                Case TypeCode.String
                    Return True
                Case TypeCode.UInt16
                    Dim u As UInt16 = UInt16.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.UInt32
                    Dim u As UInt32 = UInt32.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case TypeCode.UInt64
                    Dim u As UInt64 = UInt64.Parse(Value _
                        , System.Globalization.NumberStyles.Integer, provider)
                Case Else
                    Return False
            End Select
            ' Reached only when the numeric Parse above did not throw.
            Return True
        Catch ex As Exception
            ' Catches both format and overflow errors, so an empty string fails for every numeric
            ' type.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared state written by the InputType setter and read by KeyPress; while all are False, no
    ''' keystroke is filtered.
    ''' </summary>
    Private blnNumeric As Boolean = False
    Private blnFloat As Boolean = False
    Private blnSign As Boolean = False

    Public Property MultiLine() As Boolean
        Get
            Return txtValue.Multiline
        End Get
        Set(ByVal Value As Boolean)
            txtValue.Multiline = Value
        End Set
    End Property

    Private Sub txtValue_Validating(ByVal sender As Object, _
            ByVal e As System.ComponentModel.CancelEventArgs) _
                Handles txtValue.Validating
        'TRUE solo se il valore è conform al tipo richiesto.
        e.Cancel = Not (IsValidValue(txtValue.Text, _
            Globalization.CultureInfo.CurrentCulture))
    End Sub

    Private Sub frmInputBox_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Skipped when another handler has already cancelled the close, so InputPanel1 stays
        ' enabled while the form stays open.
        If (Not e.Cancel) Then InputPanel1.Enabled = False
    End Sub

    Private Sub frmInputBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mnuOK.Text = Language.LRS(82, "OK")
        mnuCancel.Text = Language.LRS(105, "Annulla")
        ' Captions are set on every load, overriding any set in the designer.
        Me.Text = Config.AppName
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets the result and closes without calling IsValidValue itself.
    ''' </summary>
    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.GotFocus
        ' Paired with the Closing handler, which turns InputPanel1 off again.
        InputPanel1.Enabled = True
    End Sub
End Class
