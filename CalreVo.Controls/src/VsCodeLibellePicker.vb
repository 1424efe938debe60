Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.ComponentModel

''' <summary>
''' Contrôle composé de trois parties:
''' Une boite de saisie, un bouton et éventuellement un Libellé.
''' Le bouton gauche réagit comme un bouton classique et déclenche 
''' l'événement Click.
''' Le bouton droit est conçu pour déclencher d'un PopUp de saisie.
''' </summary>
Public Class VsCodeLibellePicker
    Inherits System.Windows.Forms.UserControl

#Region " Variables "

    ' Gestion des couleurs
    Private _ColorMan As VSColorManager

    Private _NumberInfo As System.Globalization.NumberFormatInfo

    ' Variables liées à l'affichage
    Private _BoxLeft As Integer, _BoxWidth As Integer, _BoxFormat As String, _BoxRegex As Regex
    ''' <summary>
    ''' Set to False at the start of Validating and to True in Validated only, so it reports whether
    ''' the last validation of the box completed.
    ''' </summary>
    Private _DataEntryValidated As Boolean

    ' Variables liées aux données 
    Protected _BoxText As String

    ' Variables liées au libellé
    Private _LabelText As String
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean

    ' Conserve les couleurs initiales de la boite
    Private _BoxBackColor As Color
    Private _BoxForeColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxRoForeColor As Color
    Private _LineColor As Color

    ' Variables liées à l'affichage du texte
    Private _LeftUnit As String
    Private _RightUnit As String

    ' Variables concernant les boutons
    Private _ImageLoaded As Boolean
    Private _LbtnImage As Image, _RbtnImage As Image

    Private _LbtnVisible As Boolean, _RbtnVisible As Boolean
    Private _LbtnEnabled As Boolean, _RbtnEnabled As Boolean

    Private _LbtnBounds As Rectangle, _RbtnBounds As Rectangle

    Private _LbtnClic As Boolean, _RbtnClic As Boolean

    ' Variables type de données
    Private _BoxDataType As eTextBoxDataType
    Private _DecimalDigits As Integer
    Private _FormatLoaded As Boolean

    ''' <summary>
    ''' Integer bounds, also used for Decimal boxes. Zero is never checked against them.
    ''' </summary>
    Private _MinValue As Integer, _MaxValue As Integer
    Private _ZeroValue As eTextBoxZero

    ' Variables affichage des milliers
    Private _ThousandsVisible As Boolean

    ' ToolTip
    Private _ToolTip As ToolTip

    ' Variables liées au clavier
    Private _KeyDecimalPress As Boolean

    ' Variables liées à l'échelle
    Private _AutoScaling As Boolean
    Private _XScaleFactor As Single, _YScaleFactor As Single

    Private _ReadOnly As Boolean
    Private _cms_Box As ContextMenuStrip

    Private _BindData As System.Windows.Forms.Binding

    ' Variables Boutons droit
    Private _Rbtn2Bounds As Rectangle
    Private _Rbtn2Clic As Boolean
    Private _Image_Selection As Image
    Private _SizeBetweenRightButtons As Integer

    'Flag de comportement d'affichage
    Private _KeepRbtnSpace As Boolean

    ' Comportement du controle
    Private _SelectOnFocus As Boolean

    Private _dsSource As DataSet
    Private _strTableSource As String
    Private _frmPicker As IfrmPickerCodeLib

    Private _strColonneCode As String
    Private _strColonneLibelle As String
    Private _strNomColonneCouleur As String

    Private _strCodeLocalisation As String
    Private _strLabelDefaut As String
    Private _strTitrePicker As String
    Private _strFiltrePermanent As String
    Private _blnSelectionnable As Boolean
    Private _blnFocusCode As Boolean
    Private _blnFocusLibelle As Boolean
    Private _blnSelectionner As Boolean
    Private _blnLibelleSeul As Boolean
    Private _blnAutoCheck As Boolean

    Private _blnAfficheCouleur As Boolean

    Private _tabOptions As SortedList(Of Integer, sOptionPicker)
    Private _tabFiltre As SortedList(Of Integer, sFiltrePicker)

    Private _blnReadOnly As Boolean

    ''' <summary>
    ''' False only while the typed code is missing from the source table. An empty box counts as
    ''' valid.
    ''' </summary>
    Private _blnSelectionValide As Boolean

    Private _imgSelection As Image

    Private _LibBoxText As String
    Private _LibBoxWidth As Integer

    Private _clrCouleur As Color

    ''' <summary>
    ''' Filled during paint and used by OnMouseUp to detect a click on the label.
    ''' </summary>
    Private _LabelBounds As Rectangle

    ''' <summary>
    ''' The code last compared in f_Action_Valider_Code, used to raise Changement_Code only on a
    ''' real change.
    ''' </summary>
    Private _strAncienCode As String

    Private _clrCouleurSelection As Color
    Private _clrBackColor As Color

    ''' <summary>
    ''' Guard against f_Selection_Change calling itself through rdo_Selection.CheckedChanged.
    ''' </summary>
    Private _blnSelectionEnCours As Boolean
    Private _blnClickRdoDown As Boolean = False
#End Region

#Region " Static Variables "

    Private Shared _Msg_IncorrectValue As String = ""
    Private Shared _Msg_MinMax As String = ""
    Private Shared _Msg_Copy As String = ""
#End Region

#Region " Methodes Dispose "

    ''' <summary>
    ''' Réalise le processus de nettoyage (libération d'espace mémoire par exemple)
    ''' avant la destruction du control.
    ''' </summary>
    Private Sub f_Liberer_Ressources()

        ' After Dispose, the option and filter lists are Nothing, and Ajoute_Option,
        ' Ajoute_Filtre_Code_Libelle and opening the picker can no longer be used.
        If _tabOptions IsNot Nothing Then
            _tabOptions.Clear()
            _tabOptions = Nothing
        End If

        If _tabFiltre IsNot Nothing Then
            _tabFiltre.Clear()
            _tabFiltre = Nothing
        End If

        If _ColorMan IsNot Nothing Then
            _ColorMan.Dispose()
        End If

        ' The handlers removed are chosen by the current BoxDataType, which must be the same type
        ' that BindData used to add them.
        If _BindData IsNot Nothing Then
            Select Case _BoxDataType
                Case eTextBoxDataType.Integer
                    RemoveHandler _BindData.Format, AddressOf Me.OnBindingFormat_Integer
                    RemoveHandler _BindData.Parse, AddressOf Me.OnBindingParse_Integer
                Case eTextBoxDataType.Decimal
                    RemoveHandler _BindData.Format, AddressOf Me.OnBindingFormat_Decimal
                    RemoveHandler _BindData.Parse, AddressOf Me.OnBindingParse_Decimal
                Case Else
                    RemoveHandler _BindData.Format, AddressOf Me.OnBindingFormat_String
                    RemoveHandler _BindData.Parse, AddressOf Me.OnBindingParse_String
            End Select
        End If

    End Sub

#End Region

#Region " Methodes Privees "

    ''' <summary>
    ''' Calcule les coordonnées de la boite modale afin qu'elle apparaisse en dessous du bouton
    ''' de déclenchement. 
    ''' (La boite doit elle etre totalement visible à l'écran).
    ''' </summary>
    ''' <param name="FormSize">La taille souhaitée de la boite modale</param>
    ''' <param name="BtnBounds">Les coordonnées du bouton de déclenchement</param>
    ''' <returns>Un point contenant les coordonnées voulues</returns>
    Private Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        ' The popup keeps to the working area: it is shifted left or up when it would overflow.
        ' Worked example: with a 1920-wide area, a button at X 1800 and a 300-wide form, X becomes
        ' 1620.
        Dim BtnRect As Rectangle, ScreenRect As Rectangle, Ret As Point

        ' Charge les coordonnées du bouton en coordonnées Screen
        BtnRect = Me.RectangleToScreen(BtnBounds)

        ' WorkingArea is the area of the primary screen; its right and bottom edges bound the popup.
        ScreenRect = System.Windows.Forms.SystemInformation.WorkingArea
        Ret = New Point

        If BtnRect.Left + FormSize.Width > ScreenRect.Right Then
            ' La boite modale déborde à droite -> la caler sur le bord droit

            Ret.X = ScreenRect.Right - FormSize.Width
        Else
            Ret.X = BtnRect.Left
        End If

        If BtnRect.Bottom + FormSize.Height > ScreenRect.Bottom Then
            ' La boite modale déborde en bas -> la caler sur le bord bas

            Ret.Y = ScreenRect.Bottom - FormSize.Height
        Else
            ' Y starts at the button's bottom edge, so the popup appears below it.
            Ret.Y = BtnRect.Bottom
        End If

        Return Ret
    End Function
    ''' <summary>
    ''' Calcule les coefficients d'agrandissement de la boite.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()

        ' The factors are only meaningful once the control is on a form, which is why OnPaint
        ' recalculates them every time.
        If Not _AutoScaling Then
            ' Pas d'agrandissement automatique du control
            ' autoscaling = false :

            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!

        ElseIf Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then

            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!

        ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Font Then
            ' Mode agrandissement par rapport à lataille de la police
            ' autoscaling = true, les coefficients sont calculés par rapport aux dimensions par défaut:
            ' 6 x 13

            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6
            ' Worked example: a form scaled to 7 x 15 gives X = 7/6 ≈ 1.167 and Y = 15/13 ≈ 1.154.
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13

        ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi Then
            ' Mode agrandissement par rapport à la résolution de l'affichage
            ' autoscaling = true, les coefficients sont calculés par rapport aux dimensions par défaut:
            ' 96 et 96 DPI

            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96
            ' Worked example: 120 DPI gives 120/96 = 1.25 on both axes.
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96

        Else
            ' Mode agrandissement par défaut, les coefficients sont maintenus à 1.0
            ' autoscaling = true, autoscalemode = none (mode classique):
            ' pas d'agrandissement

            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        End If

    End Sub
    ''' <summary>
    ''' Chargement des images par défaut du control.
    ''' </summary>
    ''' <remarks>
    ''' Synchronisation avec les fichiers resources de la DDL.
    ''' </remarks>
    Private Sub f_LoadIcons()
        ' A single ResourceManager is created on first need and shared by all three images.
        Dim Icone As Icon, objResourceManager As System.Resources.ResourceManager

        objResourceManager = Nothing

        ' icone gauche
        If _LbtnVisible Then
            ' An image set through LbtnImage takes priority. Turning LbtnVisible off discards it,
            ' so turning it back on loads the default icon.
            If _LbtnImage Is Nothing Then
                ' Charger l'icone si elle n'est pas spécifiée
                objResourceManager = New System.Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)

                Icone = CType(objResourceManager.GetObject("LeftButtonIcon"), Icon)

                If Icone Is Nothing Then
                    _LbtnImage = Nothing
                Else
                    ' Icone de taille 16*16
                    _LbtnImage = Icone.ToBitmap
                End If
            End If
        Else
            'Pas d'icone quand le bouton est invisible
            _LbtnImage = Nothing
        End If

        ' icone droite
        If _RbtnVisible OrElse (_blnAfficheCouleur AndAlso _KeepRbtnSpace) Then
            ' The right icon is also loaded while the button is hidden, if the colour swatch is
            ' shown with KeepRbtnSpace on.
            If _RbtnImage Is Nothing Then
                ' Charger l'icone si elle n'est pas spécifiée
                If objResourceManager Is Nothing Then
                    objResourceManager = New System.Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If

                _RbtnImage = CType(objResourceManager.GetObject("picker"), Image)
            End If
        Else
            'Pas d'icone droite quand le bouton est invisible
            _RbtnImage = Nothing
        End If

        If _blnSelectionnable Then
            If _Image_Selection Is Nothing Then
                If objResourceManager Is Nothing Then
                    objResourceManager = New System.Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If

                _Image_Selection = CType(objResourceManager.GetObject("fleche_Selection"), Image)

            End If
        Else
            _Image_Selection = Nothing
        End If

        ' The flag is set even when a resource is missing, so loading is not tried again until a
        ' property clears the flag.
        _ImageLoaded = True

    End Sub
    ''' <summary>
    ''' Affichage du libellé
    ''' </summary>
    ''' <param name="g">L'objet graphic ou se trouve la zone d'affichage</param>
    Private Sub f_Draw_Label(ByVal g As Graphics)
        Dim b As SolidBrush, ptA As Point, ptB As Point, p As Pen

        If Not _blnLibelleSeul Then
            ' Calculer la couleur du texte
            If Me.Enabled Then
                b = New SolidBrush(Me.ForeColor)
            Else
                b = New SolidBrush(SystemColors.GrayText)
            End If

            If _blnSelectionnable Then
                ' Leaves room for the radio button, which sits at X 3 and is 14 pixels wide.
                _LabelBounds.X = 20
                _LabelBounds.Y = 0
            Else
                _LabelBounds.X = 0
                If txt_Code.Multiline Then
                    _LabelBounds.Y = 2
                Else
                    _LabelBounds.Y = 0
                End If
            End If


            If _LbtnVisible Then
                ' Calculer la largeur de la zone d'affichage du texte du libellé
                _LabelBounds.Width = txt_Code.Left - _LbtnBounds.Width - 3
            Else
                _LabelBounds.Width = txt_Code.Left
            End If

            _LabelBounds.Height = Me.Height

            _LabelFormat.Alignment = _LabelAlignment

            If txt_Code.Multiline Then
                _LabelFormat.LineAlignment = StringAlignment.Near
            Else
                _LabelFormat.LineAlignment = StringAlignment.Center
            End If

            ' Afficher le texte
            g.DrawString(_LabelText, Font, b, _LabelBounds, _LabelFormat)

            ' Souligner le label
            If _LabelUnderline Then
                ptA = New Point(_LabelBounds.Left, Me.Height - 1)
                ptB = New Point(_LabelBounds.Width, Me.Height - 1)

                p = New Pen(_LineColor)
                g.DrawLine(p, ptA, ptB)
                p.Dispose()
            End If

            ' Libérer les objets
            b.Dispose()
        ElseIf _LabelUnderline Then
            ' Souligner le label
            ptA = New Point(20, Me.Height - 1)
            ' In LibelleSeul mode only the underline is drawn here. The text itself is shown by
            ' the radio button.
            ptB = New Point(rdo_Selection.Width, Me.Height - 1)

            p = New Pen(_LineColor)
            g.DrawLine(p, ptA, ptB)
            p.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Positionner la boite de texte par rapport au bouton droit
    ''' </summary>
    Private Sub f_Position_TextBox()
        Dim intBoxLeft As Integer
        Dim intBoxWidth As Integer
        Dim intLibBoxWidth As Integer
        Dim intLibBoxLeft As Integer
        Dim intSpace As Integer
        Dim intRight As Integer

        ' Layout is recalculated on each paint from the scaled design sizes. Sizes set directly on
        ' the child boxes are overwritten.
        rdo_Selection.Top = 0
        rdo_Selection.Visible = _blnSelectionnable
        If _blnLibelleSeul Then
            rdo_Selection.Text = _LabelText
            txt_Code.Visible = False
            txt_Libelle.Visible = False
            ' In LibelleSeul mode the right button has no area, so clicks cannot open the picker.
            _RbtnBounds = Rectangle.Empty
        Else
            rdo_Selection.Text = String.Empty
            txt_Code.Visible = True
            txt_Libelle.Visible = True

            txt_Code.Font = Me.Font
            txt_Code.Top = 0
            txt_Libelle.Top = 0

            intBoxLeft = CInt(_BoxLeft * _XScaleFactor)
            intBoxWidth = CInt(_BoxWidth * _XScaleFactor)
            intLibBoxWidth = CInt(_LibBoxWidth * _XScaleFactor)

            intSpace = CInt(_SizeBetweenRightButtons * _XScaleFactor)
            intLibBoxLeft = CInt(12 * _XScaleFactor)

            'init decalage droite
            If _blnAfficheCouleur OrElse
             _blnSelectionnable Then
                If _RbtnVisible OrElse _KeepRbtnSpace Then
                    ' Room kept on the right for both right buttons, 3 pixels of gap and the
                    ' scaled space between them.
                    intRight = _RbtnBounds.Width + 3 + _Rbtn2Bounds.Width + intSpace
                Else
                    intRight = _Rbtn2Bounds.Width + 3
                End If

            Else
                If _RbtnVisible Then
                    intRight = _RbtnBounds.Width + 3
                Else
                    intRight = 0
                End If

            End If

            txt_Code.Width = intBoxWidth

            ' A BoxLeft of -1 (the default) anchors the pair to the right edge. Any other value
            ' anchors it to the left.
            If _BoxLeft > -1 Then
                txt_Code.Left = intBoxLeft
                txt_Libelle.Left = txt_Code.Right + intLibBoxLeft

                ' Worked example: BoxLeft 148, BoxWidth 100, a 12-pixel gap and intRight 41 in a
                ' 494-wide control give a label box at X 260 with width Min(150, 494 - 260 - 41) =
                ' 150.
                txt_Libelle.Width = Math.Min(intLibBoxWidth, (Me.Width - txt_Libelle.Left) - intRight)

            Else

                txt_Libelle.Width = intLibBoxWidth
                ' Worked example: the same sizes right-anchored put the label box at 494 - 150 -
                ' 41 = 303 and the code box at 303 - 100 - 12 = 191.
                txt_Libelle.Left = Me.Width - intLibBoxWidth - intRight

                txt_Code.Left = txt_Libelle.Left - intBoxWidth - intLibBoxLeft
            End If

        End If
    End Sub
    ''' <summary>
    ''' Affichage des boutons
    ''' </summary>
    ''' <param name="g">Objet graphic ou seront affichés les boutons</param>
    Private Sub f_Draw_Buttons(ByVal g As Graphics)
        Dim p As Pen, b As SolidBrush, rct As Rectangle
        If _LbtnVisible Then
            ' Without an image, a black outline still shows where the button can be clicked.
            If _LbtnImage Is Nothing Then
                p = New Pen(Color.Black, 1)
                g.DrawRectangle(p, _LbtnBounds)
                p.Dispose()
            Else
                If _LbtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _LbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If _LbtnEnabled Then
                    g.DrawImage(_LbtnImage, _LbtnBounds, New Rectangle(0, 0, _LbtnImage.Width, _LbtnImage.Height), GraphicsUnit.Pixel)
                Else
                    _ColorMan.DrawImageDisabled(g, _LbtnImage, _LbtnBounds, Me.BackColor)
                End If
            End If
        End If

        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                p = New Pen(Color.Black, 1)
                g.DrawRectangle(p, _RbtnBounds)
                p.Dispose()
            Else
                If _RbtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _RbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If _RbtnEnabled Then
                    g.DrawImage(_RbtnImage, _RbtnBounds, New Rectangle(0, 0, _RbtnImage.Width, _RbtnImage.Height), GraphicsUnit.Pixel)
                Else
                    _ColorMan.DrawImageDisabled(g, _RbtnImage, _RbtnBounds, Me.BackColor)
                End If
            End If
        End If

        ' The second right area shows the selection arrow while the control is selected. Otherwise
        ' it shows the colour swatch when Affiche_Couleur is set.
        If _blnSelectionnable AndAlso _blnSelectionner Then
            If _Image_Selection Is Nothing Then
                p = New Pen(Color.Black, 1)
                g.DrawRectangle(p, _Rbtn2Bounds)
                p.Dispose()
            Else
                g.DrawImage(_Image_Selection, _Rbtn2Bounds, New Rectangle(0, 0, _Image_Selection.Width, _Image_Selection.Height), GraphicsUnit.Pixel)
            End If
        ElseIf _blnAfficheCouleur Then
            b = New SolidBrush(_clrCouleur)
            g.FillRectangle(b, _Rbtn2Bounds)
            g.DrawRectangle(Pens.Gray, _Rbtn2Bounds)
            b.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Configuration de la chaine de format selon le type de données contenu dans cet objet
    ''' </summary>
    Private Sub f_Init_BoxFormat()
        ' The formats built here are used only for display and for messages. The stored value is
        ' always kept in ISO form (see f_Format_Integer_ISO and f_Format_Decimal_ISO).
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                ' Type: Nombre entier
                ' Format de sous la forme "Unité 12 345"
                _BoxRegex = Nothing
                If _ThousandsVisible Then
                    ' Worked example: with thousands on and RightUnit "kg", the full format
                    ' becomes #,0 "kg" followed by one space. The units are quoted so their
                    ' letters are not read as format characters.
                    _BoxFormat = New String("#,0".ToCharArray)
                Else
                    _BoxFormat = New String("0".ToCharArray)
                End If
                If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                ' The trailing space is part of the displayed text. f_FilterString trims it away
                ' before the text is parsed.
                _BoxFormat = _BoxFormat & " "
            Case eTextBoxDataType.Decimal
                ' Type: Nombre réel
                ' Format de sous la forme "Unité 12 345.00"
                _BoxRegex = Nothing
                If _ThousandsVisible Then
                    ' The width is the prefix length plus DecimalDigits. With 2 digits, "#,0."
                    ' becomes "#,0.00" and "0." becomes "0.00".
                    _BoxFormat = New String("#,0.".ToCharArray).PadRight(_DecimalDigits + 4, "0"c)
                Else
                    _BoxFormat = New String("0.".ToCharArray).PadRight(_DecimalDigits + 2, "0"c)
                End If
                If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                _BoxFormat = _BoxFormat & " "
            Case eTextBoxDataType.MinTimeSpan
                ' Type: Nombre de minutes de type TimeSpan
                ' Format de sous la forme "28j 12h 15mn"
                _BoxRegex = New Regex("^((?<day>\d+)[dj])?((?<hour>\d+)h)?((?<min>\d+)m?)?$", RegexOptions.IgnoreCase)
                _BoxFormat = ""
            Case Else
                ' Pas de format
                _BoxRegex = Nothing
                _BoxFormat = ""
        End Select
        ' Setters that change the format only clear this flag. The format is rebuilt on the next
        ' paint or display.
        _FormatLoaded = True
    End Sub
    ''' <summary>
    ''' Convertir un nombre entier en chaine de caractère sur le format ISO
    ''' </summary>
    ''' <param name="p_long">Nombre à convertir</param>
    ''' <returns>Chaine de caractère</returns>
    Private Function f_Format_Integer_ISO(ByVal p_long As Long) As String
        ' Convertir sur le format ISO: sans séparateur de millier ni l'unité
        Return p_long.ToString("0")
    End Function
    ''' <summary>
    ''' Convertir un nombre réel en chaine de caractère sur le format ISO
    ''' </summary>
    ''' <param name="p_double">Nombre à convertir</param>
    ''' <returns>Chaine de caractère</returns>
    Private Function f_Format_Decimal_ISO(ByVal p_double As Double) As String
        ' Convertir sur le format ISO: sans séparateur de millier ni l'unité, 
        ' avec point séparateur décimal
        Return p_double.ToString("0.##########").Replace(",", ".")
    End Function
    ''' <summary>
    ''' Conversion d'une chaine de caractère en nombre entier
    ''' </summary>
    ''' <param name="p_Text">Chaine de caractère à convertir</param>
    ''' <returns>Un entier long</returns>
    ''' <remarks>
    ''' Attention: pas de vérification de validité de la chaine, 
    ''' retourne zéro en cas d'erreur.
    ''' </remarks>
    Private Function f_Convertir_String_To_Long(ByVal p_Text As String) As Long
        If p_Text Is Nothing Then
            Return 0
        End If
        If p_Text.Length = 0 Then
            Return 0
        End If
        Try
            ' Decimals are not allowed, so text such as "12.5" fails and gives 0, like any other
            ' text that does not parse.
            Return Long.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowThousands)
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Conversion d'une chaine de caractère en nombre réel
    ''' </summary>
    ''' <param name="p_Text">Chaine de caractère à convertir</param>
    ''' <returns>Un nombre réel</returns>
    ''' <remarks>
    ''' Attention: pas de vérification de validité de la chaine, 
    ''' retourne zéro en cas d'erreur.
    ''' </remarks>
    Private Function f_Convertir_String_To_Double(ByVal p_Text As String) As Double
        If p_Text Is Nothing Then
            Return 0.0#
        End If
        If p_Text.Length = 0 Then
            Return 0.0#
        End If
        ' The stored text always uses a point. It is turned into the _NumberInfo decimal separator
        ' so the parse works under cultures that use a comma, for example "1234.5" becomes
        ' "1234,5".
        If Not p_Text.Contains(_NumberInfo.NumberDecimalSeparator) Then p_Text = p_Text.Replace(".", _NumberInfo.NumberDecimalSeparator)
        Try
            Return Double.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands)
        Catch
            Return 0.0#
        End Try
    End Function
    ''' <summary>
    ''' Modification de la valeur contenue dans le controle
    ''' </summary>
    ''' <param name="p_Text">Nouvelle valeur du controle</param>
    Private Sub f_ModifierBoxText(ByVal p_Text As String)
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                f_ModifierBoxText_Integer(f_FilterString(p_Text))
            Case eTextBoxDataType.Decimal
                f_ModifierBoxText_Decimal(f_FilterString(p_Text))
            Case Else
                f_ModifierBoxText_String(p_Text)
        End Select
    End Sub
    ''' <summary>
    ''' Modification de la valeur contenue dans le controle
    ''' </summary>
    ''' <param name="p_Text">Chaine à formater, supposée correcte</param>
    Private Sub f_ModifierBoxText_Integer(ByVal p_Text As String)
        Dim Value As Long
        Dim TexteAvecFormat As String

        ' With ZeroEmptyYes, empty text stays empty and is not turned into "0". With the other
        ' zero modes an empty entry is stored as "0".
        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                TexteAvecFormat = ""
            Else
                Value = f_Convertir_String_To_Long(p_Text)
                TexteAvecFormat = f_Format_Integer_ISO(Value)
            End If
        Else
            Value = f_Convertir_String_To_Long(p_Text)
            TexteAvecFormat = f_Format_Integer_ISO(Value)
        End If

        If _BoxText <> TexteAvecFormat Then
            BoxText = TexteAvecFormat
        End If
    End Sub
    ''' <summary>
    ''' Modification de la valeur contenue dans le controle
    ''' </summary>
    ''' <param name="p_Text">Chaine à formater, supposée correcte</param>
    Private Sub f_ModifierBoxText_Decimal(ByVal p_Text As String)
        Dim Value As Double
        Dim TexteAvecFormat As String
        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                TexteAvecFormat = ""
            Else
                Value = f_Convertir_String_To_Double(p_Text)
                TexteAvecFormat = f_Format_Decimal_ISO(Value)
            End If
        Else
            Value = f_Convertir_String_To_Double(p_Text)
            TexteAvecFormat = f_Format_Decimal_ISO(Value)
        End If

        If _BoxText <> TexteAvecFormat Then
            BoxText = TexteAvecFormat
        End If
    End Sub
    ''' <summary>
    ''' Modification de la valeur contenue dans le controle
    ''' </summary>
    ''' <param name="p_Text">Chaine à formater, supposée correcte</param>
    Private Sub f_ModifierBoxText_String(ByVal p_Text As String)
        ' Valeur de type string: Pas de formatage
        If _BoxText <> p_Text Then
            BoxText = p_Text
            ' The label box is refreshed with the stored label only when the code text actually
            ' changed.
            txt_Libelle.Text = _LibBoxText
        End If
    End Sub
    ''' <summary>
    ''' Supprime de la chaine les unités et autres caractères non voulus.
    ''' </summary>
    ''' <param name="p_Text">Chaine à filtrer</param>
    ''' <returns>Chaine filtrée</returns>
    Private Function f_FilterString(ByVal p_Text As String) As String
        ' Suppression des unités
        If LeftUnit.Length > 0 Then p_Text = p_Text.Replace(LeftUnit, "")
        ' Worked example: with RightUnit "kg", "12 kg " becomes "12". Every occurrence is removed,
        ' not only the one at the end.
        If RightUnit.Length > 0 Then p_Text = p_Text.Replace(RightUnit, "")
        p_Text = p_Text.Trim ' Suppression des espaces éventuels
        Return p_Text
    End Function
    ''' <summary>
    ''' Afficher dans la boite la valeur formatée.
    ''' </summary>
    Protected Overridable Sub f_Afficher_Valeur()
        ' Afficher la valeur selon les paramètres de la boite

        If IsDBNull(_BoxText) Then
            ' databound à une zone sans valeur:
            txt_Code.Text = String.Empty
            txt_Libelle.Text = String.Empty
        Else
            ' Un databound est possible: affichage formaté
            Select Case _BoxDataType
                Case eTextBoxDataType.Integer
                    f_Afficher_Integer() ' type entier
                Case eTextBoxDataType.Decimal
                    f_Afficher_Decimal() ' type decimal
                Case eTextBoxDataType.MinTimeSpan
                    f_Afficher_MinTimeSpan() ' affichage des minutes en format temps:
                Case Else
                    txt_Code.Text = _BoxText ' Type chaine: pas de formatage
            End Select
            'Affichage du libellé
            txt_Libelle.Text = _LibBoxText
        End If
    End Sub
    ''' <summary>
    ''' Affichage d'une valeur entière
    ''' </summary>
    Private Sub f_Afficher_Integer()
        Dim Value As Long
        ' ZeroYesHide still stores "0" but shows an empty box. ZeroEmptyYes stores an empty
        ' string.
        If (_ZeroValue = eTextBoxZero.ZeroEmptyYes) AndAlso (_BoxText.Length = 0) Then
            ' Si vide autorisé et chaine vide: Ne pas afficher de zéro
            txt_Code.Text = ""
        Else
            ' Conversion de la chaine de caractère en entier
            Value = f_Convertir_String_To_Long(_BoxText)

            If Not _FormatLoaded Then f_Init_BoxFormat()

            If Value = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                ' Si zéro masqué activé et valeur nulle: N'affiche pas le zéro
                txt_Code.Text = ""
            Else
                ' Formatage de la chaine
                txt_Code.Text = Format(Value, _BoxFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Affichage d'une valeur décimale
    ''' </summary>
    Private Sub f_Afficher_Decimal()
        Dim Value As Double
        If (_ZeroValue = eTextBoxZero.ZeroEmptyYes) AndAlso (_BoxText.Length = 0) Then
            ' Si vide autorisé et chaine vide: Ne pas afficher de zéro
            txt_Code.Text = ""
        Else
            ' Conversion de la chaine de caractère en double
            Value = f_Convertir_String_To_Double(_BoxText)

            If Not _FormatLoaded Then f_Init_BoxFormat()

            If Value = 0.0# AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                ' Si zéro masqué activé et valeur nulle: N'affiche pas le zéro
                txt_Code.Text = ""
            Else
                ' Formatage de la chaine
                txt_Code.Text = Format(Value, _BoxFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Affichage en format Heure - Minutes d'une valeur de minutes 
    ''' au format TimeSpan.
    ''' </summary>
    ''' <remarks>
    ''' Exemple: 51 H 35 min
    ''' </remarks>
    Private Sub f_Afficher_MinTimeSpan()
        ' The pattern is built only by f_Init_BoxFormat for MinTimeSpan, so the format must be
        ' loaded before matching.
        If Not _FormatLoaded Then f_Init_BoxFormat()
        Dim strVal As String
        Dim intDay As Integer, intHour As Integer, intMin As Integer
        Dim MatchValue As Match
        Dim dec As Decimal
        Dim sp As TimeSpan

        ' Nettoyage de la chaine
        strVal = _BoxText.ToLower.Replace("min", "m").Replace("day", "d").Replace("jour", "j").Replace(" ", "")

        ' Comparaison de la chaine avec l'expression du format
        MatchValue = _BoxRegex.Match(strVal)

        ' Extraction des données
        intDay = CInt(Val(MatchValue.Groups("day").Value))
        ' Val of an empty group gives 0, so a part that is left out counts as zero. "45" alone
        ' means 45 minutes.
        intHour = CInt(Val(MatchValue.Groups("hour").Value))
        intMin = CInt(Val(MatchValue.Groups("min").Value))

        ' Worked example: "1 day 2h 30min" is cleaned to "1d2h30m". That gives 1*1440 + 2*60 + 30
        ' = 1590 minutes, which is shown as "26 H 30 min". Text the pattern does not match gives 0
        ' minutes.
        dec = (intDay * 1440) + (intHour * 60) + intMin

        If dec = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
            ' Si zéro masqué activé et valeur nulle: N'affiche pas le zéro
            txt_Code.Text = ""
        Else
            ' Formatage de la chaine
            sp = System.TimeSpan.FromMinutes(Convert.ToDouble(dec))
            ' Days are folded into hours, so 1590 minutes show as 26 hours and not as 1 day. The
            ' displayed form matches the pattern again, so it reads back as the same value.
            intHour = sp.Days * 24 + sp.Hours

            If intHour > 0 Then
                txt_Code.Text = intHour & " H " & sp.Minutes.ToString.PadLeft(2, "0"c) & " min"
            Else
                txt_Code.Text = sp.Minutes & " min"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Valider la saisie de l'utilisateur
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String) As Boolean
        ' Vérifie si la chaine rentrée correspon au type de données
        ' sous dispositif de filtrage des unités
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                Return f_Valider_Saisie_Integer(f_FilterString(p_Text))
            Case eTextBoxDataType.Decimal
                Return f_Valider_Saisie_Decimal(f_FilterString(p_Text))
            Case Else
                Return f_Valider_Saisie_String(f_FilterString(p_Text))
        End Select
    End Function
    ''' <summary>
    ''' Vérifie si la chaine est un entier, si min et max sont respectés,
    ''' si zéro est autorisé.
    ''' </summary>
    ''' <param name="p_Text">Chaine à vérifier</param>
    ''' <returns>True si la vérification validée</returns>
    Private Function f_Valider_Saisie_Integer(ByVal p_Text As String) As Boolean
        Dim Value As Long

        If p_Text.Length = 0 Then
            Value = 0
        Else
            ' Chaine rentrée non vide: vérifier que c'est bien un entier
            Try
                Value = Long.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or
                                              Globalization.NumberStyles.AllowThousands)
            Catch
                ' La chaine ne peut être interpétée comme un nombre entier:
                ' Sélectionner la chaine affichée et retourner faux 
                txt_Code.Select(0, txt_Code.Text.Length)
                f_Afficher_message(2)
                Return False
            End Try
        End If

        ' Zero, including an empty entry, is exempt from the MinValue/MaxValue range. It is
        ' refused only under ZeroNo. Worked example: with bounds 10 and 100, "0" passes under
        ' ZeroYesHide but "5" fails.
        If Value = 0 Then
            ' Valeur nulle:
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                ' Refuse les valeurs nulles (chaine format "" ou "0"):
                ' Sélectionner la chaine affichée et retourner faux 
                ' (afficher le message)
                txt_Code.Select(0, txt_Code.Text.Length)
                f_Afficher_message(1)
                Return False
            End If

        ElseIf (Value < _MinValue) Or (Value > _MaxValue) Then
            ' Valeur non nulle dépassant les bornes
            ' Sélectionner la chaine affichée et retourner faux 
            ' (afficher le message)
            txt_Code.Select(0, txt_Code.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        ' Retourner un test positif
        Return True
    End Function
    ''' <summary>
    ''' Vérifie si la chaine est un nombre réel, si min et max sont respectés,
    ''' si zéro est autorisé.
    ''' </summary>
    ''' <param name="p_Text">Chaine à vérifier</param>
    ''' <returns>True si la vérification validée</returns>
    Private Function f_Valider_Saisie_Decimal(ByVal p_Text As String) As Boolean
        Dim Value As Double

        If p_Text.Length = 0 Then
            Value = 0.0#
        Else
            ' Chaine rentrée non vide: vérifier que c'est bien un réel
            Try
                Value = Double.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or
                                             Globalization.NumberStyles.AllowDecimalPoint Or
                                             Globalization.NumberStyles.AllowThousands)
            Catch
                ' La chaine ne peut être interpétée comme un nombre réel:
                ' Sélectionner la chaine affichée et retourner faux 
                txt_Code.Select(0, txt_Code.Text.Length)
                f_Afficher_message(2)
                Return False
            End Try
        End If

        ' Same rule as for integers. The bounds are Integer, so a decimal entry is compared
        ' against whole-number limits.
        If Value = 0.0# Then
            ' Valeur nulle:
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                ' Refuse les valeurs nulles (chaine format "" ou "0" ou "0.0"):
                ' Sélectionner la chaine affichée et retourner faux 
                ' (afficher le message)
                txt_Code.Select(0, txt_Code.Text.Length)
                f_Afficher_message(1)
                Return False
            End If

        ElseIf (Value < _MinValue) Or (Value > _MaxValue) Then
            ' Valeur non nulle dépassant les bornes
            ' Sélectionner la chaine affichée et retourner faux 
            ' (afficher le message)
            txt_Code.Select(0, txt_Code.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        ' Retourner un test positif
        Return True
    End Function
    ''' <summary>
    ''' Validation de la saisie de l'utilisateur
    ''' </summary>
    ''' <param name="p_Text">Chaine à vérifier</param>
    ''' <returns>Toujours True</returns>
    Private Function f_Valider_Saisie_String(ByVal p_Text As String) As Boolean
        ' Toujours valider pour le type String:
        Return True
    End Function
    ''' <summary>
    ''' Afficher une message d'erreur.
    ''' </summary>
    ''' <param name="Index">Type de message</param>
    Private Sub f_Afficher_message(ByVal Index As Integer)
        ' Text that does not parse shows the incorrect-value message; other validation failures
        ' show the range message. The message box uses LabelText as its title.
        Dim Msg As String

        Select Case Index
            Case 1
                ' In Msg_MinMax, %1 and %2 are replaced by the bounds in the display format, so
                ' any unit and the trailing space appear in the message.
                If _Msg_MinMax.Length > 0 Then
                    ' Message d'erreur de min-max:
                    Msg = _Msg_MinMax.Replace("%1", _MinValue.ToString(_BoxFormat))
                    Msg = Msg.Replace("%2", _MaxValue.ToString(_BoxFormat))
                Else
                    Msg = "La valeur doit être comprise entre " &
                        _MinValue.ToString(CStr(_BoxFormat)) & " et " &
                        _MaxValue.ToString(CStr(_BoxFormat)) & "."
                End If
            Case Else
                ' Message d'erreur de mauvaise valeur:
                If _Msg_IncorrectValue.Length > 0 Then
                    Msg = _Msg_IncorrectValue
                Else
                    Msg = "Valeur incorrecte."
                End If
        End Select

        ' Flag d'erreur 
        MsgBox(Msg, MsgBoxStyle.Exclamation, LabelText)
    End Sub

#End Region

#Region " Proprietés Publiques "

    ''' <summary>
    ''' Propriété simulant la propriété du même nom dans les controles standards.
    ''' Attention:
    ''' Cette propriété ne doit pas être exposée pour le DataBinding.
    ''' </summary>
    ''' <value>Modification de la propriété Text par les méthodes du control</value>
    <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Text() As String
        Get
            ' Retourne la propriété Text de la boite
            Return txt_Code.Text
        End Get
        Set(ByVal Value As String)
            ' Modifier si Value est correcte:
            f_Valider_Saisie(Value)
            ' The result of f_Valider_Saisie is not used here. An invalid value still reaches
            ' f_ModifierBoxText, where numeric text that does not parse becomes zero.
            f_ModifierBoxText(Value)
        End Set
    End Property
    ''' <summary>
    ''' Propriété contenant la valeur correspondant dans cette boite.
    ''' </summary>
    ''' <value>Charger la boite de texte</value>
    <Bindable(True), DefaultValue(""), Category("Box"), _
    Description("La valeur contenue dans ce controle.")> _
    Public Property BoxText() As String
        Get
            Return _BoxText
        End Get
        Set(ByVal Value As String)
            ' The value is stored before anything else because WriteValue below reads it back
            ' through this property. The binding is created with DataSourceUpdateMode.Never, so
            ' this setter is the only place where the control pushes a value to its data source.
            _BoxText = Value
            ' Affichage de la valeur
            f_Afficher_Valeur()
            ' Without this call a value set in code, typed by the user or picked in the list would
            ' stay in the control and never reach the bound row.
            If _BindData IsNot Nothing Then _BindData.WriteValue()
        End Set
    End Property
    ''' <summary>
    ''' Position gauche de la boite de saisie par rapport au premier bouton.
    ''' </summary>
    ''' <value>Position gauche de la boite par rapport aupremier bouton</value>
    <Category("Box"), DefaultValue(-1), Description("Position gauche de la partie 'boite' du controle.")> Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Integer)
            ' -1 means the boxes are anchored to the right edge; see f_Position_TextBox.
            _BoxLeft = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Largeur de la partie affichage de la valeur du controle
    ''' </summary>
    <Category("Box"), DefaultValue(100), Description("Largeur de la partie 'boite' du controle.")> Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            Invalidate()
        End Set
    End Property
    <DefaultValue(150)> Public Property LibelleBoxText_Width As Integer
        Get
            Return _LibBoxWidth
        End Get
        Set(value As Integer)
            _LibBoxWidth = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Mise à l'échelle des coordonnées et dimensions du control par rapport à
    ''' la plateforme d'exécution.
    ''' </summary>
    ''' <remarks>
    ''' Les propriétés MaxLength, BoxWidth, BoxLeft ne sont pas modifiées.
    ''' </remarks>
    <Category("Box"), DefaultValue(False), _
    Description("Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur.")> Public Property Autoscaling() As Boolean
        Get
            Return _AutoScaling
        End Get
        Set(ByVal Value As Boolean)
            _AutoScaling = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Style de trait représentant la bordure du controle.
    ''' </summary>
    <Category("Box"), _
    DefaultValue(GetType(BorderStyle), "FixedSingle"), _
    Description("Style de la bordure du controle.")> Public Property BorderStyle() As BorderStyle
        Get
            Return txt_Code.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            txt_Code.BorderStyle = Value
            txt_Libelle.BorderStyle = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Position de départ de la sélection dans le texte affiché.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Property SelectionStart() As Integer
        Get
            Return txt_Code.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            txt_Code.SelectionStart = Value
        End Set
    End Property
    ''' <summary>
    ''' Longueur de la sélection dans le texte.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Property SelectionLength() As Integer
        Get
            Return txt_Code.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            txt_Code.SelectionLength = Value
        End Set
    End Property
    ''' <summary>
    ''' Texte sélectionné.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Property SelectedText() As String
        Get
            Return txt_Code.SelectedText
        End Get
        Set(ByVal Value As String)
            txt_Code.SelectedText = Value
            ' Vérifier que le texte proposé est correct
            f_Valider_Saisie(txt_Code.Text)
            f_ModifierBoxText(txt_Code.Text)
        End Set
    End Property
    ''' <summary>
    ''' Alignement horizontal du texte
    ''' </summary>
    <Category("Box"), DefaultValue(GetType(HorizontalAlignment), "Left"), _
    Description("Alignement horizontal du texte.")> Public Property TextAlign() As HorizontalAlignment
        Get
            Return txt_Code.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            txt_Code.TextAlign = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Permet la saisie de texte sur plusieurs lignes.
    ''' </summary>
    <Category("Box"), DefaultValue(False), Description("Autorise ou non la saisie d'un texte sur plusieurs lignes.")> Public Property Multiline() As Boolean
        Get
            Return txt_Code.Multiline
        End Get
        Set(ByVal Value As Boolean)
            txt_Code.Multiline = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Barres de défilement affichées pour les box de multilignes.
    ''' </summary>
    <Category("Box"), DefaultValue(GetType(ScrollBars), "None"), Description("Barres de défilement en multiligne.")> Public Property Scrollbars() As ScrollBars
        Get
            Return txt_Code.ScrollBars
        End Get
        Set(ByVal Value As ScrollBars)
            txt_Code.ScrollBars = Value
        End Set
    End Property
    ''' <summary>
    ''' Caractère remplaçant les caractères affichés dans la box
    ''' (Masquage pour la saisie de mot de passe par exemple)
    ''' </summary>
    <Category("Box"), DefaultValue(ControlChars.NullChar), Description("Caractère à afficher pour la saisie d'un mot de passe.")> Public Property PasswordChar() As Char
        Get
            Return txt_Code.PasswordChar
        End Get
        Set(ByVal Value As Char)
            txt_Code.PasswordChar = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Conversion des caractères automatiquement en lettre capitale ou majuscule
    ''' </summary>
    <DefaultValue(GetType(CharacterCasing), "Normal"), Category("Box"), _
    Description("Transformation automatique des caractères en majuscules ou en minuscules.")> Public Property CharacterCasing() As CharacterCasing
        Get
            Return txt_Code.CharacterCasing
        End Get
        Set(ByVal Value As CharacterCasing)
            txt_Code.CharacterCasing = Value
        End Set
    End Property
    ''' <summary>
    ''' Le nombre de caractère maximum saisissables dans la box.
    ''' (Valable pour tout type de texte)
    ''' </summary>
    <Description("Longueur maximale du texte saisi (tous types de données)."), DefaultValue(32767), Category("Box")> Public Property MaxLength() As Integer
        Get
            Return txt_Code.MaxLength
        End Get
        Set(ByVal Value As Integer)
            txt_Code.MaxLength = Value
        End Set
    End Property
    ''' <summary>
    ''' Le nombre de chiffre après la virgule pour une valeur de type réel.
    ''' </summary>
    <Category("Box"), DefaultValue(2), _
    Description("Nombre de chiffres après la virgule (type décimal).")> Public Property DecimalDigits() As Integer
        Get
            Return _DecimalDigits
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 10 fall back to 0, not to the nearest limit, so 12 gives 0. Ten
            ' is also the number of decimals kept by the ISO format.
            If (Value >= 0) And (Value <= 10) Then
                _DecimalDigits = Value
            Else
                _DecimalDigits = 0
            End If
            _FormatLoaded = False
        End Set
    End Property
    ''' <summary>
    ''' Indique le comportement de la valeur Zero.
    ''' </summary>
    <DefaultValue(GetType(eTextBoxZero), "ZeroYesHide"), Category("Box"), _
    Description("Indique le comportement de la valeur zéro (Type décimal ou entier).")> Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)
            _ZeroValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Indique s'il faut afficher le caractère de séparation des milliers.
    ''' </summary>
    <DefaultValue(False), Category("Box"), _
    Description("Indique s'il faut afficher le caractère de séparation des milliers (Type décimal ou entier).")> Public Property ThousandsVisible() As Boolean
        Get
            Return _ThousandsVisible
        End Get
        Set(ByVal Value As Boolean)
            _ThousandsVisible = Value
            _FormatLoaded = False
        End Set
    End Property
    ''' <summary>
    ''' Texte à ajouter à gauche de la valeur
    ''' </summary>
    <Localizable(True)> <Category("Box"), DefaultValue(""), _
     Description("Texte de l'unité à ajouter à gauche de la valeur (Type décimal ou entier.")> Public Property LeftUnit() As String
        Get
            Return _LeftUnit
        End Get
        Set(ByVal Value As String)
            _LeftUnit = Value
            _FormatLoaded = False
        End Set
    End Property
    ''' <summary>
    ''' Texte à ajouter à droite de la valeur
    ''' </summary>
    <Localizable(True), DefaultValue(""), Category("Box"), _
    Description("Texte de l'unité à ajouter à droite de la valeur (Type décimal ou entier.")> Public Property RightUnit() As String
        Get
            Return _RightUnit
        End Get
        Set(ByVal Value As String)
            _RightUnit = Value
            _FormatLoaded = False
        End Set
    End Property
    ''' <summary>
    ''' Donne le type des données de la valeur contenue.
    ''' </summary>
    <Category("Box"), Description("Type de données de la valeur contenue dans ce controle."), DefaultValue(GetType(eTextBoxDataType), "String")> Public Property BoxDataType() As eTextBoxDataType
        Get
            Return _BoxDataType
        End Get
        Set(ByVal Value As eTextBoxDataType)
            _BoxDataType = Value
            f_Init_BoxFormat()
        End Set
    End Property
    ''' <summary>
    ''' Valeur minimale autorisée en saisie
    ''' </summary>
    <DefaultValue(0), Category("Box"), _
     Description("Valeur minimale autorisée en saisie (type décimal ou entier).")> Public Property MinValue() As Integer
        Get
            Return _MinValue
        End Get
        Set(ByVal Value As Integer)
            _MinValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Valeur maximale autorisée en saisie
    ''' </summary>
    <Category("Box"), _
     Description("Valeur maximale autorisée en saisie (type décimal ou entier)."), DefaultValue(2147483647)> Public Property MaxValue() As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal Value As Integer)
            _MaxValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Passer la box en mode Lecture seulement
    ''' </summary>
    <Category("Box"), DefaultValue(False), _
     Description("indique si la valeur est en lecture seule.")> Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value

            ' A read-only control cannot take the focus through this style.
            Me.SetStyle(Windows.Forms.ControlStyles.Selectable, Not Value)

            If Value Then
                txt_Code.BackColor = _BoxRoBackColor
                txt_Code.ForeColor = _BoxRoForeColor
                ' A new copy menu is built each time the control is set to read-only. Msg_Copy is
                ' read at that moment, so changing it later does not affect existing menus.
                If _cms_Box IsNot Nothing Then _cms_Box.Dispose()
                _cms_Box = New ContextMenuStrip
                If _Msg_Copy.Length > 0 Then
                    _cms_Box.Items.Add(_Msg_Copy, Nothing, AddressOf Me.cms_Copier)
                Else
                    _cms_Box.Items.Add("Copier", Nothing, AddressOf Me.cms_Copier)
                End If

                txt_Code.ContextMenuStrip = _cms_Box
            Else
                txt_Code.BackColor = _BoxBackColor
                txt_Code.ForeColor = _BoxForeColor
                txt_Code.ContextMenuStrip = Nothing

            End If
        End Set
    End Property
    ''' <summary>
    ''' Texte du libellé
    ''' </summary>
    <Localizable(True), Category("Libellé"), DefaultValue(""), _
    Description("Texte du libellé devant la boite de saisie de la valeur.")> Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Souligner ou non le label
    ''' </summary>
    <DefaultValue(True), Category("Libellé"), Description("Indique si le libellé doit être souligné.")> Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Alignement horizontal du libellé
    ''' </summary>
    <Category("Libellé"), Description("Alignement horizontal du libellé."), DefaultValue(GetType(StringAlignment), "Near")> Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Couleur d'arrière plan de la boite.
    ''' </summary>
    <Description("Indique la couleur d'arrière-plan de la boite de saisie."), _
     Category("Couleurs"), DefaultValue(GetType(Color), "Window")> _
     Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            ' The colour is always stored, but it is shown only outside read-only mode. Read-only
            ' mode uses BoxRoBackColor.
            _BoxBackColor = Value
            If Not _ReadOnly Then
                txt_Code.BackColor = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Couleur du texte de la boite.
    ''' </summary>
    <Category("Couleurs"), _
     Description("Indique la couleur du texte de la valeur dans la boite de saisie."), _
     DefaultValue(GetType(Color), "WindowText")> Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            If Not _ReadOnly Then
                txt_Code.ForeColor = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Couleur d'arrière plan lorsque la boite est en lecture seulement.
    ''' </summary>
    <DefaultValue(GetType(Color), "LemonChiffon"), Category("Couleurs"), _
     Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoBackColor = Value
            If _ReadOnly Then
                txt_Code.BackColor = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Couleur du texte lorsque la boite est en lecture seulement.
    ''' </summary>
    <Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule."), _
        DefaultValue(GetType(Color), "Black"), Category("Couleurs")> Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            If _ReadOnly Then
                txt_Code.ForeColor = Value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Couleur de la ligne sous le libellé
    ''' </summary>
    <DefaultValue(GetType(Color), "Window"), Category("Couleurs"), _
     Description("Indique la couleur de la ligne sous le libellé.")> Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            _LineColor = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Image du bouton gauche.
    ''' </summary>
    <DefaultValue(GetType(Image), "nothing"), Category("Boutons"), Description("Image du bouton gauche.")> Public Property LbtnImage() As Image
        Get
            Return _LbtnImage
        End Get
        Set(ByVal Value As Image)
            _LbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Image du bouton droit.
    ''' </summary>
    <DefaultValue(GetType(Image), "nothing"), Category("Boutons"), Description("Image du bouton droit.")> Public Property RbtnImage() As Image
        Get
            Return _RbtnImage
        End Get
        Set(ByVal Value As Image)
            _RbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Garde l'espace du bouton droit même s'il n'est pas visible.
    ''' </summary>
    <Category("Boutons"), DefaultValue(True), Description("Indique si l'espace du premier bouton droit est conservé.")> Public Property KeepRbtnSpace() As Boolean
        Get
            Return _KeepRbtnSpace
        End Get
        Set(ByVal Value As Boolean)
            _KeepRbtnSpace = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Masquage du bouton gauche.
    ''' </summary>
    <Category("Boutons"), DefaultValue(False), Description("Indique si le bouton gauche doit etre visible.")> Public Property LbtnVisible() As Boolean
        Get
            Return _LbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _LbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Masquage du bouton droit.
    ''' </summary>
    <DefaultValue(False), Description("Indique si le bouton droit doit etre visible."), _
        Category("Boutons")> Public Property RbtnVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _RbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    <Category("Boutons"), DefaultValue(6), Description("Distance entre les deux boutons droits.")> Public Property SizeBetweenRightButtons() As Integer
        Get
            Return _SizeBetweenRightButtons
        End Get
        Set(ByVal Value As Integer)
            _SizeBetweenRightButtons = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Passer le bouton gauche en Enabled
    ''' </summary>
    <Category("Boutons"), Description("Indique si le bouton gauche doit etre Enabled."), DefaultValue(True)> Public Property LbtnEnabled() As Boolean
        Get
            Return _LbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _LbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()

        End Set
    End Property
    ''' <summary>
    ''' Passer le bouton droit en Enabled
    ''' </summary>
    <Category("Boutons"), Description("Indique si le bouton droit doit etre Enabled."), _
     DefaultValue(True)> Public Property RbtnEnabled() As Boolean
        Get
            Return _RbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' ToolTip inscrit au niveau de la Form qui affiche les infos du control
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Property ToolTip() As ToolTip
        Get
            Return _ToolTip
        End Get
        Set(ByVal Value As ToolTip)
            _ToolTip = Value
        End Set
    End Property
    ''' <summary>
    ''' Indique si la saisie a été validée
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property DataEntryValidated() As Boolean
        Get
            Return _DataEntryValidated
        End Get
    End Property
    ''' <summary>
    ''' Chaine du message de saisie incorrecte
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Shared Property Msg_IncorrectValue() As String
        Get
            ' The messages are Shared, so one assignment applies to every instance. When they are
            ' empty, French defaults are used.
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal Value As String)
            _Msg_IncorrectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Message d'erreur de min-max
    ''' </summary>
    ''' <value>Chaine vide</value>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Shared Property Msg_MinMax() As String
        Get
            Return _Msg_MinMax
        End Get
        Set(ByVal Value As String)
            _Msg_MinMax = Value
        End Set
    End Property
    ''' <summary>
    ''' Libellé du menu de copie de la boite de saisie
    ''' </summary>
    ''' <value>Chaine vide</value>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Shared Property Msg_Copy() As String
        Get
            Return _Msg_Copy
        End Get
        Set(ByVal Value As String)
            _Msg_Copy = Value
        End Set
    End Property
    ''' <summary>
    ''' Comportement de sélection lorsque le controle reçoit le focus.
    ''' </summary>
    ''' <remarks>
    ''' Le texte du controle est automatiquement sélectionné quand il reçoit le focus
    ''' </remarks>
    <Category("Box"), DefaultValue(False), _
    Description("Flag permettant de selectionner la cellule lorsqu'elle possède le focus.")> Public Property SelectOnFocus() As Boolean
        Get
            Return _SelectOnFocus
        End Get
        Set(ByVal Value As Boolean)
            _SelectOnFocus = Value
        End Set
    End Property
    ''' <summary>
    ''' Par défaut, interface en Read Write avec la valeur contenu dans la cellule
    ''' </summary>
    ''' <value>Valeur de la cellule</value>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public Property Value() As Object
        Get
            ' The type returned follows BoxDataType: Integer, Decimal, or the stored string for
            ' other types.
            Return GetValue()
        End Get
        Set(ByVal Value As Object)
            SetValue(Value)
        End Set
    End Property

    Public Property Source() As System.Data.DataSet
        Get
            Return _dsSource
        End Get
        Set(ByVal Value As System.Data.DataSet)
            _dsSource = Value
        End Set
    End Property
    <DefaultValue("")> _
    Public Property Table() As String
        Get
            Return _strTableSource
        End Get
        Set(ByVal Value As String)
            _strTableSource = Value
        End Set
    End Property
    <DefaultValue("")> _
    Public Property Colonne_Code() As String
        Get
            Return _strColonneCode
        End Get
        Set(ByVal Value As String)
            _strColonneCode = Value
        End Set
    End Property
    <DefaultValue("")> _
    Public Property Colonne_Libelle() As String
        Get
            Return _strColonneLibelle
        End Get
        Set(ByVal Value As String)
            _strColonneLibelle = Value
        End Set
    End Property
    <DefaultValue("_#0000")> _
    Public Property Code_Localisation() As String
        Get
            Return _strCodeLocalisation
        End Get
        Set(ByVal Value As String)
            _strCodeLocalisation = Value
        End Set
    End Property
    Public Property Label_Texte() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            ' In LibelleSeul mode the text goes straight to the radio button and LabelText is left
            ' unchanged.
            If _blnLibelleSeul Then
                rdo_Selection.Text = Value
            Else
                _LabelText = Value
            End If
            Me.Invalidate()

        End Set
    End Property
    Public Property Picker() As IfrmPickerCodeLib
        Get
            Return _frmPicker
        End Get
        Set(ByVal Value As IfrmPickerCodeLib)
            _frmPicker = Value
        End Set
    End Property
    Public Property TitrePicker() As String
        Get
            Return _strTitrePicker
        End Get
        Set(ByVal Value As String)
            _strTitrePicker = Value
        End Set
    End Property
    Public Property Filtre_Permanent() As String
        Get
            Return _strFiltrePermanent
        End Get
        Set(ByVal Value As String)
            _strFiltrePermanent = Value
        End Set
    End Property
    Public Property Selectionnable() As Boolean
        Get
            Return _blnSelectionnable
        End Get
        Set(ByVal Value As Boolean)
            _blnSelectionnable = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    Public Property AutoCheck() As Boolean
        Get
            Return _blnAutoCheck
        End Get
        Set(ByVal Value As Boolean)
            _blnAutoCheck = Value
        End Set
    End Property
    Public Property Selectionner() As Boolean
        Get
            Return _blnSelectionner
        End Get
        Set(ByVal Value As Boolean)
            ' When Selectionnable is off, the call has no effect. It also does nothing when the
            ' state is already the requested one, which stops siblings from deselecting each other
            ' in a loop.
            If _blnSelectionnable AndAlso _blnSelectionner <> Value Then
                f_Selection_Change(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Image du deuxième bouton droit.
    ''' </summary>
    <DefaultValue(GetType(Image), "nothing"), Category("Boutons"), Description("Image du deuxième bouton droit.")> Public Property Image_Selection() As Image
        Get
            Return _Image_Selection
        End Get
        Set(ByVal Value As Image)
            _Image_Selection = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property
    Public Property LibelleSeul() As Boolean
        Get
            Return _blnLibelleSeul
        End Get
        Set(ByVal Value As Boolean)
            _blnLibelleSeul = Value
            If Value Then
                ' The radio button takes the full width so it can show the label text itself.
                rdo_Selection.Width = Me.Width - 3
            Else
                rdo_Selection.Top = 0
                rdo_Selection.Width = 13
            End If
            Me.Invalidate()
        End Set
    End Property

    Public Property Affiche_Couleur() As Boolean
        Get
            Return _blnAfficheCouleur
        End Get
        Set(ByVal Value As Boolean)
            _blnAfficheCouleur = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Couleur() As Color
        Get
            Return _clrCouleur
        End Get
        Set(ByVal Value As Color)
            _clrCouleur = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Couleur_Selection() As Color
        Get
            Return _clrCouleurSelection
        End Get
        Set(ByVal Value As Color)
            _clrCouleurSelection = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Couleur_Fond() As Color
        Get
            Return _clrBackColor
        End Get
        Set(ByVal Value As Color)
            _clrBackColor = Value
        End Set
    End Property

    Public Property Nom_Colonne_Couleur() As String
        Get
            Return _strNomColonneCouleur
        End Get
        Set(ByVal Value As String)
            _strNomColonneCouleur = Value
        End Set

    End Property
#End Region

#Region " Methodes Publiques "

    ''' <summary>
    ''' Se connecter à une source de donnée.
    ''' </summary>
    ''' <param name="DataSource">Object représentant la source du Binding</param>
    ''' <param name="DataMember">La colonne qui sera liée à ce controle</param>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)

        ' Créer un Binding
        _BindData = New Binding("BoxText", DataSource, DataMember, True, DataSourceUpdateMode.Never)

        ' Ajouter le binding à la box
        Me.DataBindings.Add(_BindData)

        ' Définir le comportement du Binding selon la valeur du type de la data box
        ' Si le format de la Box <> du DataSet un gestionnaire d'événement est chargé
        ' pour palier au problème
        Select Case _BoxDataType
            ' The Format/Parse pair is chosen from BoxDataType at this moment, and Dispose removes
            ' the pair that matches BoxDataType at that later time. The type should therefore be
            ' set before binding and left unchanged afterwards.
            Case eTextBoxDataType.Integer
                ' Types de données TextBoxInteger:
                AddHandler _BindData.Format, AddressOf Me.OnBindingFormat_Integer
                AddHandler _BindData.Parse, AddressOf Me.OnBindingParse_Integer

            Case eTextBoxDataType.Decimal
                ' Types de données TextBoxDecimal:
                AddHandler _BindData.Format, AddressOf Me.OnBindingFormat_Decimal
                AddHandler _BindData.Parse, AddressOf Me.OnBindingParse_Decimal

            Case Else
                ' Autres types de données: chaines déjà au format ISO
                AddHandler _BindData.Format, AddressOf Me.OnBindingFormat_String
                AddHandler _BindData.Parse, AddressOf Me.OnBindingParse_String
        End Select
    End Sub
    ''' <summary>
    ''' Retourne les coordonnées du Point haut-gauche de la boite de dialogue à afficher
    ''' en la calant par défaut en dessous du bouton gauche.
    ''' </summary>
    ''' <param name="FormSize">Taille souhaitée de la boite modale</param>
    ''' <returns>Point contenant les nouvelles coordonnées de la boite</returns>
    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point
        ' Positionne la boite modale en dessous du bouton gauche
        Return f_Calculer_PopUp_Location(FormSize, _LbtnBounds)
    End Function
    ''' <summary>
    ''' Retourne les coordonnées du Point haut-gauche de la boite de dialogue à afficher
    ''' en la calant par défaut en dessous du bouton droit.
    ''' </summary>
    ''' <param name="FormSize">Taille souhaitée de la boite modale</param>
    ''' <returns>Point contenant les nouvelles coordonnées de la boite</returns>
    Public Function Get_RightPopUp_Location(ByVal FormSize As Size) As Point
        ' Positionne la boite modale en dessous du bouton droit
        Return f_Calculer_PopUp_Location(FormSize, _RbtnBounds)
    End Function
    ''' <summary>
    ''' Sélectionne le texte contenu dans la box
    ''' </summary>
    Public Sub SelectAll()
        If txt_Code.Text.Length > 0 Then
            ' Sélectionner tout le texte contenu dans la boite
            txt_Code.SelectAll()

        End If
    End Sub
    ''' <summary>
    ''' Copier le texte sélectionné dans le clipboard
    ''' </summary>
    Public Sub Copy()
        If txt_Code.SelectionLength > 0 Then
            ' Copier le texte sélectionné dans le clipboard
            txt_Code.Copy()
        End If
    End Sub
    ''' <summary>
    ''' Couper le texte sélectionné et le mettre dans le clipboard.
    ''' </summary>
    Public Sub Cut()
        If txt_Code.SelectionLength > 0 Then
            ' Couper le texte sélectionné et le mettre dans le clipboard
            txt_Code.Cut()
        End If
    End Sub
    ''' <summary>
    ''' Coller le texte du clipboard dans la box
    ''' </summary>
    Public Sub Paste()
        ' Pasting needs an editable box and text on the clipboard.
        If Not _ReadOnly Then
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
                ' Coller le texte du clipboard dans la box
                txt_Code.Paste()
            End If
        End If

    End Sub
    Private Sub cms_Copier(ByVal sender As Object, ByVal e As EventArgs)
        ' Copies the selection, or the whole text when nothing is selected. An empty box leaves
        ' the clipboard unchanged.
        If txt_Code.SelectionLength > 0 Then
            Clipboard.SetText(txt_Code.SelectedText)
        ElseIf txt_Code.TextLength > 0 Then
            Clipboard.SetText(txt_Code.Text)
        End If
    End Sub
    ''' <summary>
    ''' Annuler les modifications de la box.
    ''' </summary>
    Public Sub Cancel()
        f_Afficher_Valeur()
    End Sub
    ''' <summary>
    ''' Permet d'adapter la valeur de Width selon les coefficients 
    ''' calculés par f_Init_ScaleFactor
    ''' </summary>
    ''' <param name="p_Width">Nouvelle valeur de Width</param>
    Public Sub SetNewWidth(ByVal p_Width As Integer)

        ' Déterminer le facteur d'echelle pour la hauteur, la largeur et la police
        f_Init_ScaleFactor()

        ' Agrandissement de la largeur selon son ratio
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub
    ''' <summary>
    ''' Soumettre une valeur à la boite dans le format de la Box
    ''' </summary>
    ''' <param name="Value">Valeur à entrer dans la boite</param>
    Private Overloads Sub SetValue(ByVal Value As Object)
        ' 1ere étape - Traitement du type de la box sélectionné
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                ' Vérifier que la valeur est un entier
                Try
                    ' CInt rounds to the nearest even number, so 2.5 gives 2. Any value that
                    ' cannot be converted is stored as zero.
                    SetValue(CInt(Value))
                Catch
                    SetValue(0)
                End Try

            Case eTextBoxDataType.Decimal
                ' Vérifier que la valeur est un deicmal
                Try
                    SetValue(CDbl(Value))
                Catch
                    SetValue(0.0#)
                End Try

            Case Else
                ' For String and MinTimeSpan boxes the value is stored as text. Value must not be
                ' Nothing here.
                BoxText = Value.ToString

        End Select
    End Sub
    ''' <summary>
    ''' Soumettre une valeur Entier à la boite selon le format de la boite
    ''' </summary>
    ''' <param name="Value">Valeur à entrer dans la boite</param>
    Public Overloads Sub SetValue(ByVal Value As Integer)
        Dim strValue As String

        ' Zero skips the bounds, as in validation. Non-zero values are clamped, not refused.
        ' Worked example: with bounds 1 and 99, 150 is stored as "99".
        If Value = 0 Then
            ' Zéro accepté?
            If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                ' Zéro autorisé et: afficher "" :
                strValue = ""
            Else
                ' Zéro affichable
                strValue = f_Format_Integer_ISO(0)
            End If

        Else
            ' Valeur non-nulle: vérifier les bornes inf et sup:
            If Value < _MinValue Then
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If

            ' Conversion et formatage de la valeur:
            strValue = f_Format_Integer_ISO(Value)
        End If

        ' Modification du texte contenu dans BoxText:
        If _BoxText <> strValue Then
            BoxText = strValue
        End If
    End Sub
    ''' <summary>
    ''' Soumettre une valeur Décimal à la boite selon le format de la boite
    ''' </summary>
    ''' <param name="Value">Valeur à entrer dans la boite</param>
    Public Overloads Sub SetValue(ByVal Value As Decimal)
        SetValue(CDbl(Value))
    End Sub
    ''' <summary>
    ''' Soumettre une valeur Réelle à la boite selon le format de la boite
    ''' </summary>
    ''' <param name="Value">Valeur à entrer dans la boite</param>
    Public Overloads Sub SetValue(ByVal Value As Double)
        Dim strValue As String

        If Value = 0.0# Then
            ' Zéro accepté?
            If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                ' Zéro autorisé et: afficher "" :
                strValue = ""
            Else
                ' Zéro affichable
                strValue = f_Format_Decimal_ISO(0.0#)
            End If

        Else
            ' Valeur non-nulle: vérifier les bornes inf et sup:
            If Value < _MinValue Then
                ' Same clamping as the Integer overload, against the Integer bounds.
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If

            ' Conversion et formatage de la valeur:
            strValue = f_Format_Decimal_ISO(Value)
        End If

        ' Modification du texte contenu dans BoxText:
        If _BoxText <> strValue Then
            BoxText = strValue
        End If
    End Sub

    ''' <summary>
    ''' Retourner une Valeur au format de la Box
    ''' 1ere étape: Traitement du type de la box sélectionné
    ''' </summary>
    ''' <returns>Valeur retournée par la box</returns>
    Private Function GetValue() As Object
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                Return GetIntegerValue()
            Case eTextBoxDataType.Decimal
                Return GetDecimalValue()
            Case Else
                Return _BoxText
        End Select
    End Function
    ''' <summary>
    ''' Retourner une Valeur entière
    ''' </summary>
    ''' <returns>Valeur entière</returns>
    Public Function GetIntegerValue() As Integer
        Dim int As Integer

        If _BoxText Is Nothing Then
            Return 0
        End If

        If _BoxText.Length = 0 Then
            Return 0
        End If

        Try
            ' Integer.Parse throws on text beyond the Integer range, and that returns 0. For
            ' example "3000000000" gives 0, not a clamped value.
            int = Integer.Parse(_BoxText, Globalization.NumberStyles.AllowLeadingSign Or
                    Globalization.NumberStyles.AllowThousands)
        Catch e As Exception
            Return 0
        End Try

        Return int
    End Function
    ''' <summary>
    ''' Retourner une Valeur décimal
    ''' </summary>
    ''' <returns>Valeur décimale</returns>
    Public Function GetDecimalValue() As Decimal
        Dim dbl As Double

        dbl = GetDoubleValue()

        ' This bound is Decimal.MaxValue. Converting a Double above it to Decimal throws an
        ' OverflowException, so such values are clamped instead.
        If dbl > 7.9228162514264337593543950335E+28 Then
            ' valeur maximum du Decimal, à cause de la conversion Double -> Decimal
            ' au delà de cette valeur, il y a exception!
            Return Decimal.MaxValue
        End If

        Return CDec(dbl)
    End Function
    ''' <summary>
    ''' Retourner une Valeur réelle
    ''' </summary>
    ''' <returns>Valeur réelle</returns>
    Public Function GetDoubleValue() As Double
        ' Empty or unparseable text gives 0.
        Return f_Convertir_String_To_Double(_BoxText)
    End Function
    ''' <summary>
    '''Saisir le code dans l'UserControl et déclencher les action du screener.
    ''' </summary>
    ''' <param name="p_strCode">Code à afficher</param>
    Public Sub SetCode(ByVal p_strCode As String)
        _BoxText = p_strCode
        ' The previous code is set to the new code before validation. The comparison in
        ' f_Action_Valider_Code then finds no change, so a code set from code never raises
        ' Changement_Code. This method also writes _BoxText directly and not through BoxText, so
        ' nothing is written to a bound data source.
        _strAncienCode = p_strCode
        txt_Code.Text = p_strCode
        f_Action_Valider_Code()

        ' The display is redone from the stored code, which applies the number format and shows
        ' the label found in the table.
        f_Afficher_Valeur()
    End Sub
    ''' <summary>
    ''' Retourne le code contenu dans l'UserControl
    ''' </summary>
    ''' <returns>Chaine de caractères</returns>
    Public Function GetCode() As String
        Return txt_Code.Text
    End Function
    ''' <summary>
    ''' Retourne le libellé du code contenu dans l'UserControl
    ''' </summary>
    ''' <returns>Chaine de caractères</returns>
    Public Function GetLibelle() As String
        Return txt_Libelle.Text
    End Function
    ''' <summary>
    ''' Affecter une valeur de libellé au code contenu dans l'UserControl
    ''' </summary>
    ''' <param name="p_strlibelle">Libellé du code</param>
    Public Sub SetLibelle(ByVal p_strlibelle As String)
        _LibBoxText = p_strlibelle
        f_Afficher_Valeur()
    End Sub
    ''' <summary>
    ''' Forcer la case à cochée 
    ''' </summary>
    Public Sub SetCheck()
        rdo_Selection.Checked = True
    End Sub
    ''' <summary>
    ''' Affecte la couleur d'affichage
    ''' </summary>
    ''' <param name="p_Couleur">Valeur de la couleur</param>
    Public Sub SetCouleur(ByVal p_Couleur As Color)
        ' The colour can be set from outside only when the swatch is shown and selection is off.
        ' While the control can be selected, the second right area belongs to the selection arrow.
        If _blnAfficheCouleur And Not _blnSelectionnable Then
            _clrCouleur = p_Couleur
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Ajoute une option de recherche dans le picker
    ''' </summary>
    ''' <param name="p_intCode">Code de l'option</param>
    ''' <param name="p_strLabel">Libellé de l'option</param>
    ''' <param name="p_blnEtat">Indique si l'option est cochée</param>
    ''' <param name="p_strFiltre">Filtre effectuer par l'option</param>
    ''' <returns>Retourne vrai si tout se passe bien.</returns>
    Public Function Ajoute_Option(ByVal p_intCode As Integer, ByVal p_strLabel As String, ByVal p_blnEtat As Boolean, Optional ByVal p_strFiltre As String = "", Optional ByVal p_strRelationFiltreLier As String = "", Optional ByVal p_strColonneLier As String = "", Optional ByVal p_strFiltreLier As String = "") As Boolean
        Dim Option_s As sOptionPicker

        Option_s = New sOptionPicker
        Option_s.Code = p_intCode
        Option_s.Etat = p_blnEtat
        Option_s.Filtre = p_strFiltre
        Option_s.Label = p_strLabel
        Option_s.RelationFiltreLier = p_strRelationFiltreLier
        Option_s.ColonneLier = p_strColonneLier
        Option_s.FiltreLier = p_strFiltreLier

        ' Adding a code that already exists replaces the earlier option.
        If _tabOptions.ContainsKey(p_intCode) Then _tabOptions.Remove(p_intCode)

        _tabOptions.Add(p_intCode, Option_s)

        Return True
    End Function
    ''' <summary>
    ''' Supprimme une option de recherche si l'ID passer en paramètre est valide
    ''' </summary>
    ''' <param name="p_intCode">Code de l'option</param>
    Public Sub SupprimmeOption(ByVal p_intCode As Integer)
        ' -1 removes every option, so an option stored under code -1 cannot be removed on its own.
        If p_intCode = -1 Then
            _tabOptions.Clear()
        ElseIf _tabOptions.ContainsKey(p_intCode) Then
            _tabOptions.Remove(p_intCode)
        End If
    End Sub
    ''' <summary>
    ''' Ajoute un filtre de Code/Libellé dans le dialogue de sélection.
    ''' </summary>
    ''' <param name="p_intCode"> Code du filre</param>
    ''' <param name="p_strLabel">Libéllé du filtre</param>
    ''' <param name="p_strNomChampCodeFiltrage">Code du champs de reference utiliser pour le filtrage des codes/Libellés</param>
    ''' <param name="p_strNomChampLibFiltrage">Code du champs de reference utiliser pour le filtrage des codes/Libellés</param>
    ''' <param name="p_strLibelleChampCode">Libellé du filtrage du code</param>
    ''' <param name="p_strLibelleChampLibelle">Libellé du filtrage du libellé</param>
    ''' <param name="p_strFiltreCodeDefaut">Valeur des filtres du code par defaut</param>
    ''' <param name="p_strFiltreLibelleDefaut">Valeur des filtres du libellé par defaut</param>
    ''' <param name="p_strFiltreOptionnel">Filtre suplémentaire Optionel</param>
    ''' <returns> Retourne vrai si tout se passe bien.</returns>
    Public Function Ajoute_Filtre_Code_Libelle(ByVal p_intCode As Integer, ByVal p_strLabel As String, ByVal p_strNomChampCodeFiltrage As String, ByVal p_strNomChampLibFiltrage As String, ByVal p_strLibelleChampCode As String, ByVal p_strLibelleChampLibelle As String, Optional ByVal p_strFiltreCodeDefaut As String = "", Optional ByVal p_strFiltreLibelleDefaut As String = "", Optional ByVal p_strFiltreOptionnel As String = "") As Boolean
        Dim Filtre_s As sFiltrePicker

        Filtre_s = New sFiltrePicker

        Filtre_s.iCode = p_intCode
        Filtre_s.Libelle = p_strLabel

        Filtre_s.NomChampCodeFiltrage = p_strNomChampCodeFiltrage
        Filtre_s.NomChampLibFiltrage = p_strNomChampLibFiltrage
        Filtre_s.LibChampCodeFiltrage = p_strLibelleChampCode
        Filtre_s.LibChampLibelleFiltrage = p_strLibelleChampLibelle
        Filtre_s.ValeurCodeDefaut = p_strFiltreCodeDefaut
        Filtre_s.ValeurLibelleDefaut = p_strFiltreLibelleDefaut
        Filtre_s.FiltreOptionnel = p_strFiltreOptionnel


        ' Adding a code that already exists replaces the earlier filter.
        If _tabFiltre.ContainsKey(p_intCode) Then _tabFiltre.Remove(p_intCode)

        _tabFiltre.Add(p_intCode, Filtre_s)

        Return True
    End Function
    ''' <summary>
    ''' Supprimme un filtre de code/libellé si l'ID de celui ci passer en parametre est valide.
    ''' </summary>
    ''' <param name="p_intCode"> Code du filtre</param>
    Public Sub SupprimmeFiltre(ByVal p_intCode As Integer)
        ' -1 removes every filter.
        If p_intCode = -1 Then
            _tabFiltre.Clear()
        ElseIf _tabFiltre.ContainsKey(p_intCode) Then
            _tabFiltre.Remove(p_intCode)
        End If
    End Sub


#End Region

#Region " Methodes Privées "
    Private Sub f_Action_Valider_Code()
        Dim strFiltre As String
        Dim drwListeFiltree() As DataRow
        Dim tmpCol As Color
        If txt_Code.Text.Trim.Length > 0 AndAlso _dsSource IsNot Nothing Then
            strFiltre = String.Empty

            If _strFiltrePermanent.Trim.Length > 0 Then
                strFiltre = _strFiltrePermanent & " AND "
            End If

            ' Worked example: a permanent filter "Actif = 1", code column CODE and typed text
            ' L'EST give "Actif = 1 AND CODE= 'L''EST'". PrepareString doubles the quote so that
            ' the DataTable.Select expression stays valid.
            strFiltre = strFiltre & _strColonneCode & "= " & PrepareString(txt_Code.Text.Trim)

            ' Table must name a table in Source. The filter syntax is that of DataTable.Select, so
            ' Filtre_Permanent must be a valid expression for that table.
            drwListeFiltree = _dsSource.Tables(_strTableSource).Select(strFiltre)

            If drwListeFiltree.Length = 0 Then
                _blnSelectionValide = False
                ' This goes through the BoxBackColor property, so the stored normal back colour
                ' itself is overwritten. A later valid code sets it to white, not back to the
                ' value set at design time.
                Me.BoxBackColor = Color.Salmon
                _LibBoxText = String.Empty
                txt_Libelle.Text = String.Empty
                _LbtnEnabled = False
            Else
                Try
                    ' The colour column holds an ARGB integer. A missing column, a DBNull or a
                    ' value that cannot be converted falls back to black, with no error.
                    tmpCol = Color.FromArgb(Convert.ToInt32(drwListeFiltree(0)(_strNomColonneCouleur)))
                Catch ex As Exception
                    tmpCol = Color.Black
                End Try
                _clrCouleur = tmpCol

                If _strColonneLibelle.Trim.Length > 0 Then
                    ' The label is read only when Colonne_Libelle is set. Otherwise the previous
                    ' label text stays on screen.
                    _LibBoxText = CStr(drwListeFiltree(0)(_strColonneLibelle))
                    txt_Libelle.Text = _LibBoxText
                End If
                Me.BoxBackColor = Color.White
                _blnSelectionValide = True
                _LbtnEnabled = True
            End If
        Else
            ' When the box is empty or no dataset is set, the code counts as valid. In read-only
            ' mode the colour and the label are left as they are.
            If Not _ReadOnly Then
                Me.BoxBackColor = Color.White
                _blnSelectionValide = True
                _LibBoxText = String.Empty
                txt_Libelle.Text = String.Empty
            End If
            _LbtnEnabled = False

        End If
        ' Changement_Code is raised only when the code differs from the last one compared and the
        ' code was found in the table (or the box is empty). A code that is not found does not
        ' raise it, and neither does the same code entered twice.
        If _strAncienCode <> txt_Code.Text AndAlso _blnSelectionValide Then
            RaiseEvent Changement_Code(Me, EventArgs.Empty)
        End If
        _strAncienCode = txt_Code.Text
        Me.Invalidate()
        ' Refresh paints at once, so the swatch colour and the enabled state of the left button
        ' match the new code before the caller goes on.
        Me.Refresh()

    End Sub
    Private Sub f_Action_Affiche_Picker()
        Dim e As eventCodeLibelleFiltrage = New eventCodeLibelleFiltrage
        Dim rect As Rectangle
        Dim objItem_Code As sOptionPicker
        Dim objItem_Filtre As sFiltrePicker
        Dim objCancelEvent As eventCancelCodeLibelle
        Dim blnCancel As Boolean

        ' This is raised before the picker is checked, so a handler can still assign Picker at
        ' this point. If Picker is still Nothing afterwards, the click does nothing.
        RaiseEvent NouveauCodeLibellePicker(Me, EventArgs.Empty)
        If _frmPicker Is Nothing Then Exit Sub 'We need the form.

        ' A handler can put an extra filter in e.Filtre. It is appended to the permanent filter
        ' with AND for this display only.
        RaiseEvent Demande_Filtrage(Me, e)

        _frmPicker.FiltreGrille = _strFiltrePermanent

        If e.Filtre.Trim.Length > 0 Then
            _frmPicker.FiltreGrille &= " AND " & e.Filtre
        End If

        _frmPicker.ds_ListeCodes = _dsSource
        _frmPicker.Nom_DataTable = _strTableSource
        _frmPicker.Nom_Colonne_Code = _strColonneCode
        _frmPicker.Nom_Colonne_Libelle = _strColonneLibelle
        _frmPicker.Code_Initial = txt_Code.Text
        _frmPicker.Options_Visible = False

        ' Options and filters are passed again each time the popup opens. They come from
        ' SortedList values, so the picker receives them in ascending code order.
        If _tabOptions.Count > 0 Then
            _frmPicker.Options_Visible = True

            For Each objItem_Code In _tabOptions.Values
                _frmPicker.Ajoute_Option(objItem_Code.Code, objItem_Code.Label, objItem_Code.Etat, objItem_Code.Filtre, objItem_Code.RelationFiltreLier, objItem_Code.ColonneLier, objItem_Code.FiltreLier)
            Next
        End If
        If _tabFiltre.Count > 0 Then
            _frmPicker.Options_Visible = True
            For Each objItem_Filtre In _tabFiltre.Values
                _frmPicker.Ajoute_Filtre_Code_Libelle(objItem_Filtre.iCode, objItem_Filtre.Libelle, objItem_Filtre.NomChampCodeFiltrage, objItem_Filtre.NomChampLibFiltrage, objItem_Filtre.LibChampCodeFiltrage, objItem_Filtre.LibChampLibelleFiltrage, objItem_Filtre.ValeurCodeDefaut, objItem_Filtre.ValeurLibelleDefaut, objItem_Filtre.FiltreOptionnel)
            Next
        End If
        _frmPicker.Titre = _strTitrePicker
        _frmPicker.Formulaire_Configurer()

        'positionner la fenètre en dessous du controle
        rect = Me.RectangleToScreen(_RbtnBounds)
        ' The popup's right edge is aligned with the right edge of the right button only when the
        ' picker's direct base type is Form, because only then is its Width known. In every case
        ' the top of the popup is placed at the bottom of the button.
        If _frmPicker.GetType.BaseType Is GetType(Form) Then
            rect.X = rect.Right - CType(_frmPicker, Form).Width
        End If
        rect.Y = rect.Bottom

        _frmPicker.Location = rect.Location

        _frmPicker.Codes_Filtrer_Liste()
        If _frmPicker.ShowDialog(Me.ParentForm) = DialogResult.OK Then
            ' Only the first chosen code and label are used, even if the picker returns more than
            ' one.
            If _frmPicker.Code_Choisi.Length > 0 Then
                blnCancel = False
                objCancelEvent = New eventCancelCodeLibelle(_frmPicker.Code_Choisi(0), _frmPicker.Libelle_Choisi(0), blnCancel)

                ' A handler can set blnCancel to keep the current code. In that case the chosen
                ' code and label are dropped, nothing is validated and Changement_Code is not
                ' raised.
                RaiseEvent Avant_Changement_Code(Me, objCancelEvent)
                If objCancelEvent.blnCancel Then
                    Exit Sub
                End If
                txt_Code.Text = _frmPicker.Code_Choisi(0)
                _LibBoxText = _frmPicker.Libelle_Choisi(0)
                f_Action_Valider_Code()
                f_Afficher_Valeur()
            End If
        End If

    End Sub
    Private Sub Set_Focus(ByVal p_blnFocus As Boolean)
        If _blnSelectionnable Then
            If p_blnFocus Then
                Me.BackColor = _clrCouleurSelection
                _LabelUnderline = False
            Else
                ' The normal background returns only once neither the code box nor the label box
                ' has the focus.
                If Not (_blnFocusCode Or _blnFocusLibelle) Then
                    Me.BackColor = _clrBackColor
                    _LabelUnderline = True
                End If
            End If
        End If
    End Sub
    Private Sub f_Selection_Change(ByVal p_blnSelect As Boolean)
        Dim vap As VsCodeLibellePicker

        ' Setting rdo_Selection.Checked below raises CheckedChanged, which calls this method
        ' again. This flag stops that nested call. Without it, selecting one control and clearing
        ' its siblings would loop back into itself.
        If _blnSelectionEnCours Then Exit Sub
        ' With no parent there are no siblings to clear, so the call leaves even the selection
        ' flag unchanged.
        If Me.Parent Is Nothing Then Exit Sub
        _blnSelectionEnCours = True

        _blnSelectionner = p_blnSelect

        Set_Focus(p_blnSelect)

        If _blnSelectionner Then
            ' This keeps the selection exclusive among siblings. Every other VsCodeLibellePicker
            ' in the same parent is deselected. The test uses the exact type, so a control derived
            ' from this class is not deselected. Siblings are told apart by Name.
            For Each cont As Control In Me.Parent.Controls
                If cont.GetType Is GetType(VsCodeLibellePicker) AndAlso cont.Name <> Me.Name Then
                    vap = CType(cont, VsCodeLibellePicker)
                    vap.Selectionner = False
                End If
            Next
            If _blnSelectionnable Then
                RaiseEvent Selection(Me, New System.EventArgs)

                rdo_Selection.Checked = True

            End If
        Else
            rdo_Selection.Checked = False
        End If
        _blnSelectionEnCours = False
        Me.Invalidate()
    End Sub
#End Region

#Region " Methodes Shared "
    ''' <summary>
    ''' Préparer une chaine en ajoutant des quotes at en traitant les caractères
    ''' spéciaux.
    ''' </summary>
    ''' <param name="p_String">Chaine non formatée</param>
    ''' <returns>Chaine formatée souhaitée</returns>
    Public Shared Function PrepareString(ByVal p_String As String) As String
        ' Single quotes are doubled for DataTable expressions: L'EST becomes 'L''EST'.
        Return "'" & p_String.Replace("'", "''") & "'"
    End Function
#End Region

#Region " Gestion des classes de passage de valeurs "

    ''' <summary>
    ''' Classe de passage de la valeur de la box bouton gauche
    ''' </summary>
    Public Class eventCodeLibelle
        Inherits EventArgs
        Private _strCode As String
        Private _strLibelle As String

        Public ReadOnly Property Code() As String
            Get
                Return _strCode
            End Get
        End Property

        Public ReadOnly Property Libelle() As String
            Get
                Return _strLibelle
            End Get
        End Property

        ''' <summary>
        ''' With no label given, Libelle is an empty string rather than Nothing.
        ''' </summary>
        Public Sub New(ByVal p_strCode As String)

            MyBase.New()
            _strCode = p_strCode
            _strLibelle = String.Empty

        End Sub

        Public Sub New(ByVal p_strCode As String, ByVal p_strLibelle As String)

            MyBase.New()
            _strCode = p_strCode
            _strLibelle = p_strLibelle

        End Sub
    End Class

    Public Class eventCancelCodeLibelle
        Inherits System.EventArgs
        Private _strCode As String
        Private _strLibelle As String
        Public blnCancel As Boolean

        Public ReadOnly Property Code() As String
            Get
                Return _strCode
            End Get
        End Property

        Public ReadOnly Property Libelle() As String
            Get
                Return _strLibelle
            End Get
        End Property

        Public Sub New(ByVal p_strCode As String, ByVal p_strLibelle As String, ByRef p_blnCancel As Boolean)

            MyBase.New()
            _strCode = p_strCode
            _strLibelle = p_strLibelle
            ' The ByRef argument is copied into the public field at construction. Handlers of
            ' Avant_Changement_Code cancel by setting e.blnCancel, and the caller reads the field
            ' back. The caller's own variable is never updated.
            blnCancel = p_blnCancel

        End Sub

    End Class

    Public Class eventCodeLibelleFiltrage
        Inherits System.EventArgs
        Private _strFiltre As String

        Public Sub New()

            MyBase.New()
            _strFiltre = String.Empty

        End Sub

        Public Property Filtre() As String

            Get
                Return _strFiltre
            End Get
            Set(ByVal Value As String)
                _strFiltre = Value
            End Set
        End Property
    End Class

    Public Delegate Sub Avant_Changement_CodeEventHandler(ByRef sender As Object, ByRef e As eventCancelCodeLibelle)
    Public Delegate Sub Changement_CodeEventHandler(ByRef sender As Object, ByRef e As EventArgs)
    Public Delegate Sub Affiche_CodeEventHandler(ByRef sender As Object, ByVal e As eventCodeLibelle)
    Public Delegate Sub Demande_FiltrageEventHandler(ByRef sender As Object, ByRef e As eventCodeLibelleFiltrage)

    Private Structure sFiltrePicker
        Public iCode As Integer
        Public Libelle As String
        Public NomChampCodeFiltrage As String
        Public NomChampLibFiltrage As String
        Public LibChampCodeFiltrage As String
        Public LibChampLibelleFiltrage As String
        Public ValeurCodeDefaut As String
        Public ValeurLibelleDefaut As String
        Public FiltreOptionnel As String
    End Structure

    Private Structure sOptionPicker
        Public Code As Integer
        Public Label As String
        Public Etat As Boolean
        Public Filtre As String
        Public RelationFiltreLier As String
        Public ColonneLier As String
        Public FiltreLier As String
    End Structure
#End Region

#Region " Gestion des events passants par le pc ; )"

    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler
    Public Event RightButton2Click()
    Public Event KeyPress As KeyPressEventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event KeyUp As KeyEventHandler
    Public Event Validating As CancelEventHandler
    Public Event Validated As EventHandler
    Public Event TextChanged As EventHandler
    Public Event Affiche_Code As Affiche_CodeEventHandler
    Public Event Demande_Filtrage As Demande_FiltrageEventHandler
    Public Event Changement_Code As Changement_CodeEventHandler
    Public Event Avant_Changement_Code As Avant_Changement_CodeEventHandler
    Public Event Selection(ByRef sender As Object, ByVal e As EventArgs)
    Public Event NouveauCodeLibellePicker(ByRef sender As Object, ByVal e As EventArgs)

#End Region

#Region " Evènement de l'UserControl "
    ''' <summary>
    ''' Le Handler est appelé lorsqu'une image de l'ImageList est supprimée ou lorsque la
    ''' référence est remplacée par une nouvelle ImageList.
    ''' </summary>
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Forcer le prochain OnPaint à redessiner les images
        _ImageLoaded = False
        Invalidate() ' Forcer le repaint
    End Sub
    ''' <summary>
    ''' Appelé lorsque le control doit etre redessiné
    ''' </summary>
    ''' <param name="pe">Objet PaintEventArgs qui contient l'objet graphique 
    ''' où affiche le bouton</param>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        ' Calculer les coefficients à l'affichage et non au chargement de
        ' des propriétés car: l'événement resize survient après la fin du constructeur et
        ' initialise la fenètre à sa taille minimale et non la taille définie 
        ' lors du développement.
        f_Init_ScaleFactor()

        ' Recharger le type des données, Recharger les chaines des images par defaut;
        If Not _ImageLoaded Then f_LoadIcons()

        ' Images and format are loaded lazily here, so property setters only need to clear their
        ' flags and invalidate.
        If Not _FormatLoaded Then f_Init_BoxFormat()


        ' A single-line control is locked to the text box height. A multiline control stretches
        ' the box to its own height.
        If txt_Code.Multiline Then
            ' Agrandir le controle pour affichage du texte multiligne
            txt_Code.Height = Me.Height
        Else
            ' Verrouiller le controle en hauteur fixe
            Me.Height = txt_Code.Height
        End If

        ' Calcul des positions des controles et boites de saisies
        f_Position_RightButtons()
        ' f_Position_TextBox reads the widths of _RbtnBounds and _Rbtn2Bounds, so whatever sets
        ' them must run first. f_Draw_Label then reads the positions set here.
        f_Position_TextBox()
        f_Position_LeftButton()

        ' Affichage du labels
        f_Draw_Label(pe.Graphics)
        ' Affichage des boutons
        f_Draw_Buttons(pe.Graphics)
    End Sub
    ''' <summary>
    ''' Any resize only schedules a repaint, and the layout is redone in OnPaint.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le bouton de la souris est enfoncé.
    ''' permet de savoir si un des boutons à été pressé.
    ''' </summary>
    ''' <param name="e">Evenement de la souris</param>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        If Me.DesignMode Then Exit Sub

        ' ActiveControl is Nothing when the focus is outside this control. A press that only
        ' brings the focus here does not count as a button click.
        If Me.ActiveControl Is Nothing Then
            'Le focus n'est pas dans le Windows.
            Exit Sub
        End If

        ' The left button responds even in read-only mode. The two right buttons do not. The
        ' second right button responds only while the colour swatch is shown.
        If _LbtnBounds.Contains(e.X, e.Y) AndAlso _LbtnVisible AndAlso _LbtnEnabled Then
            ' Boutron gauche pressé
            _LbtnClic = True

            ' Redessiner le bouton:
            Invalidate(_LbtnBounds)

        ElseIf _RbtnBounds.Contains(e.X, e.Y) AndAlso _RbtnVisible AndAlso _RbtnEnabled AndAlso Not _ReadOnly Then
            ' Boutron droite pressé
            _RbtnClic = True

            ' Redessiner le bouton:
            Invalidate(_RbtnBounds)
        ElseIf _Rbtn2Bounds.Contains(e.X, e.Y) AndAlso _blnAfficheCouleur AndAlso Not _ReadOnly Then
            ' Boutron droite pressé
            _Rbtn2Clic = True

            ' Redessiner le bouton:
            Invalidate(_Rbtn2Bounds)
        End If
    End Sub
    ''' <summary>
    ''' Appelée lorsque le bouton de la souris est relaché.
    ''' Valide si un bouton à été clické.
    ''' </summary>
    ''' <param name="e">Evenement de la souris</param>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' Il n'y a pas de mouseDown en mode design
        If Me.DesignMode Then Exit Sub

        If Me.ActiveControl Is Nothing Then
            'Le focus n'est pas dans le Windows.
            Exit Sub
        End If
        ' The code is checked again on every mouse release that reaches this point, whether or not
        ' a button was hit, so the label and colour follow what was typed.
        f_Action_Valider_Code()
        ' _LabelBounds comes from the last f_Draw_Label call. A click inside the label only
        ' selects the control when AutoCheck is on.
        If _LabelBounds.Contains(e.Location) And _blnAutoCheck Then
            rdo_Selection.Checked = True
            Set_Focus(True)
        End If
        If _LbtnClic Then
            ' Bouton gauche pressé
            _LbtnClic = False

            ' Redessiner le bouton 
            Invalidate(_LbtnBounds)

            ' In read-only mode the box cannot hold new input, so the click is passed on without
            ' validation. In edit mode the typed text must first validate and be stored.
            If _ReadOnly Then
                RaiseEvent LeftButtonClick(Me, New System.EventArgs())
                RaiseEvent Affiche_Code(Me, New eventCodeLibelle(GetCode, GetLibelle))
            ElseIf f_Valider_Saisie(txt_Code.Text) Then
                f_ModifierBoxText(txt_Code.Text)
                RaiseEvent LeftButtonClick(Me, New System.EventArgs())
                RaiseEvent Affiche_Code(Me, New eventCodeLibelle(GetCode, GetLibelle))
            Else
                ' Saisie incorrecte:
                txt_Code.Focus()
            End If

        ElseIf _RbtnClic Then
            ' Bouton droit relâché
            _RbtnClic = False

            ' Redessiner le bouton:
            Invalidate(_RbtnBounds)

            If _ReadOnly Then
                f_Action_Affiche_Picker()
            ElseIf f_Valider_Saisie(txt_Code.Text) Then
                f_ModifierBoxText(txt_Code.Text)
                f_Action_Affiche_Picker()
            Else
                ' Saisie incorrecte:
                txt_Code.Focus()
            End If
        ElseIf _Rbtn2Clic Then
            ' Bouton droit relâché
            _Rbtn2Clic = False

            ' Redessiner le bouton:
            Invalidate(_Rbtn2Bounds)

            If _ReadOnly Then
                ' Box en Readonly:
                '   Déclencher l'événement du bouton si le bouton est clické.
                RaiseEvent RightButton2Click()

            ElseIf f_Valider_Saisie(txt_Code.Text) Then
                ' Saisie correcte:
                '     Enregistrer la saisie et déclencher l'événement du 
                '     bouton si le bouton est clické.
                f_ModifierBoxText(txt_Code.Text)

                RaiseEvent RightButton2Click()

            Else
                ' Saisie incorrecte:
                txt_Code.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit l'event MouseMove
    ''' </summary>
    ''' <param name="e">Evenement de la souris</param>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only the left and right buttons show the hand cursor. The second right area keeps the
        ' default cursor.
        MyBase.OnMouseMove(e)

        ' Changement de l'aspect du curseur:
        If _LbtnVisible AndAlso _LbtnEnabled AndAlso
         _LbtnBounds.Contains(e.X, e.Y) Then
            ' Bouton gauche
            Me.Cursor = Cursors.Hand
        ElseIf _RbtnVisible AndAlso _RbtnEnabled AndAlso
           _RbtnBounds.Contains(e.X, e.Y) Then
            ' Bouton droit
            Me.Cursor = Cursors.Hand
        Else
            ' Autre partie du control:
            Me.Cursor = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event KeyDown. 
    ''' </summary>
    Private Sub txt_Code_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Code.KeyDown
        ' Déclencher l'event du control
        RaiseEvent KeyDown(Me, e)

        ' Si l'utilisateur juge l'event déjà traîté, ne pas donner suite
        If e.Handled Then Exit Sub

        _KeyDecimalPress = False

        ' In read-only mode every key except Enter, the Ctrl modifier, Ctrl+A and Ctrl+C is
        ' swallowed, so the text cannot change from the keyboard.
        If _ReadOnly Then
            ' Box en Readonly:
            '    Gérer uniquement quelques touches (entrée, copier et copier tout)
            Select Case e.KeyValue
                Case Keys.Enter 'touche Entrée
                    ' Passer sur le control suivant:
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                    e.Handled = True
                Case Keys.Control
                    ' Modificateur Ctrl seul: rien à faire
                Case Keys.A 'Touches Ctrl+A (Sélec. Tout)
                    If e.Control Then txt_Code.SelectAll()
                    e.Handled = True
                Case Keys.C 'Touches Ctrl+C (Copier)
                    If e.Control Then txt_Code.Copy()
                    e.Handled = True
                Case Else
                    e.Handled = True
            End Select

        Else
            ' Box en lecture / écriture

            Select Case e.KeyValue
                ' Escape redisplays the last stored value, which drops whatever was typed since.
                Case Keys.Escape
                    ' Touche Echap
                    ' Annuler toutes les modifications
                    f_Afficher_Valeur()
                    txt_Code.SelectionLength = 0
                    e.Handled = True

                Case Keys.Enter
                    ' Touche entrée
                    If Not txt_Code.Multiline Then
                        ' En ligne simple, passer sur le control suivant:
                        If f_Valider_Saisie(txt_Code.Text) Then
                            Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                        Else
                            ' Saisie incorrecte:
                            txt_Code.Focus()
                        End If
                        e.Handled = True
                    End If

                ' This flag is reset at the start of each KeyDown. It tells KeyPress that the next
                ' character comes from the numeric keypad point.
                Case Keys.Decimal
                    ' Touche . du pavé numérique
                    _KeyDecimalPress = True

                Case Keys.A
                    If e.Control Then ' Touches Ctrl+A (Sélec. Tout)
                        txt_Code.SelectAll()
                        e.Handled = True
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event KeyPress. 
    ''' </summary>
    Protected Overridable Sub txt_Code_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Code.KeyPress
        ' The KeyPress event is raised only for characters that pass the filter, and never in
        ' read-only mode.
        If _ReadOnly Then
            ' Ne pas modifier la box en Readonly
            e.Handled = True
            Exit Sub
        End If


        ' Sign and separator characters are accepted anywhere in the text. Their position is
        ' checked only when the value is validated.
        Select Case _BoxDataType
            Case eTextBoxDataType.String, eTextBoxDataType.MinTimeSpan
                ' Type: Chaine de caractères ou 'Temps en minutes'
                ' Accepter toutes les touches

            Case eTextBoxDataType.Integer
                ' Type: Nombre entier
                If Char.IsDigit(e.KeyChar) Then
                    ' Accepter les chiffres
                    ' ne rien faire est suffisant

                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                    ' Accepter le signe négatif
                    ' ne rien faire est suffisant

                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                    ' Accepter le séparateur de milliers
                    ' ne rien faire est suffisant

                ElseIf Char.IsControl(e.KeyChar) Then
                    ' Accepter les contrôles classiques: 
                    '   retour arrière,suppr, flèches droite et gauche  etc...
                    ' ne rien faire est suffisant

                Else
                    ' Bloquer tous les autres caractères
                    e.Handled = True
                    Exit Sub
                End If

            ' Worked example: when the culture's decimal separator is a comma, the keypad point is
            ' turned into a comma. A separator typed directly is accepted as it is.
            Case eTextBoxDataType.Decimal
                ' Type: Nombre réel:

                If Char.IsDigit(e.KeyChar) Then
                    ' Accepter les chiffres

                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                    ' Accepter le signe moins

                ElseIf e.KeyChar = _NumberInfo.NumberDecimalSeparator Then
                    ' Accepter le séparateur décimal

                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                    ' Accepter le séparateur de milliers

                ElseIf Char.IsControl(e.KeyChar) Then
                    ' Accepter les contrôles classiques: 
                    '   retour arrière,suppr, flèches droite et gauche  etc...

                    ' Ne pas bloquer la touche: suite au traitement normal
                ElseIf _KeyDecimalPress Then
                    ' La touche pressée est le point du pavé numérique:
                    ' translate:
                    e.KeyChar = _NumberInfo.NumberDecimalSeparator
                Else
                    ' Pour toutes les autres touches:
                    ' saisie incorrecte, ne rien accepter:
                    e.Handled = True
                    Exit Sub
                End If
        End Select

        ' Déclencher l'Event de la caisse de dialogue
        RaiseEvent KeyPress(Me, e)
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event KeyUp. 
    ''' </summary>
    Private Sub txt_Code_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Code.KeyUp
        ' Traiter les evnts KeyUp du control
        Select Case e.KeyValue
            ' Up and Down are kept from the KeyUp event, so containers listening to it do not
            ' react to arrow navigation.
            Case Keys.Up, Keys.Down
                ' Bloquer les touches Haut et Bas:
                e.Handled = True
            Case Else
                ' Déclencher l'Event du control
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event Validating.
    ''' </summary>
    Private Sub txt_Code_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt_Code.Validating
        ' Initialisation de _DataEntryValidated
        _DataEntryValidated = False

        ' Vérifier la valeur entrée

        If _ReadOnly Then
            ' Box en Readonly
            '   Ne pas vérifier les saisies

        ElseIf f_Valider_Saisie(txt_Code.Text) Then
            ' Checking the format is not enough. The code must also exist in the source table.
            ' When it does not, Cancel keeps the focus in the box, and the control's Validating
            ' event is not raised.
            f_Action_Valider_Code()
            If _blnSelectionValide Then
                ' Saisie correcte: Déclencher l'événement
                RaiseEvent Validating(Me, e)

            Else
                ' Valide, mais code invalide dans le dataset, recycler
                e.Cancel = True
            End If

        Else
            ' A value in the wrong format also keeps the focus here. f_Valider_Saisie has already
            ' selected the text and shown the message.
            e.Cancel = True     ' event saisie invalide:'on recycle l'event
        End If
    End Sub
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event Validated.
    ''' </summary>
    Private Sub txt_Code_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.Validated
        ' Traiter les event Validated du control

        ' Confirmer la saisie en positionnant _DataEntryValidated à True
        _DataEntryValidated = True

        ' Enregistrer la valeur saisie:
        f_ModifierBoxText(txt_Code.Text)

        ' Réaffecter la valeur correctement pour prendre en compte
        ' d'éventuelles modification effectuées dans txt_Code_Validating
        f_Afficher_Valeur()

        ' Déclencher l'Event du control parent
        RaiseEvent Validated(Me, e)
    End Sub
    ' Event gérés par le CurrencyManager lors du databound

    ''' <summary>
    ''' Traiter l'événement Format du Binding dans le cas d'un texte
    ''' Event géré par le CurrencyManager lors du databound
    ''' </summary>
    Private Sub OnBindingFormat_String(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' DBNull becomes an empty string, so the String box shows nothing rather than failing to
        ' convert.
        If IsDBNull(cevent.Value) Then
            ' gestion des chaînes devant prendre la valeur Vbnullstring lorsqu'il y a une valeur de DbNull
            cevent.Value = ""
        End If
    End Sub
    ''' <summary>
    ''' Traiter l'événement Parse du Binding dans le cas d'un texte
    ''' Event géré par le CurrencyManager lors du databound
    ''' </summary>
    Private Sub OnBindingParse_String(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Rien à faire, format ISO déjà utilisée dans box et DataSet
    End Sub


    ''' <summary>
    ''' Traiter l'événement Format du Binding dans le cas d'un entier
    ''' </summary>
    Private Sub OnBindingFormat_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Decimal and Double values go through Int, which rounds down: 3.7 gives 3 and -3.7 gives
        ' -4. Other types go through Val, so "12abc" gives 12.
        Dim dPreValue As Long = 0

        ' DBNull shows as "0". Whether that zero is then shown follows ZeroValue.
        If IsDBNull(cevent.Value) Then
            ' Zéro pour une valeur de type long
            dPreValue = 0

        ElseIf TypeOf cevent.Value Is Integer Then
            ' Convertir les types Integer or Long en long
            dPreValue = CLng(cevent.Value)

        ElseIf TypeOf cevent.Value Is Short Then
            ' Convertir les types Integer or Long en long
            dPreValue = CLng(cevent.Value)

        ElseIf TypeOf cevent.Value Is Long Then
            ' Convertir les types Integer or Long en long
            dPreValue = CLng(cevent.Value)

        ElseIf TypeOf cevent.Value Is Decimal Then
            ' conversion des types Decimal or Double en long (sans arrondi)
            dPreValue = CLng(Int(cevent.Value))

        ElseIf TypeOf cevent.Value Is Double Then
            ' conversion des types Decimal or Double en long (sans arrondi)
            dPreValue = CLng(Int(cevent.Value))

        Else
            ' Autres valeurs
            dPreValue = CLng(Val(cevent.Value))
        End If

        ' Applique la conversion
        cevent.Value = f_Format_Integer_ISO(dPreValue)
    End Sub
    ' Event déclenchés par BindingContext lors du databound
    ''' <summary>
    ''' Traiter l'événement Parse du Binding dans le cas d'un entier
    ''' </summary>
    Private Sub OnBindingParse_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Ajuste le type de données si nécessaire
        If cevent.Value = "" Then
            ' Zero (= chaîne vide) getsetté comme un entier
            cevent.Value = 0

        ElseIf cevent.DesiredType IsNot GetType(String) Then
            ' Assure que la valeur est bien formatée même lorsque 
            ' la propriété format n'est pas correctement affectée

            ' Val gère nombre décimaux et entiers
            cevent.Value = Val(cevent.Value)
        End If

    End Sub
    ''' <summary>
    ''' Traiter l'événement Format du Binding dans le cas d'un décimal
    ''' </summary>
    Private Sub OnBindingFormat_Decimal(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        Dim dPreValue As Double

        ' Every numeric type is converted to Double and written back in ISO form with a point.
        ' Anything else goes through Val, which never throws.
        If IsDBNull(cevent.Value) Then
            ' Zero pour une valeur de type double
            dPreValue = 0.0#

        ElseIf TypeOf cevent.Value Is Decimal Then
            ' Accepter les types Decimal, Double, Integer, Short et Long
            ' Convertir en Double
            dPreValue = CDbl(cevent.Value)

        ElseIf TypeOf cevent.Value Is Double Then
            ' Accepter les types Decimal, Double, Integer, Short et Long
            ' Convertir en Double
            dPreValue = CDbl(cevent.Value)

        ElseIf TypeOf cevent.Value Is Integer Then
            ' Accepter les types Decimal, Double, Integer, Short et Long
            ' Convertir en Double
            dPreValue = CDbl(cevent.Value)

        ElseIf TypeOf cevent.Value Is Short Then
            ' Accepter les types Decimal, Double, Integer, Short et Long
            ' Convertir en Double
            dPreValue = CDbl(cevent.Value)

        ElseIf TypeOf cevent.Value Is Long Then
            ' Accepter les types Decimal, Double, Integer, Short et Long
            ' Convertir en Double
            dPreValue = CDbl(cevent.Value)

        Else
            ' Autres types, s'assurer qu'il n'y ait pas d'erreur de conversion
            dPreValue = Val(cevent.Value)
        End If

        ' Applique la conversion
        cevent.Value = f_Format_Decimal_ISO(dPreValue)
    End Sub
    ''' <summary>
    ''' Traiter l'événement Parse du Binding dans le cas d'un réel
    ''' </summary>
    Private Sub OnBindingParse_Decimal(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Ajuste le type de le valeur si nécessaire
        If cevent.Value = "" Then
            ' Zero (= chaîne vide) getsetté comme un décimal
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            ' Assure que la valeur est bien formatée même lorsque 
            ' la propriété format n'est pas correctement affectée
            cevent.Value = Val(cevent.Value) ' Val gère nombre décimaux et entiers
        End If
    End Sub

    ''' <summary>
    ''' Traiter l'event de survol de souris de la boite
    ''' </summary>
    ''' <param name="sender">Box</param>
    Private Sub txt_Code_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.MouseHover
        ' Gérer l'affichage du tooltip
        If _ToolTip IsNot Nothing Then

            ' Initialiser le tooltip
            If txt_Code.Text.Length = 0 Then
                ' Afficher unité de gauche et unité de droite:
                _ToolTip.SetToolTip(txt_Code, _LeftUnit & " " & _RightUnit)
            Else
                ' Afficher le contenu de la box:
                _ToolTip.SetToolTip(txt_Code, txt_Code.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Traiter la réception du focus par la boite de code
    ''' </summary>
    Private Sub txt_Code_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.GotFocus

        ' The focus flags let Set_Focus keep the selection colour while either box still has the
        ' focus.
        _blnFocusCode = True
        If _blnAutoCheck Then
            _blnSelectionner = True
            rdo_Selection.Checked = True
        End If
        ' String boxes put the caret at the end with no selection, which overrides SelectOnFocus
        ' once the focus has arrived.
        If _BoxDataType = eTextBoxDataType.String Then
            ' Type chaine: place le curseur en fin de texte sans sélection
            txt_Code.SelectionStart = txt_Code.Text.Length
            txt_Code.SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' Traiter l'event Enter de la boite de code
    ''' </summary>
    Protected Overridable Sub txt_Code_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.Enter

        ' SelectOnFocus only selects when there is text, as SelectAll does nothing on an empty
        ' box.
        If _SelectOnFocus Then
            ' Propriété SelectOnFocus: sélectionne le texte du controle
            SelectAll()
        End If
        _blnFocusCode = True
        If _blnAutoCheck Then
            _blnSelectionner = True
            rdo_Selection.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Traiter le clic sur la boite de code
    ''' </summary>
    Protected Overridable Sub txt_Code_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.Click
        ' With SelectOnFocus on, a click selects the text and the control's Click is not raised.
        If _SelectOnFocus Then
            ' Propriété SelectOnFocus: sélectionne le texte du controle
            SelectAll()
        Else
            ' Déclencher l'event Click du control
            Me.OnClick(e)
        End If
        _blnFocusCode = True
        If _blnAutoCheck Then
            _blnSelectionner = True
            rdo_Selection.Checked = True
        End If
    End Sub
    ' Event déclenchés par TextBox lors de la saisie de l'utilisateur
    ''' <summary>
    ''' Est appelé lorsque le control reçoit un event TextChanged.
    ''' Les box de type saisie de texte sont renseignées au moment de la frappe.
    ''' </summary>
    Private Sub txt_Code_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.TextChanged
        ' Only String boxes store the text on every key, and only they raise TextChanged. Numeric
        ' boxes store their value when validated or when a button is clicked.
        If _BoxDataType = eTextBoxDataType.String Then
            ' Enregistrer la saisie sur chaque caractère
            f_ModifierBoxText_String(txt_Code.Text)
            ' Déclencher l'event TextChanged
            RaiseEvent TextChanged(Me, e)
        End If
    End Sub
    ''' <summary>
    ''' Changement de l'état de sélection
    ''' </summary>
    Private Sub rdo_Selection_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdo_Selection.CheckedChanged
        ' Unchecking the radio in code also deselects the control, and checking it deselects the
        ' siblings through f_Selection_Change.
        f_Selection_Change(rdo_Selection.Checked)
    End Sub

    Private Sub txt_Code_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Code.Leave
        _blnFocusCode = False
    End Sub

    Private Sub txt_Libelle_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Libelle.GotFocus
        _blnFocusLibelle = True
        If _blnAutoCheck Then
            _blnSelectionner = True
            rdo_Selection.Checked = True
        End If
    End Sub

    Private Sub txt_Libelle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Libelle.Click
        _blnFocusLibelle = True
        If _blnAutoCheck Then
            _blnSelectionner = True
            rdo_Selection.Checked = True
        End If
    End Sub

    Private Sub txt_Libelle_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Libelle.Leave
        _blnFocusLibelle = False
    End Sub

    ''' <summary>
    ''' This second KeyDown handler also receives txt_Code keys and does not look at e.Handled. F7
    ''' and F8 therefore still work in read-only mode, where txt_Code_KeyDown marks every key as
    ''' handled.
    ''' </summary>
    Private Sub VsCodeLibellePicker_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Libelle.KeyDown, txt_Code.KeyDown
        Select Case e.KeyCode
            Case Keys.F7
                f_Action_RbtnClic()
                e.Handled = True
            Case Keys.F8
                f_Action_LbtnClic()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' F8 raises Affiche_Code only when the left button is visible and enabled. A code not found in
    ''' the table disables it.
    ''' </summary>
    Protected Sub f_Action_LbtnClic()
        If _LbtnVisible Then
            If Not _LbtnEnabled Then Exit Sub

            RaiseEvent Affiche_Code(Me, New eventCodeLibelle(GetCode, GetLibelle))
        End If
    End Sub
    ''' <summary>
    ''' F7 opens the picker under the same visible and enabled conditions as a click on the right
    ''' button, but it skips the validation done on a click.
    ''' </summary>
    Protected Sub f_Action_RbtnClic()
        If _RbtnVisible Then
            If Not _RbtnEnabled Then Exit Sub

            f_Action_Affiche_Picker()
        End If
    End Sub

    Private Sub rdo_Selection_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdo_Selection.MouseDown
        If _blnSelectionnable AndAlso Not _ReadOnly Then
            _blnClickRdoDown = True
        End If
    End Sub
    Private Sub rdo_Selection_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdo_Selection.MouseUp
        ' rdo_Selection has AutoCheck = False, so a click never toggles it by itself. It is
        ' checked only here, and only after a MouseDown recorded on it. A click can only select
        ' it. It is cleared only when a sibling becomes selected or Selectionner is set to False.
        If _blnClickRdoDown Then
            _blnClickRdoDown = False
            rdo_Selection.Checked = True
        End If
    End Sub
#End Region

End Class
