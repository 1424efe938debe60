' Draws the label-and-value controls of a form onto a printed page and checks whether text box
' entries were accepted. Imprimer_Controles_DataBox stores the page's PrintPageEventArgs in
' _ePrint, then f_Imprimer_Collection_Controles_DataBox walks the control tree. It sends each
' visible VS control to its drawing method and recurses into other containers with an origin
' shifted by the container's position. The drawing methods all draw on _ePrint.Graphics, so they
' rely on that entry point having run first on the same instance. Valider_Saisie_VSTextBox walks
' the same tree separately and shares no state with printing.
Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' Gestion des contrôles VSCtl
''' </summary>
Public Class VSCtlManager
    '------------------------------------------------------------------------------------------------------------------------
    ' Atributs privés
    '------------------------------------------------------------------------------------------------------------------------
    Private _ePrint As System.Drawing.Printing.PrintPageEventArgs

    '------------------------------------------------------------------------------------------------------------------------
    ' Constructeur
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' Impression d'une la collection de contrôles fils
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub f_Imprimer_Collection_Controles_DataBox(ByVal p_Controls As System.Windows.Forms.Control.ControlCollection, ByVal p_Origine As System.Drawing.Point)
        Dim cCtlTmp As System.Windows.Forms.Control
        Dim pOrigineTmp As System.Drawing.Point

        ' Hidden controls are skipped together with everything inside them, because the recursion
        ' sits inside the visibility test.
        For Each cCtlTmp In p_Controls
            If cCtlTmp.Visible = True Then ' si le controle est invisible on ne l'imprime pas
                ' The type tests come before the HasChildren test, so a VS control is printed only
                ' as itself and its own children are not visited; a control of any other type with
                ' no children prints nothing.
                If TypeOf cCtlTmp Is Calrevo.Controls.VSTextBox Then
                    Imprimer_Controle_VSTextBox(cCtlTmp, p_Origine)

                ElseIf TypeOf cCtlTmp Is Calrevo.Controls.VSDateTimeBox Then
                    Imprimer_Controle_VSDataDateTimeBox(cCtlTmp, p_Origine)

                ElseIf TypeOf cCtlTmp Is Calrevo.Controls.VSComboBox Then
                    Imprimer_Controle_VSDataComboBox(cCtlTmp, p_Origine)

                ElseIf TypeOf cCtlTmp Is Calrevo.Controls.VSCheckBox Then
                    Imprimer_Controle_VSDataCheckBox(cCtlTmp, p_Origine)

                ElseIf cCtlTmp.HasChildren Then 'Si le control a des fils ==> Appel récursif
                    ' Child positions are relative to their parent, so the parent's Left and Top
                    ' are added to the incoming origin: a panel at (10, 20) under origin (50, 100)
                    ' passes (60, 120) to its children.
                    pOrigineTmp = New System.Drawing.Point(p_Origine.X + cCtlTmp.Left, p_Origine.Y + cCtlTmp.Top)
                    f_Imprimer_Collection_Controles_DataBox(cCtlTmp.Controls, pOrigineTmp)
                End If

            End If
        Next
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' Impression d'un contrôle de type VSTextBox (label + valeur)
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub Imprimer_Controle_VSTextBox(ByVal p_TextBox As Calrevo.Controls.VSTextBox, _
                                           ByVal p_Origine As System.Drawing.Point)

        ' A brush in the control's fore colour and one StringFormat are created per call; the
        ' StringFormat is then adjusted for the label, the colon and the value in turn.
        Dim _Rect As Rectangle = New Rectangle
        Dim _Color As SolidBrush = New SolidBrush(p_TextBox.ForeColor)
        Dim _Stringformat As StringFormat = New StringFormat

        ' The control's width splits into a label part on the left and a value box of BoxWidth on
        ' the right: Width 200 and BoxWidth 120 give an 80-pixel label, with the value starting 80
        ' pixels from the control's left edge. When BoxWidth reaches Width this is zero or
        ' negative, and the label, underline and colon are not drawn.
        Dim _Lar_LabelBox As Integer = p_TextBox.Width - p_TextBox.BoxWidth ' largeur partie label

        ' ==============================
        ' Impression du libellé 
        ' ==============================
        _Rect.X = p_Origine.X + p_TextBox.Left
        _Rect.Y = p_Origine.Y + p_TextBox.Top
        _Rect.Width = _Lar_LabelBox
        _Rect.Height = p_TextBox.Height
        ' The label stays on one line, ends with an ellipsis when too long and is not clipped to
        ' its rectangle. A multiline box aligns the label to the top so it matches the first line
        ' of text; otherwise the label is centred vertically.
        With _Stringformat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_TextBox.LabelAlignment
            If p_TextBox.Multiline Then
                .LineAlignment = StringAlignment.Near
            Else
                .LineAlignment = StringAlignment.Center
            End If
        End With
        If _Lar_LabelBox > 0 And p_TextBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_TextBox.LabelText, p_TextBox.Font, _Color, _Rect, _Stringformat)
        End If

        ' ================================
        ' Impression du soulignement 
        ' ================================
        If p_TextBox.LabelUnderLine Then
            Dim _Pt1, _Pt2 As System.Drawing.Point
            ' The underline spans the label width, 2 pixels above the control's bottom edge, in
            ' the text colour; the pen is disposed whether or not it was used.
            _Pt1 = New System.Drawing.Point(_Rect.X, _Rect.Y + p_TextBox.Height - 2)
            _Pt2 = New System.Drawing.Point(_Pt1.X + _Lar_LabelBox, _Pt1.Y)
            Dim pen As Pen = New Pen(_Color)
            If _Lar_LabelBox > 0 Then
                _ePrint.Graphics.DrawLine(pen, _Pt1, _Pt2)
            End If
            pen.Dispose()
        End If

        ' ================================
        ' Impression du signe : 
        ' ================================
        If p_TextBox.LabelText.Length > 0 Then
            ' The colon goes in a 4-pixel-wide rectangle starting 6 pixels left of the label/value
            ' boundary, so it sits just before the value: with Left 10, origin X 0 and an 80-pixel
            ' label it starts at X 84. NoClip lets the glyph extend past that narrow width, and
            ' alignment is reset to Near because the label may have used another alignment.
            _Rect.X = p_Origine.X + p_TextBox.Left + _Lar_LabelBox - 6
            _Rect.Width = 4
            _Stringformat.Alignment = StringAlignment.Near
            If _Lar_LabelBox > 0 And p_TextBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_TextBox.Font, _Color, _Rect, _Stringformat)
            End If
        End If

        ' ================================
        ' Impression du contenu
        ' ================================
        _Rect.X = p_Origine.X + p_TextBox.Left + _Lar_LabelBox
        ' The value rectangle extends 20 pixels past the box width, giving the text that much
        ' extra room before trimming applies.
        _Rect.Width = p_TextBox.BoxWidth + 20
        _Stringformat.Alignment = p_TextBox.TextAlign
        ' For multiline boxes, replacing the flags drops NoWrap so text wraps, LineLimit keeps
        ' only lines that fit wholly within the control's height, and no ellipsis is added;
        ' single-line boxes keep the label's no-wrap and ellipsis settings.
        If p_TextBox.Multiline Then
            _Stringformat.Trimming = StringTrimming.None
            _Stringformat.FormatFlags = StringFormatFlags.LineLimit Or StringFormatFlags.NoClip
        End If
        _ePrint.Graphics.DrawString(p_TextBox.Text, p_TextBox.Font, _Color, _Rect, _Stringformat)

        _Color.Dispose()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' Impression d'un contrôle de type VSDataDateTimeBox (label + valeur)
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub Imprimer_Controle_VSDataDateTimeBox(ByVal p_DateTimeBox As Calrevo.Controls.VSDateTimeBox, _
                                                  ByVal p_Origine As System.Drawing.Point)

        Dim _Rect As Rectangle = New Rectangle
        Dim _Color As SolidBrush = New SolidBrush(p_DateTimeBox.ForeColor)
        Dim _Stringformat As StringFormat = New StringFormat

        Dim _Lar_LabelBox As Integer = p_DateTimeBox.Width - p_DateTimeBox.BoxWidth ' largeur partie label

        ' ==============================
        ' Impression du libellé 
        ' ==============================
        _Rect.X = p_Origine.X + p_DateTimeBox.Left
        _Rect.Y = p_Origine.Y + p_DateTimeBox.Top
        _Rect.Width = _Lar_LabelBox
        _Rect.Height = p_DateTimeBox.Height
        ' Same label/value split as the text box, except that the label is always centred
        ' vertically.
        With _Stringformat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_DateTimeBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        If _Lar_LabelBox > 0 And p_DateTimeBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_DateTimeBox.LabelText, p_DateTimeBox.Font, _Color, _Rect, _Stringformat)
        End If

        ' ================================
        ' Impression du soulignement 
        ' ================================
        If p_DateTimeBox.LabelUnderLine Then
            Dim _Pt1, _Pt2 As System.Drawing.Point
            _Pt1 = New System.Drawing.Point(_Rect.X, _Rect.Y + p_DateTimeBox.Height - 2)
            _Pt2 = New System.Drawing.Point(_Pt1.X + _Lar_LabelBox, _Pt1.Y)
            Dim pen As Pen = New Pen(_Color)
            If _Lar_LabelBox > 0 Then
                _ePrint.Graphics.DrawLine(pen, _Pt1, _Pt2)
            End If
            pen.Dispose()
        End If

        ' ================================
        ' Impression du signe : 
        ' ================================
        If p_DateTimeBox.LabelText.Length > 0 Then
            _Rect.X = p_Origine.X + p_DateTimeBox.Left + _Lar_LabelBox - 6
            _Rect.Width = 4
            _Stringformat.Alignment = StringAlignment.Near
            If _Lar_LabelBox > 0 And p_DateTimeBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_DateTimeBox.Font, _Color, _Rect, _Stringformat)
            End If
        End If

        ' Si pas de date, on arrête ici l'impression
        If p_DateTimeBox.IsNullDate Then
            ' A null date still prints the label, underline and colon but no value; the brush is
            ' released here because the disposal at the end is not reached.
            _Color.Dispose()
            Exit Sub
        End If

        ' ================================
        ' Impression du contenu
        ' ================================
        _Rect.X = p_Origine.X + p_DateTimeBox.Left + _Lar_LabelBox
        ' Unlike the text box, the value rectangle is exactly BoxWidth wide.
        _Rect.Width = p_DateTimeBox.BoxWidth
        _Stringformat.Alignment = p_DateTimeBox.TextAlign
        ' The text is built in parts: an optional abbreviated day name and a space, then the date,
        ' the time, or both, depending on BoxDataType. Any type other than Date or Time falls to
        ' Case Else and prints both. The short date and time patterns follow the current culture.
        Dim _dsqTemp As String = ""
        If p_DateTimeBox.DayNameVisible Then
            _dsqTemp &= p_DateTimeBox.BoxDate.ToString("ddd") & " "
        End If
        Select Case p_DateTimeBox.BoxDataType
            Case eDateTimeBoxDataType.Date
                _dsqTemp &= p_DateTimeBox.BoxDate.ToShortDateString
            Case eDateTimeBoxDataType.Time
                _dsqTemp &= p_DateTimeBox.BoxDate.ToShortTimeString
            Case Else
                _dsqTemp &= p_DateTimeBox.BoxDate.ToShortDateString & " " & p_DateTimeBox.BoxDate.ToShortTimeString
        End Select

        _ePrint.Graphics.DrawString(_dsqTemp, p_DateTimeBox.Font, _Color, _Rect, _Stringformat)

        _Color.Dispose()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' Impression d'un contrôle de type VSDataComboBox (label + valeur)
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub Imprimer_Controle_VSDataComboBox(ByVal p_ComboBox As Calrevo.Controls.VSComboBox, _
                                                ByVal p_Origine As System.Drawing.Point)

        Dim _Rect As Rectangle = New Rectangle
        Dim _Color As SolidBrush = New SolidBrush(p_ComboBox.ForeColor)
        Dim _Stringformat As StringFormat = New StringFormat

        Dim _Lar_LabelBox As Integer = p_ComboBox.Width - p_ComboBox.BoxWidth ' largeur partie label

        ' ==============================
        ' Impression du libellé 
        ' ==============================
        _Rect.X = p_Origine.X + p_ComboBox.Left
        _Rect.Y = p_Origine.Y + p_ComboBox.Top
        _Rect.Width = _Lar_LabelBox
        _Rect.Height = p_ComboBox.Height
        With _Stringformat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_ComboBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        If _Lar_LabelBox > 0 And p_ComboBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_ComboBox.LabelText, p_ComboBox.Font, _Color, _Rect, _Stringformat)
        End If

        ' ================================
        ' Impression du soulignement 
        ' ================================
        If p_ComboBox.LabelUnderLine Then
            Dim _Pt1, _Pt2 As System.Drawing.Point
            _Pt1 = New System.Drawing.Point(_Rect.X, _Rect.Y + p_ComboBox.Height - 2)
            _Pt2 = New System.Drawing.Point(_Pt1.X + _Lar_LabelBox, _Pt1.Y)
            Dim pen As Pen = New Pen(_Color)
            If _Lar_LabelBox > 0 Then
                _ePrint.Graphics.DrawLine(pen, _Pt1, _Pt2)
            End If
            pen.Dispose()
        End If


        ' ================================
        ' Impression du signe : 
        ' ================================
        If p_ComboBox.LabelText.Length > 0 Then
            _Rect.X = p_Origine.X + p_ComboBox.Left + _Lar_LabelBox - 6
            _Rect.Width = 4
            _Stringformat.Alignment = StringAlignment.Near
            If _Lar_LabelBox > 0 And p_ComboBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_ComboBox.Font, _Color, _Rect, _Stringformat)
            End If
        End If

        ' ================================
        ' Impression du contenu
        ' ================================
        _Rect.X = p_Origine.X + p_ComboBox.Left + _Lar_LabelBox
        _Rect.Width = p_ComboBox.BoxWidth
        ' The value is always left-aligned; no alignment setting of the combo box is consulted for
        ' it.
        _Stringformat.Alignment = StringAlignment.Near
        _ePrint.Graphics.DrawString(CStr(p_ComboBox.SelectedDisplayMember), p_ComboBox.Font, _Color, _Rect, _Stringformat)

        _Color.Dispose()

    End Sub


    '------------------------------------------------------------------------------------------------------------------------
    ' Impression d'un contrôle de type VSDataCheckBox (label + valeur)
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub Imprimer_Controle_VSDataCheckBox(ByVal p_CheckBox As Calrevo.Controls.VSCheckBox, _
                                                ByVal p_Origine As System.Drawing.Point)
        Dim _RectPt As Rectangle = New Rectangle

        ' ==============================
        ' Impression de la boite à cocher
        ' ==============================
        _RectPt.X = p_Origine.X + p_CheckBox.Left
        ' A 20-pixel-wide box of the control's full height is drawn 1 pixel below its top. The
        ' checked state draws a ticked box; otherwise ButtonState.Inactive draws a greyed, empty
        ' box.
        _RectPt.Y = p_Origine.Y + p_CheckBox.Top + 1
        _RectPt.Width = 20
        _RectPt.Height = p_CheckBox.Height

        If p_CheckBox.Checked Then
            ControlPaint.DrawCheckBox(_ePrint.Graphics, _RectPt, System.Windows.Forms.ButtonState.Checked)
        Else
            ControlPaint.DrawCheckBox(_ePrint.Graphics, _RectPt, ButtonState.Inactive)
        End If

        ' ==============================
        ' Impression du libellé 
        ' ==============================
        Dim _Rect As Rectangle = New Rectangle
        Dim _Color As SolidBrush = New SolidBrush(p_CheckBox.ForeColor)
        Dim _Stringformat As StringFormat = New StringFormat

        ' The label starts 22 pixels from the control's left edge, 2 pixels after the box, and
        ' takes the remaining width. Unlike the other controls, it is drawn without any check for
        ' empty text.
        _Rect.X = p_Origine.X + p_CheckBox.Left + 22
        _Rect.Y = p_Origine.Y + p_CheckBox.Top
        _Rect.Width = p_CheckBox.Width - 22
        _Rect.Height = p_CheckBox.Height
        With _Stringformat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_CheckBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        _ePrint.Graphics.DrawString(p_CheckBox.LabelText, p_CheckBox.Font, _Color, _Rect, _Stringformat)

        ' ================================
        ' Impression du soulignement 
        ' ================================
        If p_CheckBox.LabelUnderLine Then
            Dim _Pt1, _Pt2 As System.Drawing.Point
            ' This underline runs 1 pixel below the control's bottom edge and spans the whole
            ' label rectangle, with no width check.
            _Pt1 = New System.Drawing.Point(_Rect.X, _Rect.Y + p_CheckBox.Height + 1)
            _Pt2 = New System.Drawing.Point(_Pt1.X + _Rect.Width, _Pt1.Y)
            Dim pen As Pen = New Pen(_Color)
            _ePrint.Graphics.DrawLine(pen, _Pt1, _Pt2)
            pen.Dispose()
        End If

        _Color.Dispose()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' Test si la saisie des données est valide
    '------------------------------------------------------------------------------------------------------------------------
    Public Function Valider_Saisie_VSTextBox(ByVal p_Controls As System.Windows.Forms.Control.ControlCollection) As Boolean
        Dim _cCtlTmp As System.Windows.Forms.Control
        Dim _ok As Boolean = True

        ' Depth-first search that stops at the first VSTextBox whose DataEntryValidated is False,
        ' found directly or in a nested container; the recursive result propagates, so a single
        ' failure anywhere makes the whole call return False. Visibility is not checked, so hidden
        ' text boxes count too. Other VS controls are ignored, and an empty collection yields
        ' True.
        For Each _cCtlTmp In p_Controls
            If TypeOf _cCtlTmp Is Calrevo.Controls.VSTextBox Then
                If CType(_cCtlTmp, Calrevo.Controls.VSTextBox).DataEntryValidated = False Then
                    _ok = False
                    Exit For
                End If

            ElseIf _cCtlTmp.HasChildren Then 'Si le contrôle enfant a des fils ==> Appel récursif de la fonction
                If Not Valider_Saisie_VSTextBox(_cCtlTmp.Controls) Then
                    _ok = False
                    Exit For
                End If
            End If
        Next
        Return _ok
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    ' Impression des contrôles de saisie VSCtl
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub Imprimer_Controles_DataBox(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                                          ByVal p_Controls As System.Windows.Forms.Control.ControlCollection, _
                                          ByVal p_Origine As System.Drawing.Point)
        ' Storing the event arguments gives every drawing method its Graphics; each call replaces
        ' them, so the drawing methods always use the page passed most recently.
        _ePrint = e
        f_Imprimer_Collection_Controles_DataBox(p_Controls, p_Origine)
    End Sub

End Class
