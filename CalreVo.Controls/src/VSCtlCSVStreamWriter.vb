' Writes delimited text rows to a file, formatting decimal numbers with a comma or a period chosen
' at construction. Callers queue fields with AddValue or AddDate, which turn each value into text
' in the pending row list. NewLine joins that list with the separator, writes it as one line and
' clears it. Close writes any pending row and releases the stream. The file is created or
' overwritten when the object is built, so the expected order is construction, then adds with a
' NewLine after each row, then Close.
Imports System.Globalization

''' <summary>
''' Ecriture des données dans un fichier CSV avec controle sur le séparateur décimal
''' </summary>
Public Class VSCtlCSVStreamWriter

    Private _Path As String
    Private Sub f_setPath(ByVal value As String)
        _Path = value
    End Sub
    Public ReadOnly Property Path()
        Get
            Return _Path
        End Get
    End Property

    Private _oSW As System.IO.StreamWriter

    Private _Separator As String
    Public Property Separator() As String
        Get
            Return _Separator
        End Get
        Set(ByVal value As String)
            _Separator = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the constructors through f_SetCommaAsDecimalPoint and read only by the Decimal and
    ''' Double overloads.
    ''' </summary>
    Private _CultureInfo As CultureInfo
    Private Sub f_SetCultureInfo(ByVal value As CultureInfo)
        _CultureInfo = value
    End Sub

    ''' <summary>
    ''' Text fields of the row being built, in the order they were added; NewLine empties it.
    ''' </summary>
    Private _Row As List(Of String)

#Region "Initialisation"

    ''' <summary>
    ''' The explicit flag overrides the separator-based rule of the other constructor, for example
    ''' allowing a tab separator with comma decimals.
    ''' </summary>
    Public Sub New(ByVal p_Path As String, ByVal p_Separator As String, ByVal p_DecimalPointIsComma As Boolean)
        f_Initialiser(p_Path, p_Separator)
        f_SetCommaAsDecimalPoint(p_DecimalPointIsComma)
    End Sub

    ''' <summary>
    ''' A semicolon selects comma decimals and any other separator selects period decimals, so with
    ''' ';' or ',' a decimal never contains the separator: 2.5 is written 2,5 after ';' and 2.5
    ''' after ','.
    ''' </summary>
    Public Sub New(ByVal p_Path As String, ByVal p_Separator As String)
        f_Initialiser(p_Path, p_Separator)
        If p_Separator = ";" Then
            f_SetCommaAsDecimalPoint(True)
        Else
            f_SetCommaAsDecimalPoint(False)
        End If
    End Sub

    Private Sub f_Initialiser(ByVal p_Path As String, ByVal p_Separator As String)
        _Path = p_Path
        _Separator = p_Separator
        ' Append is False, so an existing file at this path is overwritten; the stream stays open
        ' until Close.
        _oSW = New IO.StreamWriter(p_Path, False, System.Text.Encoding.UTF8)
        _Row = New List(Of String)
    End Sub

#End Region

#Region "Ajout des données"

    ''' <summary>
    ''' fr-FR formatting gives a comma decimal point and the invariant culture gives a period;
    ''' integers and booleans are written with a plain ToString and ignore this choice.
    ''' </summary>
    Private Sub f_SetCommaAsDecimalPoint(ByVal p_IsComma As Boolean)
        If p_IsComma Then
            _CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
        Else
            _CultureInfo = Globalization.CultureInfo.InvariantCulture
        End If
    End Sub

    Public Sub AddValue(ByVal Value As Object)
        ' Nothing and DBNull become an empty field. Boxed values go to the typed overloads, so decimals
        ' follow the chosen culture and dates the fixed format.
        If Value Is Nothing OrElse IsDBNull(Value) Then
            _Row.Add("")
        ElseIf TypeOf (Value) Is Integer OrElse TypeOf (Value) Is Byte OrElse TypeOf (Value) Is Short Then
            AddValue(Convert.ToInt32(Value))
        ElseIf TypeOf (Value) Is Long Then
            AddValue(Convert.ToInt64(Value))
        ElseIf TypeOf (Value) Is Decimal Then
            AddValue(Convert.ToDecimal(Value))
        ElseIf TypeOf (Value) Is Double Then
            AddValue(Convert.ToDouble(Value))
        ElseIf TypeOf (Value) Is Boolean Then
            AddValue(Convert.ToBoolean(Value))
        ElseIf TypeOf (Value) Is Date Then
            AddValue(Convert.ToDateTime(Value))
        Else
            ' Any other type, Single included, is converted with ToString, which uses the current
            ' culture, and then goes through the string overload's quoting.
            AddValue(Value.ToString)
        End If
    End Sub

    Public Sub AddValue(ByVal Value As Integer)
        _Row.Add(Value.ToString)
    End Sub

    Public Sub AddValue(ByVal Value As Long)
        _Row.Add(Value.ToString)
    End Sub

    Public Sub AddValue(ByVal Value As Decimal)
        _Row.Add(Value.ToString(_CultureInfo))
    End Sub

    Public Sub AddValue(ByVal Value As Double)
        _Row.Add(Value.ToString(_CultureInfo))
    End Sub

    Public Sub AddValue(ByVal Value As Boolean)
        _Row.Add(Value.ToString)
    End Sub

    Public Sub AddValue(ByVal Value As Date)
        AddDate(Value, True)
    End Sub

    ''' <summary>
    ''' p_DateAndTime selects the date with time to the second, or the date alone; AddValue(Date)
    ''' always passes True.
    ''' </summary>
    Public Sub AddDate(ByVal Value As Date, ByVal p_DateAndTime As Boolean)
        If p_DateAndTime Then
            _Row.Add(Value.ToString("yyyy-MM-dd HH:mm:ss"))
        Else
            _Row.Add(Value.ToString("yyyy-MM-dd"))
        End If
    End Sub

    Public Sub AddValue(ByVal Value As String)
        ' A value containing the separator or a line break, or starting with a quote, is wrapped
        ' in quotes with inner quotes doubled; e.g. a"b;c becomes "a""b;c".
        If Value.Contains(_Separator) OrElse Value.IndexOfAny({ControlChars.Cr, ControlChars.Lf}) >= 0 OrElse Value.StartsWith("""") AndAlso Value.StartsWith("""") Then
            _Row.Add("""" & Value.Replace("""", """""") & """")
        Else
            _Row.Add(Value)
        End If
    End Sub

#End Region

#Region "Ecriture dans le fichier"

    ''' <summary>
    ''' An empty pending row writes nothing, so calling NewLine twice never yields a blank line. The
    ''' row is cleared even when the stream is already closed, so values added after Close are
    ''' dropped.
    ''' </summary>
    Public Sub NewLine()
        If Not _oSW Is Nothing AndAlso _Row.Count > 0 Then
            _oSW.WriteLine(String.Join(_Separator, _Row.ToArray))
        End If
        _Row.Clear()
    End Sub

#End Region

#Region "Close"

    ''' <summary>
    ''' Pending fields are written before closing, so the last row needs no explicit NewLine; a
    ''' second Close finds an empty row and no stream, and does nothing.
    ''' </summary>
    Public Sub Close()
        If _Row.Count > 0 Then
            NewLine()
        End If
        If Not _oSW Is Nothing Then
            _oSW.Close()
            _oSW.Dispose()
            _oSW = Nothing
        End If
    End Sub

#End Region

End Class
