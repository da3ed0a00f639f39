' Stand-in for FarPoint Spread for Windows Forms: cell types (FarPoint.Win.Spread.CellType).
' A cell type turns a stored value into the text a cell shows (Format) and typed text into the
' value it stores (Parse).

Imports System.Globalization

Namespace FarPoint.Win.Spread.CellType

    ''' <summary>What a combo box cell stores: the item text, its index or its ItemData entry.</summary>
    Public Enum EditorValue
        [String] = 0
        Index = 1
        ItemData = 2
    End Enum

    Public Interface ICellType
    End Interface

    Public MustInherit Class BaseCellType
        Implements ICellType

        ''' <summary>Text shown for a stored value.</summary>
        Friend MustOverride Function Format(value As Object) As String

        ''' <summary>Value stored for typed text; Nothing for an empty text.</summary>
        Friend Overridable Function Parse(text As String) As Object
            If String.IsNullOrEmpty(text) Then Return Nothing
            Return text
        End Function

        ''' <summary>Plain text of a value: numbers as .NET Framework's ToString shows them.</summary>
        Friend Shared Function PlainText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If TypeOf value Is Double Then Return DirectCast(value, Double).ToString("G15", CultureInfo.CurrentCulture)
            If TypeOf value Is Single Then Return DirectCast(value, Single).ToString("G7", CultureInfo.CurrentCulture)
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        Friend Shared Function IsNumber(value As Object) As Boolean
            Return TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal OrElse
                   TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse
                   TypeOf value Is Byte
        End Function

        ''' <summary>A typed number as Double; other text as it is.</summary>
        Friend Shared Function ParseNumber(text As String) As Object
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim d As Double
            If TryNumber(text, d) Then Return d
            Return text
        End Function

        Friend Shared Function TryNumber(text As String, ByRef result As Double) As Boolean
            Return Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, result)
        End Function
    End Class

    ''' <summary>Shows numbers through FormatString when one is set; typed numbers are stored as Double.</summary>
    Public Class GeneralCellType
        Inherits BaseCellType

        Public Property FormatString As String = ""

        Friend Overrides Function Format(value As Object) As String
            If Not String.IsNullOrEmpty(FormatString) AndAlso IsNumber(value) Then
                Return DirectCast(value, IFormattable).ToString(FormatString, CultureInfo.CurrentCulture)
            End If
            Return PlainText(value)
        End Function

        Friend Overrides Function Parse(text As String) As Object
            Return ParseNumber(text)
        End Function
    End Class

    ''' <summary>Shows numbers with DecimalPlaces decimals; typed numbers are stored as Double.</summary>
    Public Class NumberCellType
        Inherits BaseCellType

        Public Property DecimalPlaces As Integer = 2

        Friend Overrides Function Format(value As Object) As String
            Dim d As Double
            If IsNumber(value) Then
                d = Convert.ToDouble(value, CultureInfo.InvariantCulture)
            ElseIf Not (TypeOf value Is String AndAlso TryNumber(CStr(value), d)) Then
                Return PlainText(value)
            End If
            Return d.ToString("F" & Math.Max(0, DecimalPlaces).ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture)
        End Function

        Friend Overrides Function Parse(text As String) As Object
            Return ParseNumber(text)
        End Function
    End Class

    ''' <summary>Shows the value as text and stores typed text as it is.</summary>
    Public Class TextCellType
        Inherits BaseCellType

        Friend Overrides Function Format(value As Object) As String
            Return PlainText(value)
        End Function
    End Class

    Public Class ButtonCellType
        Inherits BaseCellType

        Public Property ButtonColor As Color = SystemColors.Control
        Public Property Text As String = ""

        Friend Overrides Function Format(value As Object) As String
            If value Is Nothing Then Return Text
            Return PlainText(value)
        End Function
    End Class

    ''' <summary>Stores a Boolean; shows "True" or "False".</summary>
    Public Class CheckBoxCellType
        Inherits BaseCellType

        Friend Shared Function IsChecked(value As Object) As Boolean
            If value Is Nothing Then Return False
            If TypeOf value Is Boolean Then Return DirectCast(value, Boolean)
            If IsNumber(value) Then Return Convert.ToDouble(value, CultureInfo.InvariantCulture) <> 0
            Dim b As Boolean
            Return Boolean.TryParse(CStr(value), b) AndAlso b
        End Function

        Friend Overrides Function Format(value As Object) As String
            If value Is Nothing Then Return ""
            Return IsChecked(value).ToString()
        End Function

        Friend Overrides Function Parse(text As String) As Object
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim d As Double
            If TryNumber(text, d) Then Return d <> 0
            Return IsChecked(text)
        End Function
    End Class

    ''' <summary>
    ''' Items are the texts shown, ItemData the codes. EditorValue decides what Value holds: the
    ''' item text, its index, or its ItemData entry. Text is always the item shown.
    ''' </summary>
    Public Class ComboBoxCellType
        Inherits BaseCellType

        Public Property Items As String() = New String() {}
        Public Property ItemData As String()
        Public Property EditorValue As EditorValue = EditorValue.String
        Public Property MaxDrop As Integer = 8

        ''' <summary>Value stored for the item at index.</summary>
        Friend Function ValueAt(index As Integer) As Object
            Select Case EditorValue
                Case EditorValue.Index
                    Return index
                Case EditorValue.ItemData
                    If ItemData IsNot Nothing AndAlso index < ItemData.Length Then Return ItemData(index)
            End Select
            Return Items(index)
        End Function

        ''' <summary>Index of the item a stored value names, or -1.</summary>
        Friend Function IndexOfValue(value As Object) As Integer
            If value Is Nothing OrElse Items Is Nothing Then Return -1
            Dim key As String = PlainText(value)
            If EditorValue = EditorValue.Index Then
                Dim i As Integer
                If Integer.TryParse(key, i) AndAlso i >= 0 AndAlso i < Items.Length Then Return i
                Return -1
            End If
            If EditorValue = EditorValue.ItemData AndAlso ItemData IsNot Nothing Then
                Return Array.IndexOf(ItemData, key)
            End If
            Return Array.IndexOf(Items, key)
        End Function

        Friend Overrides Function Format(value As Object) As String
            Dim i As Integer = IndexOfValue(value)
            If i >= 0 Then Return Items(i)
            Return PlainText(value)
        End Function

        Friend Overrides Function Parse(text As String) As Object
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim i As Integer = If(Items Is Nothing, -1, Array.IndexOf(Items, text))
            If i >= 0 Then Return ValueAt(i)
            Return text
        End Function
    End Class

End Namespace
