' Text box for telephone numbers that splits typed text into international dialling code, number
' and extension, and reformats it from a country table. The table, loaded by LoadCountryTable or
' assigned through CountryTable, drives everything: f_Charger_Pays_ParCode and
' f_Charger_Pays_ParIndicatif copy one row's code, dialling code, mask and digit bounds into
' fields that every other method reads. f_Separer_Indicatif_Numero parses the text.
' f_Afficher_Valeur rebuilds it through the mask and shows it in red when the digit count is out
' of bounds, and f_Inserer_Indicatif prefixes the active dialling code. The right button opens a
' modal list of countries, and the chosen one becomes the active country.
Imports System.Data.OleDb


''' <summary>
''' Composant Numéro de téléphone
''' </summary>
Public Class VSPhoneTextBox

    Inherits Controls.VSTextBox

    ''' <summary>
    ''' Starts with the right-hand button disabled; only the CountryTable setter turns it on, and
    ''' only when a table is present.
    ''' </summary>
    Sub New()

        RbtnEnabled = False

        MaxLength = Cns_PhoneMaxlength


    End Sub

#Region "Déclarations"

#Region "Déclarations - Constantes"

    ''' <summary>
    ''' Initial MaxLength; f_Afficher_Valeur and f_Inserer_Indicatif cut their result to MaxLength.
    ''' </summary>
    Const Cns_PhoneMaxlength = 25

#End Region

    ''' <summary>
    ''' Country used when the text carries no recognised dialling code; DefaultCountryCode never
    ''' lets it become empty.
    ''' </summary>
    Private _Cod_Pays_Defaut As String = "FR"
    ''' <summary>
    ''' Active country state, filled from a single table row by the two loaders and cleared by
    ''' f_Raz_Pays; each loader clears it first, so a failed lookup leaves no active country.
    ''' </summary>
    Private _Cod_Pays As String = ""

    Private _Indicatif As String = ""
    Private _Masque As String = ""
    ''' <summary>
    ''' Digit bounds from the table; 0 means no bound in the colour check of f_Afficher_Valeur.
    ''' </summary>
    Private _nb_digits_min As Integer = 0
    Private _nb_digits_max As Integer = 0

    ''' <summary>
    ''' Needs cod_pays as primary key for Rows.Find in f_Charger_Pays_ParCode; LoadCountryTable
    ''' builds it that way.
    ''' </summary>
    Private _dt_Pays As DataTable
    ''' <summary>
    ''' Checked by the loaders, the popup and TextBox1_Enter; true only while a non-null table is
    ''' assigned.
    ''' </summary>
    Private _table_Pays_Chargee As Boolean = False

    ''' <summary>
    ''' Replaced by a new form each time the popup opens; the list handlers set DialogResult on
    ''' whichever form is current.
    ''' </summary>
    Private _frm_Popup As New Form

#Region "Déclarations - Propriétés"


    ''' <summary>
    ''' Shared by all instances: the popup window title.
    ''' </summary>
    Shared _Txt_Indicatifs As String = "Indicatifs"

    ''' <summary>
    ''' Obtient ou définit la chaîne de caractère associée à l'aide à la saisie par indicatifs téléphoniques.
    ''' </summary>
    ''' <value>Type : <c>String</c></value>
    ''' <returns>Type : <c>String</c></returns>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Txt_Indicatifs() As String
        Get
            Return _Txt_Indicatifs
        End Get
        Set(ByVal Value As String)
            _Txt_Indicatifs = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)>
    Public Property CountryTable As DataTable
        Get
            Return _dt_Pays
        End Get
        Set(value As DataTable)
            _dt_Pays = value
            ' Assigning a table loads the default country. DefaultCountryCode's setter can
            ' replace it later.
            _table_Pays_Chargee = (value IsNot Nothing)
            ' Runs after the flag is set, because f_Charger_Pays_ParCode returns without loading
            ' while the flag is false; with Nothing it only clears the active country.
            f_Charger_Pays_ParCode(_Cod_Pays_Defaut)

            ' Assigning Nothing disables the popup button again.
            RbtnEnabled = (value IsNot Nothing)
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Box")> _
    <System.ComponentModel.DescriptionAttribute("Code pays par défaut si le champ est vide.")> _
    <System.ComponentModel.DefaultValueAttribute("FR")> _
    Public Property DefaultCountryCode() As String
        Get
            Return _Cod_Pays_Defaut
        End Get
        Set(ByVal Value As String)
            ' Null or empty falls back to "FR", the designer default, so the default country is
            ' never blank.
            If String.IsNullOrEmpty(Value) Then
                _Cod_Pays_Defaut = "FR"
            Else
                _Cod_Pays_Defaut = Value
            End If

            ' Replaces the active country at once, including one chosen in the popup.
            f_Charger_Pays_ParCode(_Cod_Pays_Defaut)
        End Set
    End Property

#End Region

#End Region

#Region "Récupération des informations de formatage"

    ''' <summary>
    ''' Shows the modal country list and, on confirmation, makes the chosen row the active country
    ''' and rewrites the text with its dialling code.
    ''' </summary>
    Private Sub f_Afficher_PopUp_Liste()
        'Si la table des pays est vide
        If Not _table_Pays_Chargee Then Exit Sub

        ' List items are added in this view's order, so a list index maps straight back to
        ' dv.Item(index) once the dialog closes.
        Dim dv As New DataView(_dt_Pays)
        dv.Sort = "lib_pays"

        Dim Liste As New ListBox
        Dim pos As Integer

        With Liste
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
            .BackColor = Color.LightYellow

            For Each aRow As DataRowView In dv
                pos = .Items.Add(aRow.Row("lib_pays") & " (" & aRow.Row("indicatif") & ")")
                ' Preselects the first row whose dialling code equals the active one, and only
                ' when the box already holds text; an empty box opens with no selection.
                If .SelectedIndex = -1 AndAlso Not String.IsNullOrEmpty(_BoxText) AndAlso Not String.IsNullOrEmpty(_Indicatif) AndAlso aRow.Row("indicatif") = _Indicatif Then
                    .SelectedIndex = pos
                End If
            Next
        End With

        AddHandler Liste.DoubleClick, AddressOf Liste_DoubleClick

        _frm_Popup = New Form

        With _frm_Popup
            .Text = _Txt_Indicatifs
            .ShowInTaskbar = False
            .StartPosition = FormStartPosition.Manual
            .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            ' KeyPreview lets the form's KeyDown handler receive Enter, Space and Escape before
            ' the list box does.
            .KeyPreview = True
            .BackColor = Color.LightYellow

            .Controls.Add(Liste)

            .ClientSize = New Size(199, 155)
            ' Caps the outer size at the size derived from the 199 x 155 client area, so the
            ' window cannot be enlarged.
            .MaximumSize = .Size

            .Location = Get_RightPopUp_Location(.Size)

            AddHandler .KeyDown, AddressOf Liste_KeyDown

            ' Modal: setting DialogResult in the list handlers closes the form and returns here.
            Dim r As DialogResult = .ShowDialog

            ' Cancel, closing the window, or OK with nothing selected leave the active country and
            ' the text unchanged.
            If r = Windows.Forms.DialogResult.OK AndAlso Liste.SelectedIndex > -1 Then
                f_Charger_Pays_ParCode(dv.Item(Liste.SelectedIndex).Row("cod_pays"))
                f_Inserer_Indicatif()

                'Déclencher le Validate si la zone de texte est non vide.
                If _BoxText.Length > 0 Then
                    Me.Validate()
                End If

                ' Returns focus to the box with the caret after the text, ready for typing the
                ' number.
                TextBox1.Focus()

                TextBox1.SelectionStart = TextBox1.Text.Length
                TextBox1.SelectionLength = 0
            End If

            'Form de popup OK.
            Liste.Dispose()
            ' Both are disposed on every path after ShowDialog.
            .Dispose()
        End With
    End Sub

    Private Sub Liste_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _frm_Popup.DialogResult = DialogResult.OK
    End Sub

    Private Sub Liste_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = Keys.Escape) Then
            _frm_Popup.DialogResult = DialogResult.Cancel
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space Then
            _frm_Popup.DialogResult = DialogResult.OK
        End If
    End Sub


#End Region

#Region "Complétion des champs"

    ''' <summary>
    ''' Clears the active country; the loaders call this first.
    ''' </summary>
    Private Sub f_Raz_Pays()
        _Cod_Pays = ""

        _Indicatif = ""
        _Masque = ""

        _nb_digits_min = 0
        _nb_digits_max = 0
    End Sub

    ''' <summary>
    ''' An unknown code, an empty code or a missing table all leave the active country empty.
    ''' Rows.Find searches the primary key, cod_pays.
    ''' </summary>
    Private Sub f_Charger_Pays_ParCode(ByVal p_cod_pays As String)
        f_Raz_Pays()

        'Si la table des pays n'est pas chargée
        If Not _table_Pays_Chargee Then Exit Sub

        If String.IsNullOrEmpty(p_cod_pays) Then Exit Sub

        Dim aRow As DataRow = _dt_Pays.Rows.Find(p_cod_pays)
        If aRow Is Nothing = False Then
            _Cod_Pays = p_cod_pays

            _Indicatif = aRow.Item("indicatif")
            _Masque = aRow.Item("masque")

            _nb_digits_min = aRow.Item("nb_digits_min")
            _nb_digits_max = aRow.Item("nb_digits_max")
        End If
    End Sub

    ''' <summary>
    ''' Scans every row in table order. Each matching row overwrites the active country, and the
    ''' scan stops at the first match that has a mask, so with several rows sharing a code a masked
    ''' row wins. When no match has a mask, the last match stays. On False the active country is
    ''' left empty. This matters because f_Separer_Indicatif_Numero probes candidate codes through
    ''' this function.
    ''' </summary>
    Private Function f_Charger_Pays_ParIndicatif(ByVal p_indicatif As String) As Boolean
        Dim aRow As DataRow
        Dim trouve As Boolean = False

        f_Raz_Pays()

        'Si la table des pays n'est pas chargée
        If Not _table_Pays_Chargee OrElse String.IsNullOrEmpty(p_indicatif) Then Return False

        For Each aRow In _dt_Pays.Rows
            If aRow.Item("indicatif") = p_indicatif Then
                _Cod_Pays = aRow.Item("cod_pays")

                _Indicatif = aRow.Item("indicatif")
                _Masque = aRow.Item("masque")
                _nb_digits_min = aRow.Item("nb_digits_min")
                _nb_digits_max = aRow.Item("nb_digits_max")
                trouve = True
                'L'indicatif étant unique, on peut quitter dès qu'on a trouvé. On ne teste que le pays actif, car l'indicatif n'identifie pas les sous-pays (comme les îles).
                If Not String.IsNullOrEmpty(_Masque) Then Exit For
            End If

        Next

        Return trouve

    End Function

#Region "Formatage"

    ''' <summary>
    ''' Fills the ByRef code, number and extension. Returns True when the normalised text starts
    ''' with "+" (even if no code is found in the table) or with the active dialling code, and False
    ''' otherwise. Probing may change or clear the active country, so callers reload it when needed.
    ''' </summary>
    Private Function f_Separer_Indicatif_Numero(ByVal p_Texte As String, ByRef p_Indicatif As String, ByRef p_Numero As String, ByRef p_Poste As String) As Boolean
        Dim i As Integer
        Dim pos As Integer

        Dim Trunk As Integer
        Dim Chif_Supporte As Integer

        Dim Num_IndFamily As String = ""
        p_Indicatif = ""
        p_Numero = ""
        p_Poste = ""

        p_Texte = p_Texte.Trim

        If String.IsNullOrEmpty(p_Texte) Then Return False

        'Extraire le poste
        pos = p_Texte.LastIndexOf("/"c)
        ' Extension: only the digits after the last "/", e.g. "01 23 / p.45" gives extension "45".
        ' A trailing "/" is just dropped.
        If pos = p_Texte.Length - 1 Then
            p_Texte = p_Texte.Substring(0, pos).Trim()
        ElseIf pos > -1 Then
            For i = pos + 1 To p_Texte.Length - 1
                If Char.IsDigit(p_Texte.Chars(i)) Then
                    p_Poste = p_Poste & p_Texte.Chars(i)
                End If
            Next

            p_Texte = p_Texte.Substring(0, pos).Trim()
        End If

        ' A bare international prefix carries no number.
        If p_Texte = "+" OrElse p_Texte = "00" Then Return False

        'Une parenthèse ouvrante en tête (hors "(0)") est traitée comme un +
        If p_Texte.StartsWith("(") AndAlso Not p_Texte.StartsWith("(0)") AndAlso p_Texte.Length > 1 Then
            ' E.g. "(44) 20 7946" becomes "+44) 20 7946"; the loop below then treats the ")" as
            ' the separator that ends the code.
            p_Texte = "+" & p_Texte.Substring(1)
        End If

        'Préfixe international 00 remplacé par +
        If p_Texte.StartsWith("00") AndAlso p_Texte.Length > 3 Then
            ' E.g. "0033 1 23" becomes "+33 1 23"; "00 33 1 23" skips the separator at index 2 and
            ' gives the same result.
            If Char.IsDigit(p_Texte.Chars(2)) Then
                p_Texte = "+" & p_Texte.Substring(2)
            Else
                p_Texte = "+" & p_Texte.Substring(3)
            End If
        End If

        ' The loop copies digits and "+". Any other character after index 0, met while at most 3
        ' digits have been read, ends the code: it becomes one space and the rest is copied
        ' unchanged. After 4 or more digits, separators are kept. "+33 1 23" yields "+33 1 23". A
        ' non-digit, non-"+" character at index 0 is dropped.
        Trunk = 0
        Num_IndFamily = ""
        For i = 0 To p_Texte.Length - 1

            If Char.IsDigit(p_Texte.Chars(i)) Then
                Num_IndFamily = Num_IndFamily & p_Texte.Chars(i)
                Trunk = Trunk + 1
            ElseIf p_Texte.Chars(i) = "+" Then
                Num_IndFamily = Num_IndFamily & p_Texte.Chars(i)
            ElseIf i > 0 Then
                'séparateurs dans le numéro
                If Trunk > 3 Then
                    'On tolère les séparateurs lorsqu'il y a suffisamment de chiffres
                    Num_IndFamily = Num_IndFamily & p_Texte.Chars(i)
                Else
                    Num_IndFamily = Num_IndFamily & " "

                    If i + 1 < p_Texte.Length Then
                        Num_IndFamily = Num_IndFamily & p_Texte.Substring(i + 1)
                    End If
                    Exit For
                End If
            End If
        Next

        'Traitement du Num_IndFamily pour récupérer l'indicatif (le plus long qui existe)
        If Num_IndFamily.StartsWith("+") Then
            'Enlever le + et les espaces collés ("+ xxx" --> "+xxx")
            Num_IndFamily = Num_IndFamily.Substring(1).TrimStart
        Else
            ' Without "+", only the active country's code is recognised as a prefix, e.g. active
            ' "33" and text "33612345678" give code "33" and number "612345678".
            If _Indicatif.Length > 0 AndAlso Num_IndFamily.StartsWith(_Indicatif) Then
                'Si la saisie a déjà été faite avec l'indicatif du pays actif, c'est lui qui prime (reconnu comme étant la famille)
                p_Indicatif = _Indicatif
                p_Numero = Num_IndFamily.Substring(_Indicatif.Length)
                Return True
            End If

            ' The whole text is treated as a national number, and False tells the caller that no
            ' code was recognised.
            p_Indicatif = ""
            p_Numero = Num_IndFamily
            Return False
        End If

        ' A space marks where the code ends. If the digits before it are not a known code, the
        ' first 1, 2 and then 3 digits are tried, and the rest is moved to the number, e.g. "+331
        ' 23" with a "33" row but no "331" or "3" row gives "33" and "123".
        Chif_Supporte = Num_IndFamily.IndexOf(" ")
        If Chif_Supporte > -1 Then
            p_Indicatif = Num_IndFamily.Substring(0, Chif_Supporte)
            p_Numero = Num_IndFamily.Substring(Chif_Supporte).TrimStart
            If f_Charger_Pays_ParIndicatif(p_Indicatif) = False Then
                'L'indicatif n'a pas été trouvé : retirer les chiffres en trop du début du numéro pour l'accoler aux indicatifs.

                If p_Indicatif.Length > 1 AndAlso f_Charger_Pays_ParIndicatif(p_Indicatif.Substring(0, 1)) Then
                    p_Numero = p_Indicatif.Substring(1) & p_Numero
                    p_Indicatif = p_Indicatif.Substring(0, 1)
                ElseIf p_Indicatif.Length > 2 AndAlso f_Charger_Pays_ParIndicatif(p_Indicatif.Substring(0, 2)) Then
                    p_Numero = p_Indicatif.Substring(2) & p_Numero
                    p_Indicatif = p_Indicatif.Substring(0, 2)
                ElseIf p_Indicatif.Length > 3 AndAlso f_Charger_Pays_ParIndicatif(p_Indicatif.Substring(0, 3)) Then
                    p_Numero = p_Indicatif.Substring(3) & p_Numero
                    p_Indicatif = p_Indicatif.Substring(0, 3)
                Else
                    p_Indicatif = ""
                    p_Numero = Num_IndFamily
                End If

            End If

        Else
            'Les espaces n'ont pas été spécifiés par l'utilisateur.
            If Num_IndFamily.Length < 5 Then
                'Inutile de chercher un indicatif
                p_Indicatif = Num_IndFamily
                p_Numero = ""
            ElseIf f_Charger_Pays_ParIndicatif(Num_IndFamily.Substring(0, 1)) Then
                ' No space typed: with 5 or more characters, prefixes of 1, 2 and then 3 digits
                ' are looked up, shortest first ("+33612345678" tries "3" before "33"). With fewer
                ' characters, the whole text stays as the code and the number is empty.
                p_Indicatif = Num_IndFamily.Substring(0, 1)
                p_Numero = Num_IndFamily.Substring(1)
            ElseIf f_Charger_Pays_ParIndicatif(Num_IndFamily.Substring(0, 2)) Then
                p_Indicatif = Num_IndFamily.Substring(0, 2)
                p_Numero = Num_IndFamily.Substring(2)
            ElseIf f_Charger_Pays_ParIndicatif(Num_IndFamily.Substring(0, 3)) Then
                p_Indicatif = Num_IndFamily.Substring(0, 3)
                p_Numero = Num_IndFamily.Substring(3)
            Else
                p_Indicatif = ""
                p_Numero = Num_IndFamily
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Prefixes the active dialling code when the typed code differs, e.g. active "33" with empty
    ''' text gives "+33 ", and "612345678" gives "+33 612345678". Skipped when the code is empty or
    ''' "0".
    ''' </summary>
    Private Sub f_Inserer_Indicatif()

        Dim Indicatif_Saisie As String = ""
        Dim Numero_Saisi As String = ""
        Dim Poste_Saisi As String = ""
        Dim Texte_Format As String = ""

        If _BoxText Is Nothing Then Exit Sub
        If IsDBNull(_BoxText) Then _BoxText = ""

        If _Indicatif.Length > 0 AndAlso _Indicatif <> "0" Then
            Dim Cod_Pays_Choisi As String = _Cod_Pays
            f_Separer_Indicatif_Numero(_BoxText, Indicatif_Saisie, Numero_Saisi, Poste_Saisi)
            f_Charger_Pays_ParCode(Cod_Pays_Choisi)

            ' f_Separer_Indicatif_Numero may have reloaded the country from a typed "+code", so
            ' the active country is loaded again before comparing. A typed code that differs is
            ' therefore replaced.
            If Indicatif_Saisie <> _Indicatif Then
                Texte_Format = "+" & _Indicatif & " " & Numero_Saisi
                ' Cut to MaxLength before the extension is appended, so only the code and number
                ' count against the limit.
                If Texte_Format.Length > MaxLength Then
                    Texte_Format = Texte_Format.Remove(MaxLength)
                End If
                If Poste_Saisi.Length > 0 Then Texte_Format = Texte_Format & "/" & Poste_Saisi

                ' Only the display changes here; _BoxText is left as it was.
                TextBox1.Text = Texte_Format

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the display from _BoxText: it splits the text, picks the country (the typed code,
    ''' else the default), formats the number by the country's mask, sets the colour by digit count
    ''' and writes the result to TextBox1 and BoxText.
    ''' </summary>
    Protected Overrides Sub f_Afficher_Valeur()
        Dim pnum As String = ""
        Dim nws As String = ""
        Dim No_VirTel As Integer

        ' A Static local keeps its value between calls on this instance, so a call made while a
        ' pass is running returns at once. Every exit resets it; if one did not, all later calls
        ' would return without formatting.
        Static ActionEncours As Boolean = False

        Dim i As Integer
        Dim Idx_Masq As Integer
        Dim Idx_No As Integer

        Dim Indicatif_Saisie As String = ""
        Dim Numero_Saisi As String = ""
        Dim Poste_Saisi As String = ""

        Dim Chif_Supporte As Boolean

        Dim Trouve_Pays As Boolean
        Dim Nb_Lettres_Indicatif As Integer = 0

        If ActionEncours Then Exit Sub

        ActionEncours = True

        If String.IsNullOrEmpty(_BoxText) OrElse IsDBNull(_BoxText) Then
            TextBox1.Text = ""
            BoxForeColor = Color.Black
            ActionEncours = False
            Exit Sub
        ElseIf Not _table_Pays_Chargee Then
            ' With no table, the text is shown as typed, in black.
            TextBox1.Text = _BoxText
            BoxForeColor = Color.Black
            ActionEncours = False
            Exit Sub
        End If

        Trouve_Pays = f_Separer_Indicatif_Numero(_BoxText, Indicatif_Saisie, Numero_Saisi, Poste_Saisi)

        If Trouve_Pays = False Then
            'Si l'indicatif n'a pas été trouvé (et n'est pas spécifié, on reprend le pays par défaut pour le formater.
            If _Cod_Pays <> _Cod_Pays_Defaut Then
                f_Charger_Pays_ParCode(_Cod_Pays_Defaut)
            End If
            ' No recognised code: the row whose cod_pays is the default supplies the code and
            ' mask. This is empty when the default is not in the table.
            Indicatif_Saisie = _Indicatif
        ElseIf Indicatif_Saisie.Length > 0 AndAlso Indicatif_Saisie <> _Indicatif Then
            'Si l'indicatif a été trouvé, et différent du pays actuellement sélec., on le charge pour le formater.
            f_Charger_Pays_ParIndicatif(Indicatif_Saisie)
        End If

        'Cas de non formatage / non reconnaissance du pays
        If String.IsNullOrEmpty(Numero_Saisi) Then
            ' Nothing left after the code, e.g. "+33" alone or a short text without a space,
            ' clears both the display and BoxText.
            TextBox1.Text = ""
            BoxText = ""
            BoxForeColor = Color.Black
            ActionEncours = False

            Exit Sub
        ElseIf String.IsNullOrEmpty(_Masque) Then
            'Le pays n'a pas de masque : appliquer le formatage manuel
            If String.IsNullOrEmpty(Indicatif_Saisie) = False Then
                pnum = "+" & Indicatif_Saisie & " "
            End If

            ' Manual formatting keeps digits, spaces and dashes, a "(" only as the first character
            ' and a ")" only to close it, e.g. "(1) 23.45" gives "(1) 2345". This branch sets
            ' TextBox1 only and makes no digit-count check.
            Chif_Supporte = False
            For i = 0 To Numero_Saisi.Length - 1
                If Char.IsDigit(Numero_Saisi.Chars(i)) = False Then
                    If Numero_Saisi.Chars(i) = " "c OrElse Numero_Saisi.Chars(i) = "-"c Then
                        pnum = pnum + Numero_Saisi.Chars(i)
                    ElseIf Numero_Saisi.Chars(i) = "("c And i = 0 Then
                        pnum = pnum + Numero_Saisi.Chars(i)
                        Chif_Supporte = True
                    ElseIf Numero_Saisi.Chars(i) = ")"c Then
                        If Chif_Supporte Then
                            pnum = pnum + Numero_Saisi.Chars(i)
                            Chif_Supporte = False
                        End If
                    End If
                Else
                    pnum = pnum + Numero_Saisi.Chars(i)
                End If

            Next

            If Poste_Saisi.Length > 0 Then pnum = pnum & "/" & Poste_Saisi

            TextBox1.Text = pnum
            BoxForeColor = Color.Black
            ActionEncours = False

            Exit Sub

        End If

        If Not String.IsNullOrEmpty(Indicatif_Saisie) Then pnum = "+" & Indicatif_Saisie & " "

        'Extraire le numéro sans formatage
        For No_VirTel = 0 To Numero_Saisi.Length - 1
            ' nws keeps only the digits of the number and is used for mask filling and the
            ' digit-count check.
            If Char.IsDigit(Numero_Saisi.Chars(No_VirTel)) Then nws = nws + Numero_Saisi.Chars(No_VirTel)
        Next

        ' "(0)" mask: one leading "(0)" or "0" is removed and "(0)" is written instead, e.g. "+44
        ' 020 7946" gives "+44 (0)20 7946". nws was computed earlier and still counts that 0.
        If _Masque.Trim = "(0)" Then
            If Numero_Saisi.StartsWith("(0)") Then
                Numero_Saisi = Numero_Saisi.Substring(3).Trim
            ElseIf Numero_Saisi.StartsWith("0") Then
                Numero_Saisi = Numero_Saisi.Substring(1).Trim
            End If

            pnum = pnum + "(0)"
            For No_VirTel = 0 To Numero_Saisi.Length - 1

                If Char.IsDigit(Numero_Saisi.Chars(No_VirTel)) = False Then
                    If Numero_Saisi.Chars(No_VirTel) = " "c OrElse Numero_Saisi.Chars(No_VirTel) = "-"c Then
                        pnum = pnum + Numero_Saisi.Chars(No_VirTel)
                    End If
                Else
                    pnum = pnum + Numero_Saisi.Chars(No_VirTel)
                End If

            Next

        Else
            ' Each "#" takes the next digit. A digit in the mask is always written and also uses
            ' up the next digit when they match. Other mask characters are copied. E.g. mask "6##
            ' ###" with digits "612345" or "12345" both give "612 345".
            Idx_No = -1
            Nb_Lettres_Indicatif = nws.Length

            'Remplacer les # du masque par les chiffres sans formatage
            For Idx_Masq = 0 To _Masque.Length - 1
                If _Masque.Chars(Idx_Masq) = "#"c Then
                    If Idx_No < Nb_Lettres_Indicatif - 1 Then
                        Idx_No = Idx_No + 1
                        pnum = pnum + nws.Chars(Idx_No)
                    End If
                ElseIf Char.IsDigit(_Masque.Chars(Idx_Masq)) Then
                    If Idx_No < Nb_Lettres_Indicatif - 1 Then
                        If nws.Chars(Idx_No + 1) = _Masque.Chars(Idx_Masq) Then
                            Idx_No = Idx_No + 1
                        End If
                    End If
                    pnum = pnum + _Masque.Chars(Idx_Masq)
                Else
                    pnum = pnum + _Masque.Chars(Idx_Masq)
                End If
            Next

            ' Digits beyond the mask are appended after one space, e.g. 10 digits into a 9-"#"
            ' mask leave " 0" at the end.
            If Idx_No < Nb_Lettres_Indicatif - 1 Then
                pnum = pnum + " " + nws.Substring(Idx_No + 1)
            End If
        End If

        'extensions
        If Poste_Saisi.Length > 0 Then
            pnum = pnum + "/" + Poste_Saisi
        End If

        'Limites dépassées par rapport au masque > erreur texte rouge
        If _nb_digits_min = 0 OrElse nws.Length >= _nb_digits_min Then
            If _nb_digits_max = 0 OrElse nws.Length <= _nb_digits_max Then
                BoxForeColor = Color.Black
            Else
                BoxForeColor = Color.Red
            End If
        Else
            BoxForeColor = Color.Red

        End If

        'Afficher le pnum
        If pnum.Length > MaxLength Then
            ' Cut after the extension is added, unlike in f_Inserer_Indicatif.
            pnum = pnum.Remove(MaxLength)
        End If

        TextBox1.Text = pnum
        ' The value becomes the formatted text, so the next call parses the formatted form.
        BoxText = pnum

        ActionEncours = False

    End Sub

#End Region

#End Region

#Region "Evènements"

    ''' <summary>
    ''' Builds the expected schema with cod_pays as primary key, which Rows.Find in
    ''' f_Charger_Pays_ParCode needs, then fills it from an XML file. Returns Nothing when the file
    ''' is missing or ReadXml throws, and assigning that to CountryTable disables the country
    ''' features.
    ''' </summary>
    Public Shared Function LoadCountryTable(ByVal p_Path As String) As DataTable
        Dim dt_Pays As New DataTable("dtListePays")

        dt_Pays.Columns.Add("cod_pays", GetType(String))
        dt_Pays.Columns.Add("lib_pays", GetType(String))
        dt_Pays.Columns.Add("indicatif", GetType(String))
        dt_Pays.Columns.Add("masque", GetType(String))
        dt_Pays.Columns.Add("nb_digits_min", GetType(Integer))
        dt_Pays.Columns.Add("nb_digits_max", GetType(Integer))

        dt_Pays.PrimaryKey = New DataColumn() {dt_Pays.Columns(0)}


        If My.Computer.FileSystem.FileExists(p_Path) Then
            Try
                dt_Pays.ReadXml(p_Path)

                Return dt_Pays
            Catch
                Return Nothing
            End Try
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Public way to reformat on demand; Shadows hides the inherited Format member rather than
    ''' overriding it.
    ''' </summary>
    Public Shadows Sub Format()
        f_Afficher_Valeur()
    End Sub

    ''' <summary>
    ''' On entering a blank box while a table is loaded, the active dialling code is inserted and
    ''' the caret is placed after it, so typing continues after "+33 ".
    ''' </summary>
    Protected Overrides Sub TextBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Enter

        'Si le focus a été saisi dans la zone, on sélectionne le texte
        If _table_Pays_Chargee AndAlso _BoxText IsNot Nothing Then
            If IsDBNull(_BoxText) Then _BoxText = ""
            If _BoxText.Trim.Length = 0 Then
                f_Inserer_Indicatif()

                TextBox1.SelectionStart = TextBox1.Text.Length
                TextBox1.SelectionLength = 0
            End If
        End If

        MyBase.TextBox1_Enter(sender, e)
    End Sub

    Protected Overrides Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        ' Accepts only digits, space, ( ) + . - / and control keys such as Backspace; any other
        ' key is swallowed.
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> " "c _
            AndAlso e.KeyChar <> "("c AndAlso e.KeyChar <> ")"c _
            AndAlso e.KeyChar <> "+"c AndAlso e.KeyChar <> "."c _
            AndAlso e.KeyChar <> "-"c AndAlso e.KeyChar <> "/"c _
            AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
            Exit Sub
        End If

        MyBase.TextBox1_KeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Its empty body replaces the base implementation, so no processing runs here when the text
    ''' changes.
    ''' </summary>
    Protected Overrides Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    ''' <summary>
    ''' Validation runs on the current text before the list opens.
    ''' </summary>
    Private Sub VSPhoneTextBox_rightButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.RightButtonClick
        Me.Validate()
        f_Afficher_PopUp_Liste()
    End Sub

#End Region

End Class
