#Region "Imports"

Imports System.ComponentModel
Imports System.Text.RegularExpressions
#End Region

''' <summary>
''' Turns the text typed into the box into a row-filter expression for one or more columns, in
''' DataSet expression syntax or SQL Server syntax depending on Engine. BuildFilter is the entry
''' point: it sets the engine-specific wildcard and boolean literals, lowercases the text, then
''' routes it through the multi-column, single-column, list (';') and simple builders, each of which
''' dispatches on ColumnType. Every builder reports a syntax error by returning the marker "?",
''' which BuildFilter turns into an empty Filter, a flagged box text and a False result. Range
''' shorthands ':' and '::' are rewritten into '&gt;='/'&lt;=' and '&gt;'/'&lt;' before parsing, so
''' time colons in dates are first masked as the letters H, N and Z. The field _DatePartCharacter
''' carries a year, quarter or month prefix between the date helpers while one simple value is
''' built.
''' </summary>
Public Class VSFilterTextBox

#Region "Déclarations"

    '-- Private declaration
    Private _Engine As eFilterTextBoxEngine = eFilterTextBoxEngine.DataSet
    ''' <summary>
    ''' Last built expression; only BuildFilter sets it, and it is empty when the text is blank or
    ''' invalid.
    ''' </summary>
    Private _Filter As String = ""
    ''' <summary>
    ''' Appended to the box text when building fails and stripped at the start of the next
    ''' BuildFilter, so it never accumulates and is never parsed as filter text.
    ''' </summary>
    Private _FilterErrorFlag As String = " (?)"
    ''' <summary>
    ''' May hold several column names separated by ';', in which case the same text is applied to
    ''' each column and the results are ORed.
    ''' </summary>
    Private _ColumnName As String = ""
    Private _ColumnType As eFilterTextBoxColumnType = eFilterTextBoxColumnType.String
    ''' <summary>
    ''' Prefix written as 'alias.column' in front of each column name, but only while no relation is
    ''' active.
    ''' </summary>
    Private _TableAlias As String = ""
    ''' <summary>
    ''' These three hold DataSet defaults; f_Preparer_selon_moteur overwrites them at every
    ''' BuildFilter from Engine and ColumnCast, and the joker and boolean builders read them.
    ''' </summary>
    Private _Engine_Joker As String = "*"
    Private _Engine_True As String = "True"
    Private _Engine_False As String = "False"
    ''' <summary>
    ''' Read only for String columns whose text has no joker and no explicit operator.
    ''' </summary>
    Private _DefaultOperatorIsEqual As Boolean = False
    Private _oCalendar As CalreVo.Controls.VSPickerCalendar
    Private _CalendarOpened As Boolean = False
    ''' <summary>
    ''' When set, the column is wrapped in a conversion, boolean literals become quoted '1'/'0' and
    ''' SQL Server dates are written as quoted strings.
    ''' </summary>
    Private _ColumnCast As Boolean = False
    Private _SQLDateFormat As String = ""
    ''' <summary>
    ''' Upper-case date part letter taken from a value such as 'y2020'.
    ''' f_Construire_filtrage_simple_numeric_date resets it, then f_Analyser_Dates_SQL and
    ''' f_Preparer_Element_Dates_SQL share it so both bounds of a range use the same part.
    ''' </summary>
    Private _DatePartCharacter As Char
    Private _strRelationName As String
    Private _strColumnRelationName As String
    ''' <summary>
    ''' When true, f_Construire_filtrage_1_colonne ignores ColumnName and TableAlias and filters on
    ''' the parent relation column instead.
    ''' </summary>
    Private _blnRelationActive As Boolean
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Proprietes"

    ' Filter
    <DefaultValue(""), Description("Chaine sql de filtrage."), Category("Filtre")> _
    Public ReadOnly Property Filter() As String
        Get
            Return _Filter
        End Get
    End Property

    ' FilterErrorFlag
    <DefaultValue(" (?)"), Description("Chaine de témoin d'erreur dans la chaine de filtrage."), Category("Filtre")> _
    Public Property FilterErrorFlag() As String
        Get
            Return _FilterErrorFlag
        End Get
        Set(ByVal Value As String)
            _FilterErrorFlag = Value
        End Set
    End Property

    ' ColumnName
    <DefaultValue(""), Category("Filtre"), Description("Nom de la colonne associée au contrôle.")> _
    Public Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
        Set(ByVal Value As String)
            _ColumnName = Value
        End Set
    End Property

    ' ColumnType
    <DefaultValue(GetType(eFilterTextBoxColumnType), "String"), Category("Filtre"), Description("Type de donnée.")> _
    Public Property ColumnType() As eFilterTextBoxColumnType
        Get
            Return _ColumnType
        End Get
        Set(ByVal Value As eFilterTextBoxColumnType)
            _ColumnType = Value
        End Set
    End Property

    ' ColumnCast
    <Category("Filtre"), Description("Indique que la colonne est en réalité de type string et doit être convertie."), DefaultValue(False)> _
    Public Property ColumnCast() As Boolean
        Get
            Return _ColumnCast
        End Get
        Set(ByVal Value As Boolean)
            _ColumnCast = Value
        End Set
    End Property


    ' Engine
    <Category("Filtre"), Description("Moteur du support des données."), DefaultValue(GetType(eFilterTextBoxEngine), "Dataset")> _
Public Property Engine() As eFilterTextBoxEngine
        Get
            Return _Engine
        End Get
        Set(ByVal Value As eFilterTextBoxEngine)
            _Engine = Value
        End Set
    End Property

    ' TableAlias
    <Description("Alias de la table."), DefaultValue(""), Category("Filtre")> _
    Public Property TableAlias() As String
        Get
            Return _TableAlias
        End Get
        Set(ByVal Value As String)
            _TableAlias = Value
        End Set
    End Property

    ' DefaultOperatorIsEqual
    <Category("Filtre"), Description("Indique si l'opérateur par défaut est '='."), DefaultValue(False)> _
    Public Property DefaultOperatorIsEqual() As Boolean
        Get
            Return _DefaultOperatorIsEqual
        End Get
        Set(ByVal Value As Boolean)
            _DefaultOperatorIsEqual = Value
        End Set
    End Property

    ' SQLDateFormat
    <Category("Filtre"), Description("Format Date SQL imposé."), DefaultValue("")> _
    Public Property SQLDateFormat() As String
        Get
            Return _SQLDateFormat
        End Get
        Set(ByVal Value As String)
            ' Used only by the SQL Server date formatters when ColumnCast is set; an empty value
            ' selects their built-in pattern.
            _SQLDateFormat = Value
        End Set
    End Property
#End Region

#Region "Relation"

    ''' <summary>
    ''' The relation becomes active only when both names are non-blank after trimming; otherwise it
    ''' is just deactivated and the previous names stay stored. Trim is called on both arguments, so
    ''' Nothing raises a NullReferenceException.
    ''' </summary>
    Public Sub SetRelation(ByVal p_strRelationName As String, ByVal p_strColumnRelationName As String)
        If p_strColumnRelationName.Trim.Length > 0 AndAlso p_strRelationName.Trim.Length > 0 Then
            _strRelationName = p_strRelationName
            _strColumnRelationName = p_strColumnRelationName
            _blnRelationActive = True
        Else
            _blnRelationActive = False
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Determine si le filtre contient une seule valeur.
    ''' </summary>
    Public Function ContainsOneValue() As Boolean
        ' These characters mark a bound, list, range or wildcard; when none is present the text
        ' holds one plain value. '=' is not in the set, so '=abc' still counts as one value.
        Dim l_UnwantedCharacter() As Char = {"<"c, ">"c, ";"c, ":"c, "*"c, "%"c}
        ' Reads BoxText as typed, not lowercased and not cleaned of the error flag.
        If String.IsNullOrEmpty(Me.BoxText.Trim()) Then Return False
        ' Any non-blank boolean text counts as a single value, whatever it contains.
        If _ColumnType = eFilterTextBoxColumnType.Boolean Then
            Return True
        End If
        Return (Me.BoxText.IndexOfAny(l_UnwantedCharacter) = -1)
    End Function

    ''' <summary>
    ''' Récupère la valeur de la recherche si cette dernière est constituée d'une seule valeur.
    ''' </summary>
    Public Function GetOneValue() As String
        If Me.ContainsOneValue() = True Then
            ' Removes every '=' and the surrounding blanks and keeps the case, e.g. ' =Dupont '
            ' gives 'Dupont'.
            Return Me.BoxText.Replace("=", "").Trim
        End If
        ' An empty result means the text is blank or holds more than one value.
        Return ""
    End Function

    ''' <summary>
    ''' Returns True when the text is blank or was parsed into Filter. Returns False when a builder
    ''' returned "?"; in that case Filter is cleared and FilterErrorFlag is appended to the box
    ''' text.
    ''' </summary>
    Public Function BuildFilter() As Boolean
        Dim l_RC As Integer = -1
        Dim l_Filtre As String
        Dim l_Text As String
        _Filter = ""
        l_Filtre = ""

        '-- Prépare des valeurs en fonction du moteur
        f_Preparer_selon_moteur()

        '-- Efface toute trace d'erreur
        Me.BoxText = Me.BoxText.Replace(_FilterErrorFlag, "")
        ' The text is lowercased, so every value placed in the expression is lower case, e.g.
        ' 'Dupont' ends up as LIKE 'dupont*'. The error flag was stripped just before this.
        l_Text = Me.BoxText.Trim.ToLower

        ';-- Si vide
        If l_Text.Length = 0 Then
            _Filter = ""
            Return True
        End If

        ';-- Recherche un multi-combinaison de colonne (separateur = ';')
        If _ColumnName.IndexOf(";") > -1 Then
            ' The test is on ColumnName, not on the text; a ';' in the text selects the list
            ' builders further down instead.
            l_Filtre = f_Construire_filtrage_multicolonnes(l_Text)
        Else
            l_Filtre = f_Construire_filtrage_1_colonne(l_Text, _ColumnName)
        End If
        ' "?" is the error marker shared by every builder.
        If l_Filtre = "?" Then
            _Filter = ""
            l_RC = 0
            Me.BoxText = Me.BoxText & _FilterErrorFlag
        Else
            _Filter = l_Filtre
        End If
        ' l_RC stays -1 on success, so only the error branch makes the result False.
        Return (l_RC <> 0)
    End Function

#Region "Tools for Building filter"

    ''' <summary>
    ''' Prépare des propriétes en fonction du moteur.
    ''' </summary>
    Private Sub f_Preparer_selon_moteur()
        ' Must run before any builder, because f_Compter_Joker, f_Construire_Joker and the boolean
        ' builder read the values set here. SQL Server uses '%' and 1/0, DataSet uses '*' and
        ' True/False, and with ColumnCast both quote '1'/'0' because the column holds text.
        Select Case _Engine
            Case eFilterTextBoxEngine.SQLServer
                _Engine_Joker = "%"
                If _ColumnCast Then
                    _Engine_True = "'1'"
                    _Engine_False = "'0'"
                Else
                    _Engine_True = "1"
                    _Engine_False = "0"
                End If
            Case Else
                _Engine_Joker = "*"
                If _ColumnCast Then
                    _Engine_True = "'1'"
                    _Engine_False = "'0'"
                Else
                    _Engine_True = "True"
                    _Engine_False = "False"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds a date-only literal for the active engine. SQL Server without cast uses CONVERT style
    ''' 112. With cast it writes a quoted string in SQLDateFormat or, when that is empty, in a
    ''' year-day-month pattern. DataSet gets a #...# literal with the month first.
    ''' </summary>
    Private Function f_Date_ToLitteral(ByVal p_Date As Date) As String
        Dim l_Litteral As String
        Select Case _Engine
            Case eFilterTextBoxEngine.SQLServer
                '-- Ex: convert(datetime,'19871107',112)
                If _ColumnCast Then
                    If Not String.IsNullOrEmpty(_SQLDateFormat) Then
                        l_Litteral = "'" & p_Date.ToString(_SQLDateFormat) & "'"
                    Else
                        l_Litteral = "'" & p_Date.ToString("yyyy-dd-MM") & "'"
                    End If
                Else
                    l_Litteral = "CONVERT(datetime,'" & p_Date.ToString("yyyyMMdd") & "',112)"
                End If
            Case Else
                '-- Exemple: #07/11/1987#
                l_Litteral = "#" & p_Date.ToString("MM/dd/yyyy") & "#"
        End Select
        Return l_Litteral
    End Function

    ''' <summary>
    ''' Works like f_Date_ToLitteral but keeps the time: style 121 with milliseconds for SQL Server
    ''' without cast, and hours to seconds elsewhere. f_Preparer_Dates_SQL picks it when the time is
    ''' not midnight.
    ''' </summary>
    Private Function f_DateTime_ToLitteral(ByVal p_Date As Date) As String
        Dim l_Litteral As String
        Select Case _Engine
            Case eFilterTextBoxEngine.SQLServer
                '-- Exemple: convert(datetime,'1987-11-07 00:00:00.000',121)
                If _ColumnCast Then
                    If Not String.IsNullOrEmpty(_SQLDateFormat) Then
                        l_Litteral = "'" & p_Date.ToString(_SQLDateFormat) & "'"
                    Else
                        l_Litteral = "'" & p_Date.ToString("yyyy-dd-MM HH:mm:ss") & "'"
                    End If
                Else
                    l_Litteral = "CONVERT(datetime,'" & p_Date.ToString("yyyy-MM-dd HH:mm:ss.fff") & "',121)"
                End If
            Case Else
                '-- Exemple: #07/11/1987 00:00:00#
                l_Litteral = "#" & p_Date.ToString("MM/dd/yyyy HH:mm:ss") & "#"
        End Select
        Return l_Litteral
    End Function

    ''' <summary>
    ''' Masks time colons so the ':' range syntax in the numeric/date parser does not split a time.
    ''' A space followed by h:mm or hh:mm becomes H, a two-digit hour and N, a further ':ss' after
    ''' that N becomes Z, and spaces are then removed. E.g. '01/02/2020 10:13' becomes
    ''' '01/02/2020H10N13'. A colon without a space before its time, as in '01/02/2020:05/02/2020',
    ''' is left alone for range parsing.
    ''' </summary>
    Private Function f_Preparer_Dates_Filtre(ByVal p_Text As String) As String
        Dim l_Index As Integer
        Dim l_MaxIndex As Integer
        Dim l_Filtre_tmp As String
        l_Filtre_tmp = p_Text

        ' Stopping before Length-2 keeps l_Index+2 inside the string, because each pattern reads
        ' two characters after the colon.
        l_MaxIndex = l_Filtre_tmp.Length - 2
        l_Index = p_Text.IndexOf(":")
        Do Until l_Index < 0 OrElse l_Index >= l_MaxIndex
            ' At least three characters must come before the colon so the look-behind at l_Index-3
            ' stays in range.
            If (l_Index > 2) Then
                If l_Filtre_tmp.Chars(l_Index - 3) = "N"c Then
                    ';--13N15:20 ==> 13N15Z20
                    If Char.IsDigit(l_Filtre_tmp, l_Index - 2) _
                        And Char.IsDigit(l_Filtre_tmp, l_Index - 1) _
                        And Char.IsDigit(l_Filtre_tmp, l_Index + 1) _
                        And Char.IsDigit(l_Filtre_tmp, l_Index + 2) _
                    Then
                        ' The 'N' written by an earlier pass marks this colon as the seconds
                        ' separator of the same time.
                        l_Filtre_tmp = l_Filtre_tmp.Substring(0, l_Index) & "Z" & l_Filtre_tmp.Substring(l_Index + 1)
                    End If
                Else
                    If Char.IsWhiteSpace(l_Filtre_tmp, l_Index - 3) Then
                        ';--10 13:15 ==> 10H13N15
                        If Char.IsDigit(l_Filtre_tmp, l_Index - 2) _
                            And Char.IsDigit(l_Filtre_tmp, l_Index - 1) _
                            And Char.IsDigit(l_Filtre_tmp, l_Index + 1) _
                            And Char.IsDigit(l_Filtre_tmp, l_Index + 2) _
                        Then
                            ' The space becomes H and the colon N, so the length is unchanged and
                            ' later indexes stay valid.
                            l_Filtre_tmp = l_Filtre_tmp.Substring(0, l_Index - 3) & "H" & l_Filtre_tmp.Substring(l_Index - 2, 2) & "N" & l_Filtre_tmp.Substring(l_Index + 1)
                        End If
                    ElseIf Char.IsWhiteSpace(l_Filtre_tmp, l_Index - 2) Then
                        ';--3 1:15 ==> 3H01N15
                        If Char.IsDigit(l_Filtre_tmp, l_Index - 1) _
                            And Char.IsDigit(l_Filtre_tmp, l_Index + 1) _
                            And Char.IsDigit(l_Filtre_tmp, l_Index + 2) _
                        Then
                            ' A one-digit hour is padded to two digits, which makes the string one
                            ' character longer; that is why the bound is recomputed below.
                            l_Filtre_tmp = l_Filtre_tmp.Substring(0, l_Index - 2) & "H0" & l_Filtre_tmp.Substring(l_Index - 1, 1) & "N" & l_Filtre_tmp.Substring(l_Index + 1)
                        End If
                    End If
                End If
            End If
            ' Recomputed because the padding above can grow the string.
            l_MaxIndex = l_Filtre_tmp.Length - 2
            l_Index = l_Filtre_tmp.IndexOf(":", l_Index + 1)
        Loop
        Return l_Filtre_tmp.Replace(" ", "")
    End Function

    ''' <summary>
    ''' Analyse une date SQL (éventuellement partielle) et en déduit un filtrage qui doit s'appliquer sur une colonne.
    ''' </summary>
    ''' <param name="p_ColumnName">Nom de la colonne qui doit s'appliquer pour le filtrage de la date cherchée.</param>
    ''' <param name="p_Operateur">Type de recherche (par défaut est '='d).</param>
    ''' <param name="p_Valeur">Valeur de la date SQL à rechercher.</param>
    ''' <returns>True si tout se passe bien.</returns>
    Private Function f_Analyser_Dates_SQL(ByRef p_ColumnName As String, ByRef p_Operateur As String, ByRef p_Valeur As String) As Boolean
        ' On SQL Server a value that starts with a letter (Y/A year, Q/T quarter, M month) selects
        ' a date part. The letter is kept in _DatePartCharacter so a following bare number
        ' inherits it: 'y2019:2021' gives year(col)>=2019 AND year(col)<=2021. A different letter
        ' in the same value returns False. Other engines only accept full dates through
        ' f_Preparer_Dates_SQL.
        Dim l_DatePartCharacter As Char
        ' Values shorter than two characters, or '0', become 1 Jan 1900. Unused bound slots also
        ' reach here empty and take this branch; their operator is empty, so they are left out of
        ' the final expression.
        If p_Valeur.Length < 2 OrElse p_Valeur = "0" Then
            p_Valeur = f_DateTime_ToLitteral(New Date(1900, 1, 1))
            Return True
        End If
        ' Upper-cased so the lowercased input 'y' matches the 'Y' case later on.
        l_DatePartCharacter = p_Valeur.ToUpper.Chars(0)
        If _Engine = eFilterTextBoxEngine.SQLServer Then
            If Char.IsDigit(l_DatePartCharacter) Then
                ' No part letter has been chosen yet, so a value that starts with a digit is a
                ' full date.
                If _DatePartCharacter = Nothing Then
                    Return f_Preparer_Dates_SQL(p_Operateur, p_Valeur)
                Else
                    ' Once a part letter is chosen, a number shorter than five characters is that
                    ' part's number; longer values are parsed as full dates.
                    If (p_Valeur.Length < 5) Then
                        If Not f_Controler_valeur_numerique(p_Valeur) Then Return False
                        Return f_Preparer_Element_Dates_SQL(p_ColumnName, p_Operateur, p_Valeur)
                    Else
                        Return f_Preparer_Dates_SQL(p_Operateur, p_Valeur)
                    End If
                End If
            Else
                If _DatePartCharacter = Nothing Then
                    _DatePartCharacter = l_DatePartCharacter
                Else
                    If _DatePartCharacter <> l_DatePartCharacter Then Return False
                End If
                ' Drops the letter; what remains must be digits, checked next.
                p_Valeur = p_Valeur.Substring(1)
                If Not f_Controler_valeur_numerique(p_Valeur) Then Return False
                Return f_Preparer_Element_Dates_SQL(p_ColumnName, p_Operateur, p_Valeur)
            End If
        Else
            Return f_Preparer_Dates_SQL(p_Operateur, p_Valeur)
        End If
    End Function

    ''' <summary>
    ''' Rewrites the column and the value by reference for the part in _DatePartCharacter: year(col)
    ''' or month(col) with the value unchanged, except that a quarter becomes its month span. E.g.
    ''' q2 covers months 4 to 6, so '&gt;' gives &gt;6, '&gt;=' &gt;=4, '&lt;' &lt;4, '&lt;='
    ''' &lt;=6, '&lt;&gt;' NOT IN (4,5,6) and '=' IN (4,5,6). Any other letter returns False.
    ''' </summary>
    Private Function f_Preparer_Element_Dates_SQL(ByRef p_ColumnName As String, ByRef p_Operateur As String, ByRef p_Valeur As String) As Boolean
        Dim l_DateDebutTrim As Integer
        Dim l_DateFinTrim As Integer
        Select Case _DatePartCharacter
            Case "A"c, "Y"c '-- Annee, Year
                p_ColumnName = "year(" & p_ColumnName & ")"
            Case "Q"c, "T"c ';-- Quarter, Trimestre
                p_ColumnName = "month(" & p_ColumnName & ")"
                l_DateDebutTrim = CInt((Val(p_Valeur) - 1) * 3 + 1) ';1,4,7,10
                l_DateFinTrim = CInt(Val(p_Valeur) * 3) ';3,6,9,12
                Select Case p_Operateur
                    Case ">"
                        p_Valeur = l_DateFinTrim
                    Case ">="
                        p_Valeur = l_DateDebutTrim
                    Case "<"
                        p_Valeur = l_DateDebutTrim
                    Case "<="
                        p_Valeur = l_DateFinTrim
                    Case "<>"
                        p_Operateur = " NOT IN "
                        ' The middle month is start+1, since each quarter spans exactly three
                        ' months.
                        p_Valeur = "(" & l_DateDebutTrim & "," & l_DateDebutTrim + 1 & "," & l_DateFinTrim & ")"
                    Case Else
                        p_Operateur = " IN "
                        p_Valeur = "(" & l_DateDebutTrim & "," & l_DateDebutTrim + 1 & "," & l_DateFinTrim & ")"
                End Select
            Case "M"c ';-- Mois, Month
                p_ColumnName = "month(" & p_ColumnName & ")"
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Prépare une date SQL (éventuellement partielle) au format SQL classique.
    ''' </summary>
    ''' <param name="p_Operateur">Type de recherche (par défaut est '='d).</param>
    ''' <param name="p_Valeur">Valeur de la date SQL à rechercher.</param>
    ''' <returns>True si tout se passe bien.</returns>
    Private Function f_Preparer_Dates_SQL(ByRef p_Operateur As String, ByRef p_Valeur As String) As Boolean
        Dim l_DateSQL As Date
        Dim l_AjouterUnJour As Boolean = False
        ' With no time (no H left by f_Preparer_Dates_Filtre), '>' d and '<=' d are widened to
        ' whole days. They become '>=' d+1 and '<' d+1, so '<=' d matches up to, but not
        ' including, the next midnight.
        If p_Operateur = ">" AndAlso p_Valeur.IndexOf("H") = -1 Then
            l_AjouterUnJour = True
            p_Operateur = ">="
        End If
        If p_Operateur = "<=" AndAlso p_Valeur.IndexOf("H") = -1 Then
            l_AjouterUnJour = True
            p_Operateur = "<"
        End If
        ' Undoes the masking from f_Preparer_Dates_Filtre, e.g. '01/02/2020H10N13' becomes
        ' '01/02/2020 10:13'.
        p_Valeur = p_Valeur.Replace("H", " ").Replace("N", ":").Replace("Z", ":")
        ' IsDate and CDate parse with the current culture, so the accepted day/month order follows
        ' the machine settings. Text that does not parse returns False and becomes "?" upstream.
        If IsDate(p_Valeur) Then
            l_DateSQL = CDate(p_Valeur)
            If l_AjouterUnJour Then l_DateSQL = l_DateSQL.AddDays(1)
            ' A midnight value gets the date-only literal; any other time gets the date-time
            ' literal.
            If Date.Compare(l_DateSQL.Date, l_DateSQL) = 0 Then
                p_Valeur = f_Date_ToLitteral(l_DateSQL)
            Else
                p_Valeur = f_DateTime_ToLitteral(l_DateSQL)
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Called only when ColumnCast is set, so a text column can be compared as a number. Integer
    ''' and Decimal/Pourcent are converted: CAST to integer or decimal(15,2) on SQL Server, CONVERT
    ''' to System.Int32 or System.Decimal for DataSet. Other types pass through unchanged.
    ''' </summary>
    Private Function f_Preparer_Cast_Colonne(ByVal p_ColumnName As String) As String
        Dim l_ColumnName As String
        Select Case _Engine
            Case eFilterTextBoxEngine.SQLServer
                Select Case _ColumnType
                    Case eFilterTextBoxColumnType.Integer
                        l_ColumnName = "CAST(" & p_ColumnName & " AS integer)"
                    Case eFilterTextBoxColumnType.Pourcent, eFilterTextBoxColumnType.Decimal
                        l_ColumnName = "CAST(" & p_ColumnName & " AS decimal(15,2))"
                    Case Else
                        l_ColumnName = p_ColumnName
                End Select
            Case eFilterTextBoxEngine.DataSet
                Select Case _ColumnType
                    Case eFilterTextBoxColumnType.Integer
                        l_ColumnName = "CONVERT(" & p_ColumnName & ",'System.Int32')"
                    Case eFilterTextBoxColumnType.Pourcent, eFilterTextBoxColumnType.Decimal
                        l_ColumnName = "CONVERT(" & p_ColumnName & ",'System.Decimal')"
                    Case Else
                        l_ColumnName = p_ColumnName
                End Select
            Case Else
                l_ColumnName = p_ColumnName
        End Select
        Return l_ColumnName
    End Function

    ''' <summary>
    ''' Prépare une valeur transformer de type time span 1min 10h 1day 7j.
    ''' </summary>
    ''' <param name="p_Valeur">Valeur de la date SQL à rechercher.</param>
    ''' <returns>True si tout se passe bien.</returns>
    Private Function f_Preparer_MinTimeSpan_SQL(ByRef p_Valeur As String) As Boolean
        ' Reads an optional day count ending in d or j, an hour count ending in h or ':' and a
        ' minute count with an optional m, in that order. Every part is optional, so an empty
        ' string matches.
        Dim l_Regex As New Regex("^((?<day>\d+)[dj])?((?<hour>\d+)[h:])?((?<min>\d+)m?)?$", RegexOptions.IgnoreCase)
        Dim l_Match As Match = l_Regex.Match(p_Valeur)
        If Not l_Match.Success Then Return False
        Dim l_day As Integer = Val(l_Match.Groups("day").Value)
        Dim l_Hour As Integer = Val(l_Match.Groups("hour").Value)
        Dim l_min As Integer = Val(l_Match.Groups("min").Value)
        ' Gives total minutes, e.g. '1d2h30m' is 1*1440 + 2*60 + 30 = 1590. Missing parts count as
        ' 0.
        p_Valeur = (l_day * (24 * 60) + l_Hour * 60 + l_min)
        Return True
    End Function

    ''' <summary>
    ''' Controle une valeur de type numérique.
    ''' </summary>
    ''' <param name="p_Text">Valeur à tester.</param>
    ''' <returns>True si la valeur est acceptée, False dans les autres cas.</returns>
    Private Function f_Controler_valeur_numerique(ByVal p_Text As String) As Boolean
        Dim l_Char As Char
        Dim l_PointDeja_Presente As Boolean
        Dim l_RC As Boolean
        l_PointDeja_Presente = False
        l_RC = True
        ' Accepts digits only, plus one '.' for Decimal or Pourcent. A sign, a space, a comma or
        ' an empty string fails, so '12.5' passes for Decimal but not for Integer.
        If p_Text.Length > 0 Then
            For l_Index As Integer = 0 To p_Text.Length - 1
                l_Char = p_Text.Chars(l_Index)
                If l_Char = "." Then
                    If (_ColumnType = eFilterTextBoxColumnType.Decimal OrElse _ColumnType = eFilterTextBoxColumnType.Pourcent) Then
                        If Not l_PointDeja_Presente Then
                            l_PointDeja_Presente = True
                        Else
                            l_RC = False
                            Exit For
                        End If
                    Else
                        l_RC = False
                        Exit For
                    End If
                ElseIf Not Char.IsDigit(l_Char) Then
                    l_RC = False
                    Exit For
                End If
            Next
        Else
            l_RC = False
        End If
        Return l_RC
    End Function
#End Region

#Region "Build Filter (Method)"

    ''' <summary>
    ''' Builds the same text against each ';'-separated column, ORs the results and puts them in
    ''' parentheses. E.g. columns 'nom;prenom' with 'du' give (nom LIKE 'du*' OR prenom LIKE 'du*')
    ''' on DataSet. When the first column yields "?", that marker is returned alone so BuildFilter
    ''' flags the error.
    ''' </summary>
    Private Function f_Construire_filtrage_multicolonnes(ByVal p_Text As String) As String
        Dim l_Filtre As String
        Dim l_Cols() As String = _ColumnName.Split(";"c)
        l_Filtre = f_Construire_filtrage_1_colonne(p_Text, l_Cols(0))
        If l_Filtre <> "?" Then
            For l_Col As Integer = 1 To l_Cols.Length - 1
                l_Filtre = l_Filtre & " OR " & f_Construire_filtrage_1_colonne(p_Text, l_Cols(l_Col))
            Next
            l_Filtre = "(" & l_Filtre & ")"
        End If
        Return l_Filtre
    End Function

    ''' <summary>
    ''' Resolves the column expression (parent relation first, then alias prefix, then bare name)
    ''' and applies the optional cast. Text with an unescaped ';' then goes to the list builders,
    ''' and all other text to the simple builders.
    ''' </summary>
    Private Function f_Construire_filtrage_1_colonne(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_ColumnName As String

        If _blnRelationActive = False Then
            If String.IsNullOrEmpty(_TableAlias) Then
                l_ColumnName = p_ColumnName
            Else
                l_ColumnName = _TableAlias & "." & p_ColumnName
            End If
        Else
            l_ColumnName = " Parent(" & _strRelationName & ")." & _strColumnRelationName
        End If

        If _ColumnCast Then
            l_ColumnName = f_Preparer_Cast_Colonne(l_ColumnName)
        End If

        ' An inner '<>' starts an exclusion item, so a ';' is inserted before it to force the list
        ' path. A leading '<>' is left for the simple builders, which use it to negate a single
        ' value.
        If Not p_Text.StartsWith("<>") AndAlso p_Text.Contains("<>") Then
            ';--  a ; <> b ==> a ;<> b
            p_Text = p_Text.Replace("<>", ";<>")
        End If

        ' '\;' is an escaped literal semicolon and does not start a list.
        If (p_Text.Replace("\;", "").IndexOf(";") > -1) Then
            Return f_Construire_filtrage_liste(p_Text, l_ColumnName)
        Else
            Return f_Construire_filtrage_simple(p_Text, l_ColumnName)
        End If
    End Function

#Region "Filtrage Simple"

    Private Function f_Construire_filtrage_simple(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String
        l_Filtre = ""
        ' Normalises the text for the type before parsing. String/Text map both '%' and '*' to the
        ' engine joker and unescape '\;'. Numeric types drop spaces and accept ',' as the decimal
        ' point. Dates mask their time colons, and durations shorten unit words to the letters the
        ' regex in f_Preparer_MinTimeSpan_SQL expects.
        Select Case _ColumnType
            Case eFilterTextBoxColumnType.String, eFilterTextBoxColumnType.Text
                p_Text = p_Text.Replace("%", _Engine_Joker).Replace("*", _Engine_Joker).Replace("\;", ";")
                l_Filtre = f_Construire_filtrage_simple_string(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.Integer, eFilterTextBoxColumnType.Decimal, eFilterTextBoxColumnType.Pourcent
                p_Text = p_Text.Replace(" ", "").Replace(",", ".")
                l_Filtre = f_Construire_filtrage_simple_numeric_date(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.Date, eFilterTextBoxColumnType.DateTime
                p_Text = f_Preparer_Dates_Filtre(p_Text)
                l_Filtre = f_Construire_filtrage_simple_numeric_date(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.MinTimeSpan
                ' E.g. '1 day 2h 30 min' becomes '1d2h30m'.
                p_Text = p_Text.ToLower.Replace("min", "m").Replace("day", "d").Replace("jour", "j").Replace(" ", "")
                l_Filtre = f_Construire_filtrage_simple_numeric_date(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.Boolean
                l_Filtre = f_Construire_filtrage_simple_boolean(p_Text, p_ColumnName)
            Case Else
                ' Unhandled column types report an error.
                l_Filtre = "?"
        End Select
        Return l_Filtre
    End Function


    ''' <summary>
    ''' Parses numbers, dates and durations one character at a time. l_Etape tracks what is being
    ''' read: 1 the value after '&lt;' (upper bound), 2 the value after '&gt;' (lower bound), 3 a
    ''' single value with '=' or '&lt;&gt;'. E.g. '5' gives col=5, '&lt;&gt;5' col&lt;&gt;5,
    ''' '&lt;5&gt;2' col&gt;2 AND col&lt;5, and '10:20' (rewritten '&gt;=10&lt;=20') col&gt;=10 AND
    ''' col&lt;=20. Any character out of place sets l_OK to False and the result becomes "?".
    ''' </summary>
    Private Function f_Construire_filtrage_simple_numeric_date(ByVal p_Text As String, ByVal p_ColumnName As String) As String

        Dim l_carac As Char
        Dim l_OK As Boolean
        Dim l_Filtre As String = ""
        Dim l_Debut_SQL As String = ""
        Dim l_Fin_SQL As String = ""
        Dim l_Valeur_SQL As String = ""
        Dim l_valeur As String
        Dim l_Operateur_valeur1 As String
        Dim l_Etape As Short
        Dim l_Pos As Integer
        Dim l_Egal_present As Boolean
        Dim l_Exclure As Boolean = False
        Dim l_Valeur1_Operateur As String
        Dim l_Valeur1_Valeur As String
        Dim l_Valeur2_Operateur As String
        Dim l_Valeur2_Valeur As String
        l_Valeur2_Operateur = ""
        l_Valeur1_Operateur = ""
        l_Operateur_valeur1 = ""
        l_Valeur2_Valeur = ""
        l_Valeur1_Valeur = ""
        l_valeur = ""

        l_OK = True
        l_Egal_present = False
        l_Etape = 0
        ' Each bound gets its own copy of the column, because f_Analyser_Dates_SQL may rewrite it
        ' by reference, e.g. into year(col).
        l_Fin_SQL = p_ColumnName
        l_Valeur_SQL = p_ColumnName
        l_Debut_SQL = p_ColumnName

        ' Cleared so a part letter from a previous call, such as an earlier list item, does not
        ' carry over.
        _DatePartCharacter = Nothing

        '-- Si minimum nombre ou minimum date, alors controles des 2 points, ex: "10::20"
        If _ColumnType <> eFilterTextBoxColumnType.MinTimeSpan Then
            ' 'a::b' becomes '>a<b' (exclusive) and 'a:b' becomes '>=a<=b' (inclusive). This is
            ' skipped for durations, where ':' separates hours from minutes.
            l_Pos = p_Text.IndexOf("::")
            If l_Pos > -1 Then
                p_Text = ">" & p_Text.Replace("::", "<")
            End If

            ' Runs after '::' has been replaced, so only single colons remain here.
            l_Pos = p_Text.IndexOf(":")
            If l_Pos > -1 Then
                p_Text = ">=" & p_Text.Replace(":", "<=")
            End If
        End If

        '-- boucle filtrage lettre par lettre
        For ii = 0 To p_Text.Length - 1
            l_carac = p_Text.Chars(ii)
            If Char.IsDigit(l_carac) Then
                '-- Caractere chiffre
                Select Case l_Etape
                    Case 1
                        l_Valeur1_Valeur = l_Valeur1_Valeur & l_carac
                    Case 2
                        l_Valeur2_Valeur = l_Valeur2_Valeur & l_carac
                    Case 3
                        l_valeur = l_valeur & l_carac
                    Case Else
                        ' A digit before any operator starts a single '=' value.
                        l_Etape = 3
                        l_Operateur_valeur1 = "="
                        l_valeur = l_carac
                End Select
            Else
                Select Case l_carac
                    ' Only Decimal and Pourcent accept '.', so a date written with '.' separators
                    ' fails here.
                    Case "."c
                        '-- Caracteres autorises dans un nombre...
                        If (_ColumnType = eFilterTextBoxColumnType.Decimal OrElse _ColumnType = eFilterTextBoxColumnType.Pourcent) Then
                            ' l_Egal_present is set once a '.' is consumed and cleared by '<', '>'
                            ' and '='; a second '.' in the same value therefore fails. A leading
                            ' '.' is completed as '0.', e.g. '.5' gives 0.5.
                            If Not l_Egal_present Then
                                Select Case l_Etape
                                    Case 1
                                        If l_Valeur1_Valeur.Length = 0 Then
                                            l_Valeur1_Valeur = "0."
                                        ElseIf Char.IsDigit(l_Valeur1_Valeur.Chars(l_Valeur1_Valeur.Length - 1)) Then
                                            l_Valeur1_Valeur = l_Valeur1_Valeur & "."
                                        Else
                                            l_OK = False
                                            Exit For
                                        End If
                                    Case 2
                                        If l_Valeur2_Valeur.Length = 0 Then
                                            l_Valeur2_Valeur = "0."
                                        ElseIf Char.IsDigit(l_Valeur2_Valeur.Chars(l_Valeur2_Valeur.Length - 1)) Then
                                            l_Valeur2_Valeur = l_Valeur2_Valeur & "."
                                        Else
                                            l_OK = False
                                            Exit For
                                        End If
                                    Case 3
                                        If l_valeur.Length = 0 Then
                                            l_valeur = "0."
                                        ElseIf Char.IsDigit(l_valeur.Chars(l_valeur.Length - 1)) Then
                                            l_valeur = l_valeur & "."
                                        Else
                                            l_OK = False
                                            Exit For
                                        End If
                                    Case Else
                                        l_Etape = 3
                                        l_Operateur_valeur1 = "="
                                        l_valeur = "0."

                                End Select
                                l_Egal_present = True
                            Else
                                l_OK = False
                                Exit For
                            End If
                        Else
                            l_OK = False
                            Exit For
                        End If
                    Case "-"c
                        '-- Caracteres autorises dans un nombre...
                        If (_ColumnType = eFilterTextBoxColumnType.Decimal Or _ColumnType = eFilterTextBoxColumnType.Integer) Then
                            Select Case l_Etape
                                Case 1
                                    If l_Valeur1_Valeur.Length = 0 Then
                                        l_Valeur1_Valeur = l_carac
                                    Else
                                        l_OK = False
                                        Exit For
                                    End If
                                Case 2
                                    If l_Valeur2_Valeur.Length = 0 Then
                                        l_Valeur2_Valeur = l_carac
                                    Else
                                        l_OK = False
                                        Exit For
                                    End If
                                Case 3
                                    If l_valeur.Length = 0 Then
                                        l_valeur = l_carac
                                    Else
                                        l_OK = False
                                        Exit For
                                    End If
                                Case Else
                                    l_Etape = 3
                                    l_Operateur_valeur1 = "="
                                    l_valeur = l_carac

                            End Select
                        ElseIf (_ColumnType = eFilterTextBoxColumnType.Date Or _ColumnType = eFilterTextBoxColumnType.DateTime Or _ColumnType = eFilterTextBoxColumnType.MinTimeSpan) Then
                            ' For dates and durations '-' is simply part of the value, e.g. a date
                            ' separator.
                            Select Case l_Etape
                                Case 1
                                    l_Valeur1_Valeur = l_Valeur1_Valeur & l_carac
                                Case 2
                                    l_Valeur2_Valeur = l_Valeur2_Valeur & l_carac
                                Case 3
                                    l_valeur = l_valeur & l_carac
                                Case Else
                                    l_Etape = 3
                                    l_Operateur_valeur1 = "="
                                    l_valeur = l_carac
                            End Select
                        Else
                            l_OK = False
                            Exit For
                        End If
                    Case "<"c
                        Select Case l_Etape
                            Case 1, 3
                                l_OK = False
                                Exit For
                            Case 2
                                ' '<' after a completed lower bound opens the upper bound, as in
                                ' '>2<5'. It fails if an upper bound already exists or the lower
                                ' value is still empty.
                                If l_Valeur1_Operateur.Length > 0 Or l_Valeur2_Valeur.Length = 0 Then
                                    l_OK = False
                                    Exit For
                                Else
                                    l_Etape = 1
                                    l_Valeur1_Operateur = "<"
                                End If
                            Case Else
                                l_Etape = 1
                                l_Valeur1_Operateur = "<"
                        End Select
                        l_Egal_present = False
                    Case ">"c
                        Select Case l_Etape
                            Case 2, 3
                                l_OK = False
                                Exit For
                            Case 1
                                If l_Valeur2_Operateur.Length > 0 Then
                                    l_OK = False
                                    Exit For
                                End If
                                ' '<' followed directly by '>' is the not-equal operator, so the
                                ' pending upper bound becomes a single '<>' value.
                                If l_Valeur1_Valeur.Length = 0 Then
                                    '-- "<>" : valeur differente
                                    l_Etape = 3
                                    l_Operateur_valeur1 = "<>"
                                    l_Valeur1_Operateur = ""
                                Else
                                    ' In '<5>2' the upper bound is complete, so '>' opens the
                                    ' lower bound.
                                    l_Etape = 2
                                    l_Valeur2_Operateur = ">"
                                End If
                            Case Else
                                l_Etape = 2
                                l_Valeur2_Operateur = ">"
                        End Select
                        l_Egal_present = False
                    Case "="c
                        Select Case l_Etape
                            Case 1
                                ' '=' only extends a bare '<' or '>' into '<=' or '>=' before its
                                ' value; at the start it means equality.
                                If l_Valeur1_Operateur = "<" And l_Valeur1_Valeur.Length = 0 Then
                                    l_Valeur1_Operateur = l_Valeur1_Operateur & "="
                                Else
                                    l_OK = False
                                    Exit For
                                End If
                            Case 2
                                If l_Valeur2_Operateur = ">" And l_Valeur2_Valeur.Length = 0 Then
                                    l_Valeur2_Operateur = l_Valeur2_Operateur & "="
                                Else
                                    l_OK = False
                                    Exit For
                                End If
                            Case 3
                                l_OK = False
                                Exit For
                            Case Else
                                l_Etape = 3
                                l_Operateur_valeur1 = "="
                        End Select
                        l_Egal_present = False
                    Case Else
                        ' Letters and separators are kept as value text only for date and duration
                        ' types, e.g. 'y2020', '01/02/2020' or '2h30'; numeric types reject them.
                        If (_ColumnType = eFilterTextBoxColumnType.Date Or _ColumnType = eFilterTextBoxColumnType.DateTime Or _ColumnType = eFilterTextBoxColumnType.MinTimeSpan) Then
                            Select Case l_Etape
                                Case 1
                                    l_Valeur1_Valeur = l_Valeur1_Valeur & l_carac
                                Case 2
                                    l_Valeur2_Valeur = l_Valeur2_Valeur & l_carac
                                Case 3
                                    l_valeur = l_valeur & l_carac
                                Case Else
                                    l_Etape = 3
                                    l_Operateur_valeur1 = "="
                                    l_valeur = l_carac
                            End Select
                        Else
                            l_OK = False
                            Exit For
                        End If
                End Select
            End If
        Next

        '-- Verif des données saisies
        Select Case _ColumnType
            Case eFilterTextBoxColumnType.Date, eFilterTextBoxColumnType.DateTime
                If (l_Operateur_valeur1.Length > 0) Then
                    If (l_valeur.Length = 0) Then
                        l_OK = False
                    Else
                        ' A single date that starts with a digit is widened into a range on the
                        ' same value. '=d' becomes '>=d' plus '<=d', which f_Preparer_Dates_SQL
                        ' turns into >=d AND <d+1 day when no time is given. '<>d' gets the same
                        ' range wrapped in NOT (...).
                        If Char.IsDigit(l_valeur.Chars(0)) Then
                            l_Exclure = (l_Operateur_valeur1 = "<>")
                            l_Valeur1_Operateur = "<="
                            l_Valeur1_Valeur = l_valeur
                            l_Valeur2_Operateur = ">="
                            l_Valeur2_Valeur = l_valeur
                            l_Operateur_valeur1 = ""
                            l_valeur = ""
                        Else
                            ' A value that starts with a letter, such as 'q2', keeps its operator
                            ' and is handled as a date part.
                            l_OK = f_Analyser_Dates_SQL(l_Debut_SQL, l_Operateur_valeur1, l_valeur)
                        End If
                    End If
                End If
                ' The lower bound is analysed before the upper one, so a bare number in the upper
                ' bound inherits the lower bound's part letter. Empty slots also pass through
                ' here.
                If (l_OK) Then l_OK = f_Analyser_Dates_SQL(l_Fin_SQL, l_Valeur2_Operateur, l_Valeur2_Valeur)
                If (l_OK) Then l_OK = f_Analyser_Dates_SQL(l_Valeur_SQL, l_Valeur1_Operateur, l_Valeur1_Valeur)

            Case eFilterTextBoxColumnType.MinTimeSpan
                ' Each slot is converted to total minutes. Empty slots match the regex and become
                ' 0 but are dropped below, because their operator is empty.
                If (l_OK) Then l_OK = f_Preparer_MinTimeSpan_SQL(l_Valeur1_Valeur)
                If (l_OK) Then l_OK = f_Preparer_MinTimeSpan_SQL(l_Valeur2_Valeur)
                If (l_OK) Then l_OK = f_Preparer_MinTimeSpan_SQL(l_valeur)
            Case Else
                ';--Controle que l'operateur est toujours accompagne de sa valeur
                If Not String.IsNullOrEmpty(l_Operateur_valeur1) AndAlso String.IsNullOrEmpty(l_valeur) Then
                    l_OK = False
                End If
                If Not String.IsNullOrEmpty(l_Valeur1_Operateur) AndAlso String.IsNullOrEmpty(l_Valeur1_Valeur) Then
                    l_OK = False
                End If
                If Not String.IsNullOrEmpty(l_Valeur2_Operateur) AndAlso String.IsNullOrEmpty(l_Valeur2_Valeur) Then
                    l_OK = False
                End If
        End Select

        '-- Finalisation du filtre
        If l_OK Then
            '-- Filtrage
            If l_Operateur_valeur1.Length > 0 Then
                ' A single value wins. Otherwise the lower bound is used, ANDed with the upper
                ' bound when there is one, or the upper bound alone.
                l_Filtre = l_Debut_SQL & l_Operateur_valeur1 & l_valeur
            Else
                If l_Valeur2_Operateur.Length > 0 Then
                    l_Filtre = l_Fin_SQL & l_Valeur2_Operateur & l_Valeur2_Valeur
                    If l_Valeur1_Operateur.Length > 0 Then
                        l_Filtre = l_Filtre & " AND " & l_Valeur_SQL & l_Valeur1_Operateur & l_Valeur1_Valeur
                    End If
                Else
                    l_Filtre = l_Valeur_SQL & l_Valeur1_Operateur & l_Valeur1_Valeur
                End If
            End If
            ' Set only for a digit-led date typed with '<>', so the whole widened range is
            ' excluded.
            If l_Exclure Then l_Filtre = "NOT (" & l_Filtre & ")"
        Else
            l_Filtre = "?"
        End If

        Return l_Filtre
    End Function

    ''' <summary>
    ''' Builds a string comparison: bounds and ranges go through
    ''' f_Construire_filtrage_simple_string_bornes, a lone joker becomes a non-blank test, one or
    ''' two jokers go through f_Construire_Joker, and plain text becomes a prefix LIKE or an
    ''' equality. On DataSet, 'dup' gives col LIKE 'dup*', '=dup' gives col='dup' and '&lt;&gt;dup'
    ''' gives NOT col LIKE 'dup*'.
    ''' </summary>
    Private Function f_Construire_filtrage_simple_string(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = "?"
        Dim l_Nb_Jokers As Integer
        Dim l_Debut_SQL As String = ""
        Dim l_Egal_SQL As String = "="
        l_Nb_Jokers = 0

        ';-- plage ( min1=>= ... =<max1 )
        Dim l_Pos As Integer = p_Text.IndexOf("::")
        If l_Pos > -1 Then
            p_Text = ">" & p_Text.Replace("::", "<")
        End If

        l_Pos = p_Text.IndexOf(":")
        If l_Pos > -1 Then
            p_Text = ">=" & p_Text.Replace(":", "<=")
        End If

        ' Counted before the '<>' prefix and the quotes are removed; neither contains a joker, so
        ' the count stays right.
        l_Nb_Jokers = f_Compter_Joker(p_Text)

        ' For String columns a bare '<>' means 'not empty': with the text cleared it ends as
        ' col<>''.
        If p_Text = "<>" Then
            l_Debut_SQL = " NOT "
            l_Egal_SQL = "<>"
            p_Text = ""
        ElseIf p_Text.StartsWith("<>") Then
            l_Debut_SQL = " NOT "
            l_Egal_SQL = "<>"
            p_Text = p_Text.Substring(2).TrimStart
        End If

        '-- Suppression des "'"
        p_Text = (p_Text.Trim).Trim("'"c, """"c)
        p_Text = p_Text.Replace("'", "''")

        '-- Controle syntaxe
        '--      = str
        If p_Text.StartsWith("=") Then
            ' Explicit operators are accepted for String only; Text columns return "?".
            If (_ColumnType = eFilterTextBoxColumnType.String) Then
                l_Filtre = p_ColumnName & l_Egal_SQL & "'" & p_Text.Substring(1).TrimStart & "'"
            Else
                l_Filtre = "?"
            End If
        ElseIf p_Text.StartsWith(">") OrElse p_Text.StartsWith("<") Then
            If (_ColumnType = eFilterTextBoxColumnType.String) Then
                l_Filtre = f_Construire_filtrage_simple_string_bornes(p_Text, p_ColumnName)
            Else
                l_Filtre = "?"
            End If
            '-- Joker seul
        ElseIf p_Text = _Engine_Joker Then
            ' A lone joker matches any non-blank value, tested with LEN after trimming: RTRIM on
            ' SQL Server, TRIM in DataSet expressions.
            Select Case _Engine
                Case eFilterTextBoxEngine.SQLServer
                    l_Filtre = "LEN(RTRIM(" & p_ColumnName & "))>0"
                Case Else
                    l_Filtre = "LEN(TRIM(" & p_ColumnName & "))>0"
            End Select
            '-- Champ avec joker
        ElseIf l_Nb_Jokers > 2 Then
            ' More than two jokers is reported as an error.
            l_Filtre = "?"
        ElseIf l_Nb_Jokers > 0 Then
            l_Filtre = f_Construire_Joker(p_Text, l_Nb_Jokers, p_ColumnName)
            If (l_Filtre <> "?") Then l_Filtre = l_Debut_SQL & l_Filtre
        ElseIf _ColumnType = eFilterTextBoxColumnType.String Then
            ';-- Champ sans joker, on ajoute des jokers implicites...
            If _DefaultOperatorIsEqual OrElse p_Text.Length = 0 Then
                ' Equality is used when DefaultOperatorIsEqual is set or the text is empty;
                ' otherwise an implicit trailing joker gives a starts-with search.
                l_Filtre = p_ColumnName & l_Egal_SQL & "'" & p_Text & "'"
            Else
                l_Filtre = l_Debut_SQL & p_ColumnName & " LIKE '" & p_Text & _Engine_Joker & "'"
            End If
        Else
            ' Text columns always use the starts-with LIKE.
            l_Filtre = l_Debut_SQL & p_ColumnName & " LIKE '" & p_Text & _Engine_Joker & "'"
        End If

        Return l_Filtre
    End Function

    ''' <summary>
    ''' The leading operator sets one bound, and the opposite operator, found later in the text,
    ''' sets the other; each value is trimmed and quoted. E.g. 'a:m' arrives as '&gt;=a&lt;=m' and
    ''' gives col&gt;= 'a' AND col&lt;= 'm', while '&gt;m' alone gives col&gt; 'm'.
    ''' </summary>
    Private Function f_Construire_filtrage_simple_string_bornes(ByVal p_Text As String, ByVal p_ColumnName As String) As String

        Dim l_Operateur_Inf As String
        Dim l_Operateur_Sup As String
        Dim l_Valeur_Sup As String
        Dim l_Valeur_Inf As String
        Dim l_Pos As Integer
        Dim l_Filtre As String = "?"

        '-- Controle syntaxe
        '--      >=valeurmini<valeurmax
        '--      >valeurmini<valeurmax
        '--      <=valeurmax>valeurmini
        '--      <valeurmax>valeurmini
        If (p_Text.StartsWith(">=")) Then
            l_Operateur_Inf = ">="
            l_Operateur_Sup = "<"
        ElseIf (p_Text.StartsWith(">")) Then
            l_Operateur_Inf = ">"
            l_Operateur_Sup = "<"
        ElseIf (p_Text.StartsWith("<=")) Then
            l_Operateur_Inf = "<="
            l_Operateur_Sup = ">"
        ElseIf (p_Text.StartsWith("<")) Then
            l_Operateur_Inf = "<"
            l_Operateur_Sup = ">"
        Else
            Return "?"
        End If
        ' An operator with nothing after it is an error.
        If p_Text.Length = l_Operateur_Inf.Length Then
            Return "?"
        End If

        l_Pos = p_Text.IndexOf(l_Operateur_Sup)
        If l_Pos = -1 Then
            l_Filtre = p_ColumnName & l_Operateur_Inf & " '" & p_Text.Substring(l_Operateur_Inf.Length).Trim & "'"
        Else
            ' A '=' right after the second operator makes that bound inclusive.
            If l_Pos < p_Text.Length - 1 AndAlso p_Text.Substring(l_Pos + 1, 1) = "=" Then
                l_Operateur_Sup = l_Operateur_Sup & "="
            End If
            ' Both segments must be non-empty: something between the two operators and something
            ' after the second one.
            If l_Pos > l_Operateur_Inf.Length AndAlso l_Pos < p_Text.Length - l_Operateur_Sup.Length Then
                l_Valeur_Inf = p_Text.Substring(l_Operateur_Inf.Length, l_Pos - l_Operateur_Inf.Length).Trim
                l_Valeur_Sup = p_Text.Substring(l_Pos + l_Operateur_Sup.Length).Trim
                If l_Valeur_Inf.Length > 0 AndAlso l_Valeur_Sup.Length > 0 Then
                    l_Filtre = p_ColumnName & l_Operateur_Inf & " '" & l_Valeur_Inf & "'"
                    l_Filtre = l_Filtre & " AND " & p_ColumnName & l_Operateur_Sup & " '" & l_Valeur_Sup & "'"
                Else
                    l_Filtre = "?"
                End If

            Else
                l_Filtre = "?"
            End If
        End If

        Return l_Filtre
    End Function

    ''' <summary>
    ''' Accepts English and French yes/no words, single letters and 1/0. A leading '&lt;&gt;' swaps
    ''' the literal, so '&lt;&gt;oui' gives col=False on DataSet. The literals come from
    ''' f_Preparer_selon_moteur.
    ''' </summary>
    Private Function f_Construire_filtrage_simple_boolean(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = ""
        Dim l_Saisie_Inverse As Boolean

        l_Saisie_Inverse = False

        If (p_Text.StartsWith("<>")) Then
            p_Text = p_Text.Substring(2).TrimStart
            l_Saisie_Inverse = True
        End If

        Select Case p_Text.Trim.ToLower
            Case "true", "vrai", "oui", "yes", "t", "v", "o", "y", "1"
                l_Filtre = p_ColumnName & "=" & IIf(l_Saisie_Inverse, _Engine_False, _Engine_True)
            Case "false", "faux", "non", "no", "f", "n", "0"
                l_Filtre = p_ColumnName & "=" & IIf(l_Saisie_Inverse, _Engine_True, _Engine_False)
            Case Else
                l_Filtre = "?"
        End Select

        Return l_Filtre
    End Function

#End Region

#Region "Filtrage avec liste"

    ''' <summary>
    ''' Lists are supported only for String/Text, the numeric types and Date; DateTime, Boolean and
    ''' MinTimeSpan return "?".
    ''' </summary>
    Private Function f_Construire_filtrage_liste(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = ""
        Select Case _ColumnType
            Case eFilterTextBoxColumnType.String, eFilterTextBoxColumnType.Text
                l_Filtre = f_Construire_filtrage_liste_string(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.Integer, eFilterTextBoxColumnType.Decimal, eFilterTextBoxColumnType.Pourcent
                ' Same numeric normalisation as the simple path, so ',' is read as a decimal
                ' point.
                p_Text = p_Text.Replace(" ", "").Replace(",", ".")
                l_Filtre = f_Construire_filtrage_liste_numeric(p_Text, p_ColumnName)
            Case eFilterTextBoxColumnType.Date
                p_Text = f_Preparer_Dates_Filtre(p_Text)
                l_Filtre = f_Construire_filtrage_liste_date(p_Text, p_ColumnName)
            Case Else
                l_Filtre = "?"
        End Select
        Return l_Filtre
    End Function

    ''' <summary>
    ''' Splits the text on ';'. Items before any '&lt;&gt;' are included: plain ones go into an IN
    ''' list, joker ones into ORed LIKE terms, and the two groups are ORed. The first '&lt;&gt;'
    ''' item moves that item and every later one to a second group: plain items into a NOT IN list,
    ''' joker items into their own LIKE terms, each ANDed onto the result. E.g. 'a;b*;&lt;&gt;c;d'
    ''' gives (col LIKE 'b*' OR col IN ('a')) AND col NOT IN ('c','d').
    ''' </summary>
    Private Function f_Construire_filtrage_liste_string(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = ""

        Dim l_Liste_Filtre_Encours As Boolean
        Dim l_Liste_Filtre_avec_Joker As Boolean
        Dim l_Liste_Filtre_NotIn_Encours As Boolean
        Dim l_Liste_Filtre_NotIn_avec_Joker As Boolean

        Dim l_Temp As String = ""

        Dim l_Liste_Filtre As String
        Dim l_Liste_Filtre_Joker As String
        Dim l_Liste_Filtre_NotIn As String
        Dim l_Liste_Filtre_NotIn_Joker As String
        Dim l_Resultat As String = ""
        l_Liste_Filtre = ""
        l_Liste_Filtre_Joker = ""
        l_Liste_Filtre_NotIn = ""
        l_Liste_Filtre_NotIn_Joker = ""

        l_Liste_Filtre_Encours = False
        l_Liste_Filtre_avec_Joker = False
        l_Liste_Filtre_NotIn_Encours = False
        l_Liste_Filtre_NotIn_avec_Joker = False

        Dim l_Mixage_Autorise_En_Cour As Boolean = False
        Dim l_Mixage_En_Cour As Boolean = False

        Dim l_Nb_Jokers As Integer = 0

        p_Text = p_Text.Replace("%", _Engine_Joker).Replace("*", _Engine_Joker)

        ' Escaped semicolons are swapped for a placeholder so Split keeps them inside their item,
        ' then restored per item; apostrophes are doubled for the quoted literals.
        p_Text = p_Text.Replace("\;", "[&#59]").Replace("'", "''")

        '-- Compute la chaine de filtrage
        For Each l_Elem As String In p_Text.Split(";"c)
            ';-- Retrait des blancs
            l_Filtre = l_Elem.Replace("[&#59]", ";").Trim()

            ';-- Controle syntaxe
            If l_Filtre.Length = 0 Then
                ';-- ok, on passe à l'élément suivant...
                Continue For
            ElseIf l_Filtre.StartsWith("<>") Then
                ''-- Si ( a ; <> b ) ==> ( a avec saisie inverse ) 
                If l_Mixage_Autorise_En_Cour Then
                    ' Only one '<>' is allowed in a list.
                    Return ("?")
                Else
                    l_Mixage_Autorise_En_Cour = True
                    l_Filtre = l_Filtre.Substring(2).TrimStart
                End If
            End If

            ';-- Verification présence de jokers
            l_Nb_Jokers = f_Compter_Joker(l_Filtre)
            ' More than two jokers in any item fails the whole list.
            If l_Nb_Jokers > 2 Then
                Return ("?")

            ElseIf l_Mixage_Autorise_En_Cour Then
                If l_Nb_Jokers > 0 Then
                    l_Temp = f_Construire_Joker(l_Filtre, l_Nb_Jokers, p_ColumnName)
                    If l_Temp = "?" Then
                        Return ("?")
                    End If
                    If (l_Liste_Filtre_NotIn_avec_Joker = False) Then
                        l_Liste_Filtre_NotIn_Joker = l_Temp
                        l_Liste_Filtre_NotIn_avec_Joker = True
                    Else
                        l_Liste_Filtre_NotIn_Joker = l_Liste_Filtre_NotIn_Joker & " OR " & l_Temp
                        l_Mixage_En_Cour = True
                    End If
                ElseIf l_Liste_Filtre_NotIn_Encours = False Then
                    l_Liste_Filtre_NotIn = p_ColumnName & " NOT IN ('" & l_Filtre
                    l_Liste_Filtre_NotIn_Encours = True
                Else
                    l_Liste_Filtre_NotIn = l_Liste_Filtre_NotIn & "','" & l_Filtre
                End If
            Else
                If l_Nb_Jokers > 0 Then
                    l_Temp = f_Construire_Joker(l_Filtre, l_Nb_Jokers, p_ColumnName)
                    If l_Temp = "?" Then
                        Return ("?")
                    End If
                    If (l_Liste_Filtre_avec_Joker = False) Then
                        l_Liste_Filtre_Joker = l_Temp
                        l_Liste_Filtre_avec_Joker = True
                    Else
                        l_Liste_Filtre_Joker = l_Liste_Filtre_Joker & " OR " & l_Temp
                        ' A second inclusive term sets l_Mixage_En_Cour, so the inclusive part
                        ' gets parentheses before the second group is ANDed on.
                        l_Mixage_En_Cour = True
                    End If
                ElseIf l_Liste_Filtre_Encours = False Then
                    l_Liste_Filtre = p_ColumnName & " IN ('" & l_Filtre
                    l_Liste_Filtre_Encours = True
                Else
                    l_Liste_Filtre = l_Liste_Filtre & "','" & l_Filtre
                End If
            End If
        Next
        ' Closes the IN and NOT IN lists that were left open while items were appended.
        If l_Liste_Filtre_Encours Then
            l_Liste_Filtre = l_Liste_Filtre & "')"
        End If
        If l_Liste_Filtre_NotIn_Encours Then
            l_Liste_Filtre_NotIn = l_Liste_Filtre_NotIn & "')"
        End If

        If l_Liste_Filtre_avec_Joker AndAlso l_Liste_Filtre_Encours = True Then
            l_Resultat = l_Liste_Filtre_Joker & " OR " & l_Liste_Filtre
            l_Mixage_En_Cour = True
        ElseIf l_Liste_Filtre_avec_Joker Then
            l_Resultat = l_Liste_Filtre_Joker
        ElseIf l_Liste_Filtre_Encours Then
            l_Resultat = l_Liste_Filtre
        End If
        ' The parentheses keep the ORed inclusive part together when the second group follows with
        ' AND.
        If l_Mixage_En_Cour Then
            If l_Liste_Filtre_NotIn_avec_Joker OrElse l_Liste_Filtre_NotIn_Encours = True Then
                l_Resultat = "(" & l_Resultat & ")"
            End If
        End If
        If l_Liste_Filtre_NotIn_avec_Joker = True Then
            If l_Resultat.Length > 0 Then l_Resultat = l_Resultat & " AND "
            l_Resultat = l_Resultat & l_Liste_Filtre_NotIn_Joker
        End If
        If l_Liste_Filtre_NotIn_Encours Then
            If l_Resultat.Length > 0 Then l_Resultat = l_Resultat & " AND "
            l_Resultat = l_Resultat & l_Liste_Filtre_NotIn
        End If

        ' A list of only empty items, e.g. ';', returns an empty string rather than "?".
        Return l_Resultat
    End Function

    ''' <summary>
    ''' A leading '&lt;&gt;' negates the whole list, so '&lt;&gt;1;2' gives col NOT IN (1,2). Every
    ''' item must pass f_Controler_valeur_numerique, so an empty item from a trailing ';' or a
    ''' negative number returns "?".
    ''' </summary>
    Private Function f_Construire_filtrage_liste_numeric(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = ""
        Dim l_ArrayIn As String()
        Dim l_NotIn As String = ""

        ';-- Si saisie inverse d'un seul element ( <> elementun ) 
        If p_Text.StartsWith("<>") = True Then
            l_NotIn = " NOT"
            p_Text = p_Text.Substring(2).TrimStart
        End If

        l_ArrayIn = p_Text.Split(";"c)
        If f_Controler_valeur_numerique(l_ArrayIn(0)) = False Then
            Return ("?")
        Else
            l_Filtre = p_ColumnName & l_NotIn & " IN (" & l_ArrayIn(0)
        End If
        For l_index As Integer = 1 To l_ArrayIn.GetUpperBound(0)
            If f_Controler_valeur_numerique(l_ArrayIn(l_index)) = False Then
                Return ("?")
            Else
                l_Filtre = l_Filtre & "," & l_ArrayIn(l_index)
            End If
        Next
        l_Filtre = l_Filtre & ")"
        Return l_Filtre
    End Function

    ''' <summary>
    ''' Builds each item with f_Construire_filtrage_simple_numeric_date and ORs the results. At the
    ''' first '&lt;&gt;' item, the part built so far is put in parentheses, the joiner becomes AND,
    ''' and that item and every later one are built with a '&lt;&gt;' prefix. E.g.
    ''' 'd1;d2;&lt;&gt;d3' gives (F(d1) OR F(d2)) AND F(&lt;&gt;d3); a second '&lt;&gt;' returns
    ''' "?".
    ''' </summary>
    Private Function f_Construire_filtrage_liste_date(ByVal p_Text As String, ByVal p_ColumnName As String) As String
        Dim l_Temp As String
        Dim l_Filtre As String = ""
        Dim l_Saisie_Inverse As Boolean
        Dim l_OK_Compteur As Boolean

        l_Saisie_Inverse = False
        l_OK_Compteur = False
        For Each l_Temp In p_Text.Split(";"c)
            ';-- Retrait des blancs
            l_Temp = l_Temp.Trim()

            If l_Temp.Length <> 0 Then

                ';-- Traffic Saisie inverse
                If l_Temp.StartsWith("<>") Then
                    If l_Saisie_Inverse Then
                        Return ("?")
                    Else
                        l_Saisie_Inverse = True
                        l_Temp = l_Temp.Substring(2).TrimStart
                        If l_Filtre.Length > 0 Then l_Filtre = "(" & l_Filtre & ")"
                    End If
                End If

                If l_OK_Compteur Then
                    l_Filtre = l_Filtre & IIf(l_Saisie_Inverse, " AND ", " OR ")
                Else
                    l_OK_Compteur = True
                End If
                If l_Saisie_Inverse Then
                    ' Adds back the '<>' stripped from the first exclusion item, and adds it to
                    ' every later item.
                    l_Filtre = l_Filtre & f_Construire_filtrage_simple_numeric_date("<>" & l_Temp, p_ColumnName)
                Else
                    l_Filtre = l_Filtre & f_Construire_filtrage_simple_numeric_date(l_Temp, p_ColumnName)
                End If
            End If
        Next
        Return l_Filtre
    End Function

    ''' <summary>
    ''' Counts occurrences of the current engine joker; callers have already mapped both '%' and '*'
    ''' to it.
    ''' </summary>
    Private Function f_Compter_Joker(ByVal p_chaine As String) As Integer
        Dim l_Nb_Jokers As Integer
        l_Nb_Jokers = 0
        For j = 0 To p_chaine.Length - 1
            If p_chaine.Substring(j, 1) = _Engine_Joker Then
                l_Nb_Jokers = l_Nb_Jokers + 1
            End If
        Next
        Return l_Nb_Jokers
    End Function

    ''' <summary>
    ''' Two jokers must sit at both ends, which gives a contains search. One joker at either end is
    ''' passed as is, and one joker inside splits into a starts-with and an ends-with test. E.g.
    ''' 'ab*cd' gives (col LIKE 'ab*' AND col LIKE '*cd'). Any other count returns an empty string;
    ''' the callers only pass 1 or 2.
    ''' </summary>
    Private Function f_Construire_Joker(ByVal p_Text As String, ByVal p_Nb_Jokers As Integer, ByVal p_ColumnName As String) As String
        Dim l_Filtre As String = ""
        If p_Nb_Jokers = 2 Then
            If Not p_Text.StartsWith(_Engine_Joker) OrElse Not p_Text.EndsWith(_Engine_Joker) Then
                l_Filtre = "?"
            Else
                l_Filtre = p_ColumnName & " LIKE '" & p_Text & "'"
            End If
        ElseIf p_Nb_Jokers = 1 Then
            If p_Text.StartsWith(_Engine_Joker) OrElse p_Text.EndsWith(_Engine_Joker) Then
                l_Filtre = p_ColumnName & " LIKE '" & p_Text & "'"
            Else
                l_Filtre = " (" & p_ColumnName & " LIKE '" _
                            & p_Text.Substring(0, p_Text.IndexOf(_Engine_Joker) + 1) _
                            & "' AND " & p_ColumnName & " LIKE '" _
                            & p_Text.Substring(p_Text.IndexOf(_Engine_Joker)) & "')"
            End If
        End If
        Return l_Filtre
    End Function
#End Region

#End Region

End Class
