' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 upgrade helpers), which Mono does not
' have: only the members the parts call.
Imports System.Globalization
Imports System.Text
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Enum MouseButtonConstants
        LeftButton = 1
        RightButton = 2
        MiddleButton = 4
    End Enum

    ''' <summary>A list or combo box entry with the VB6 ItemData number beside its text.</summary>
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ByVal ItemString As String, ByVal ItemData As Integer)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    ''' <summary>A VB6 fixed-length String: Value always holds MaxChars characters.</summary>
    Public Class FixedLengthString
        Private ReadOnly _length As Integer
        Private _value As String

        Public Sub New(ByVal MaxChars As Integer)
            _length = MaxChars
            _value = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(ByVal v As String)
                v = If(v, "")
                _value = If(v.Length >= _length, v.Substring(0, _length), v.PadRight(_length))
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return _value
        End Function
    End Class

    Public Module Support
        ' Twips are 1/1440 inch; the screen is taken at 96 pixels per inch.
        Private Const TwipsPerPixel As Double = 15

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixel
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixel
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixel
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixel
        End Function

        Public Function CopyArray(ByVal Source As Array) As Array
            If Source Is Nothing Then Return Nothing
            Return DirectCast(Source.Clone(), Array)
        End Function

        Public Sub SetDefault(ByVal Button As Button, ByVal Value As Boolean)
            Dim form As Form = Button.FindForm()
            If form Is Nothing Then Return
            If Value Then
                form.AcceptButton = Button
            ElseIf form.AcceptButton Is Button Then
                form.AcceptButton = Nothing
            End If
        End Sub

        Public Function GetItemData(ByVal LB As ListBox, ByVal Index As Integer) As Integer
            Return ItemData(LB.Items(Index))
        End Function

        Public Function GetItemData(ByVal CB As ComboBox, ByVal Index As Integer) As Integer
            Return ItemData(CB.Items(Index))
        End Function

        Public Sub SetItemData(ByVal LB As ListBox, ByVal Index As Integer, ByVal ItemData As Integer)
            LB.Items(Index) = WithData(LB.Items(Index), ItemData)
        End Sub

        Public Sub SetItemData(ByVal CB As ComboBox, ByVal Index As Integer, ByVal ItemData As Integer)
            CB.Items(Index) = WithData(CB.Items(Index), ItemData)
        End Sub

        Public Sub SetItemString(ByVal LB As ListBox, ByVal Index As Integer, ByVal Item As String)
            LB.Items(Index) = WithData(Item, ItemData(LB.Items(Index)))
        End Sub

        Public Function GetItemString(ByVal LB As ListBox, ByVal Index As Integer) As String
            Return LB.Items(Index).ToString()
        End Function

        Public Function GetItemString(ByVal CB As ComboBox, ByVal Index As Integer) As String
            Return CB.Items(Index).ToString()
        End Function

        Private Function ItemData(ByVal item As Object) As Integer
            Dim entry As ListBoxItem = TryCast(item, ListBoxItem)
            Return If(entry Is Nothing, 0, entry.ItemData)
        End Function

        Private Function WithData(ByVal item As Object, ByVal data As Integer) As ListBoxItem
            Dim entry As ListBoxItem = TryCast(item, ListBoxItem)
            If entry Is Nothing Then Return New ListBoxItem(item.ToString(), data)
            entry.ItemData = data
            Return entry
        End Function

        ''' <summary>VB6 Format: in a date pattern m/mm is the month except after h (then the minute),
        ''' n/nn the minute; other values go through Strings.Format.</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "", Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            If Not TypeOf Expression Is Date OrElse String.IsNullOrEmpty(Style) Then Return Strings.Format(Expression, Style)
            Dim twelveHour As Boolean = Style.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) >= 0
            Dim sb As New StringBuilder()
            Dim afterHour As Boolean = False
            Dim i As Integer = 0
            While i < Style.Length
                If String.Compare(Style, i, "AM/PM", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then
                    sb.Append("tt")
                    i += 5
                    Continue While
                End If
                Dim c As Char = Char.ToLowerInvariant(Style(i))
                Dim n As Integer = 1
                While i + n < Style.Length AndAlso Char.ToLowerInvariant(Style(i + n)) = c
                    n += 1
                End While
                Select Case c
                    Case "m"c
                        sb.Append(If(n >= 3, New String("M"c, Math.Min(n, 4)), New String(If(afterHour, "m"c, "M"c), n)))
                        afterHour = False
                    Case "n"c
                        sb.Append(New String("m"c, Math.Min(n, 2)))
                    Case "h"c
                        sb.Append(New String(If(twelveHour, "h"c, "H"c), Math.Min(n, 2)))
                        afterHour = True
                    Case "y"c, "d"c, "s"c
                        sb.Append(c, n)
                        If c <> "s"c Then afterHour = False
                    Case Else
                        If Char.IsLetter(c) OrElse c = "\"c OrElse c = "%"c Then
                            sb.Append("\"c).Append(Style(i))
                            n = 1
                        Else
                            sb.Append(Style, i, n)
                        End If
                End Select
                i += n
            End While
            Return CDate(Expression).ToString(sb.ToString(), CultureInfo.CurrentCulture)
        End Function
    End Module
End Namespace
