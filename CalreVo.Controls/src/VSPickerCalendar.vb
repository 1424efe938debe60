' Shows a modal date picker: ShowDialog builds a MonthCalendar from the range and colour fields,
' puts it in a tool-window form placed near Location, and copies the picked day into CurrentDate
' when the dialog closes with OK. The fields are read only inside ShowDialog, so properties must
' be set before it is called. Picking a day, clicking a shortcut button or pressing Escape sets
' the form's DialogResult, which ends the modal loop. With ButtonsVisible, the Shown handler adds
' eight shortcut buttons whose dates skip weekends and two fixed holidays.
Imports System.ComponentModel

Public Class VSPickerCalendar
    Implements IDisposable

    Private _frmCalendar As Form
    Private _oCalendar As MonthCalendar
    ''' <summary>
    ''' Target date of each of the eight shortcut buttons, filled when the buttons are built and
    ''' looked up through the clicked button's Tag.
    ''' </summary>
    Private _BtnDate(7) As Date
    Private _CurrentDate As Date
    Private _MinDate As Date
    Private _MaxDate As Date
    Private _BackColor As Color
    Private _ForeColor As Color
    Private _TitleBackColor As Color
    Private _TitleForeColor As Color
    Private _TrailingForeColor As Color
    Private _ButtonsVisible As Boolean
    Private _ShowWeekNumbers As Boolean
    Private _Location As Point
    Private _Size As Size
    Private _ParentForm As Form


#Region " Propriétés "

    Public Property CurrentDate() As Date
        Get
            Return _CurrentDate
        End Get
        Set(ByVal Value As Date)
            _CurrentDate = Value
        End Set
    End Property

    Public Property MinDate() As Date
        Get
            Return _MinDate
        End Get
        Set(ByVal Value As Date)
            _MinDate = Value
        End Set
    End Property

    Public Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
        Set(ByVal Value As Date)
            _MaxDate = Value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As Color)
            _BackColor = Value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal Value As Color)
            _ForeColor = Value
        End Set
    End Property

    Public Property TitleBackColor() As Color
        Get
            Return _TitleBackColor
        End Get
        Set(ByVal Value As Color)
            _TitleBackColor = Value
        End Set
    End Property

    Public Property TitleForeColor() As Color
        Get
            Return _TitleForeColor
        End Get
        Set(ByVal Value As Color)
            _TitleForeColor = Value
        End Set
    End Property

    Public Property TrailingForeColor() As Color
        Get
            Return _TrailingForeColor
        End Get
        Set(ByVal Value As Color)
            _TrailingForeColor = Value
        End Set
    End Property

    Public Property ButtonsVisible() As Boolean
        Get
            Return _ButtonsVisible
        End Get
        Set(ByVal Value As Boolean)
            _ButtonsVisible = Value
        End Set
    End Property

    Public Property ShowWeekNumbers() As Boolean
        Get
            Return _ShowWeekNumbers
        End Get
        Set(ByVal Value As Boolean)
            _ShowWeekNumbers = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return _Location
        End Get
        Set(ByVal Value As Point)
            _Location = Value
        End Set
    End Property

    Public ReadOnly Property Size() As Size
        Get
            Return _Size
        End Get
    End Property

    Public Property ParentForm() As Form
        Get
            Return _ParentForm
        End Get
        Set(ByVal Value As Form)
            _ParentForm = Value
        End Set
    End Property

#End Region

    Public Sub Dispose() Implements System.IDisposable.Dispose
    End Sub

    Public Function ShowDialog() As DialogResult
        _oCalendar = New MonthCalendar

        With _oCalendar
            ' Hides the today link when today lies outside the range the calendar accepts.
            If _MinDate > Today OrElse _MaxDate < Today Then
                .ShowToday = False
            Else
                .ShowToday = True
            End If

            .Name = "MonthCalendar"
            .MaxSelectionCount = 1
            .ShowTodayCircle = True
            .ShowWeekNumbers = _ShowWeekNumbers
            .MinDate = _MinDate
            .MaxDate = _MaxDate
            .BackColor = _BackColor
            .ForeColor = _ForeColor
            .TitleBackColor = _TitleBackColor
            .TitleForeColor = _TitleForeColor
            .TrailingForeColor = _TrailingForeColor
            .BackColor = System.Drawing.SystemColors.Info
            .FirstDayOfWeek = Day.Monday
            .CalendarDimensions = New Size(2, 1)

            ' MonthCalendar rejects a selection outside MinDate–MaxDate, so CurrentDate is clamped
            ' first; e.g. MinDate on the 10th and CurrentDate on the 3rd opens on the 10th and
            ' leaves CurrentDate changed even if the user cancels.
            If _CurrentDate < _MinDate Then
                _CurrentDate = _MinDate
            ElseIf _CurrentDate > _MaxDate Then
                _CurrentDate = _MaxDate
            End If

            .SelectionStart = _CurrentDate
            .SelectionEnd = .SelectionStart
            AddHandler .DateSelected, AddressOf Calendar_DateSelected
            AddHandler .DateChanged, AddressOf Calendar_DateChanged
        End With

        _frmCalendar = New Form

        With _frmCalendar
            .Controls.Add(_oCalendar)
            .ShowInTaskbar = False
            .StartPosition = FormStartPosition.Manual

            .FormBorderStyle = FormBorderStyle.FixedToolWindow
            .KeyPreview = True
            .BackColor = _BackColor
            .Anchor = (AnchorStyles.Top Or AnchorStyles.Left)
            .Dock = DockStyle.Left
            .AutoSize = True
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            ' This placement uses the size before AutoSize has run; Calendar_Shown places the form
            ' again once its real size is known.
            .Location = f_Calculer_PopUp_Location(.Size, _Location)

            AddHandler .KeyDown, AddressOf Calendar_OnKeyDown
            AddHandler .Shown, AddressOf Calendar_Shown

            ShowDialog = .ShowDialog(_ParentForm)

            ' Only an OK close, from a picked day or a shortcut button, updates CurrentDate; the
            ' Abort from Escape leaves it unchanged.
            If ShowDialog = DialogResult.OK Then _CurrentDate = _oCalendar.SelectionStart

            .Dispose()
        End With
    End Function

    ''' <summary>
    ''' Stacks eight 120×19 buttons from the top at x = p_Left, with 3 extra pixels after the fourth
    ''' to split the day buttons from the week and month ones; Tag keeps each button's index into
    ''' _BtnDate.
    ''' </summary>
    Private Sub f_Construire_boutons_calendrier(ByVal p_Left As Integer)
        Dim Demain As Date
        Dim Buttons(7) As Button
        Dim MyTop As Integer

        MyTop = 0
        For i As Integer = 0 To 7
            Buttons(i) = New Button

            With Buttons(i)
                .Tag = i
                .BackColor = _TitleBackColor
                .TextAlign = ContentAlignment.MiddleCenter
                .Left = p_Left
                .Top = MyTop
                .Width = 120
                .Height = 19

                MyTop = MyTop + 19
                If i = 3 Then MyTop = MyTop + 3
            End With

            AddHandler Buttons(i).Click, AddressOf Calendar_ButtonClic
        Next

        Demain = Today.AddDays(1)

        'Calcul des dates
        _BtnDate(0) = f_Report_Date(Demain)
        ' Buttons 0–3 each start the day after the previous target and are shifted off weekends,
        ' giving four consecutive working days; e.g. on a Thursday: Friday, then Saturday pushed
        ' to Monday, then Tuesday and Wednesday.
        _BtnDate(1) = f_Report_Date(_BtnDate(0).AddDays(1))
        _BtnDate(2) = f_Report_Date(_BtnDate(1).AddDays(1))
        _BtnDate(3) = f_Report_Date(_BtnDate(2).AddDays(1))
        ' Buttons 4–7 are offsets from today of 7, 14 and 21 days and one month, shifted the same
        ' way.
        _BtnDate(4) = Me.f_Report_Date(Today.AddDays(7))
        _BtnDate(5) = Me.f_Report_Date(Today.AddDays(14))
        _BtnDate(6) = Me.f_Report_Date(Today.AddDays(21))
        _BtnDate(7) = Me.f_Report_Date(Today.AddMonths(1))

        'Affectation des libellés
        If _BtnDate(0) = Demain Then
            ' Button 0 reads demain only when tomorrow needed no shift; on a Friday, tomorrow is
            ' pushed to Monday and its date is shown instead.
            Buttons(0).Text = "demain"
        Else
            Buttons(0).Text = _BtnDate(0).ToString("dddd d MMM")
        End If

        For i As Integer = 1 To 3
            Buttons(i).Text = _BtnDate(i).ToString("dddd d MMM")
        Next

        Buttons(4).Text = "dans 1 semaine"
        Buttons(5).Text = "dans 2 semaines"
        Buttons(6).Text = "dans 3 semaines"
        Buttons(7).Text = "dans 1 mois"

        _frmCalendar.Controls.AddRange(Buttons)
    End Sub

    ''' <summary>
    ''' Moves a date forward off a day off: Saturday +2 and Sunday +1 both land on Monday, 25
    ''' December and 1 January move one day, and any other date is returned unchanged.
    ''' </summary>
    Private Function f_Report_Date(ByVal p_Date As Date) As Date
        If p_Date.DayOfWeek = DayOfWeek.Saturday Then
            Return p_Date.AddDays(2)
        ElseIf p_Date.DayOfWeek = DayOfWeek.Sunday Then
            Return p_Date.AddDays(1)
        ElseIf p_Date.Day = 25 And p_Date.Month = 12 Then
            Return p_Date.AddDays(1)
        ElseIf p_Date.Day = 1 And p_Date.Month = 1 Then
            Return p_Date.AddDays(1)
        End If

        Return p_Date
    End Function

    ''' <summary>
    ''' Pulls a box of FormSize anchored at p_Location left or up so it stays inside the working
    ''' area of that point's screen; e.g. right edge 1920, X 1800 and width 300 give X 1620. Left
    ''' and top edges are not adjusted.
    ''' </summary>
    Public Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal p_Location As Point) As Point
        Dim ScreenArea As Rectangle = Screen.FromPoint(p_Location).WorkingArea
        Dim retValue As New Point

        If p_Location.X + FormSize.Width > ScreenArea.Right Then
            retValue.X = ScreenArea.Right - FormSize.Width
        Else
            retValue.X = p_Location.X
        End If

        If p_Location.Y + FormSize.Height > ScreenArea.Bottom Then
            retValue.Y = ScreenArea.Bottom - FormSize.Height
        Else
            retValue.Y = p_Location.Y
        End If

        Return retValue
    End Function

#Region " Gestion des événements du Screen Calendar "

    Private Sub Calendar_Shown(ByVal sender As Object, ByVal e As EventArgs)
        ' Buttons go beside the calendar after a 5-pixel gap; AutoSize then widens the form to
        ' hold them, hence the second placement.
        If _ButtonsVisible Then Me.f_Construire_boutons_calendrier(_oCalendar.Size.Width + 5)
        _frmCalendar.Location = f_Calculer_PopUp_Location(_frmCalendar.Size, _Location)
    End Sub

    Private Sub Calendar_OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then _frmCalendar.DialogResult = DialogResult.Abort
    End Sub

    Private Sub Calendar_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs)
        ' Fires when the user picks a day; OK closes the dialog and ShowDialog then reads
        ' SelectionStart.
        _frmCalendar.DialogResult = DialogResult.OK
    End Sub

    Private Sub Calendar_DateChanged(ByVal sender As Object, ByVal e As DateRangeEventArgs)
        ' Collapses any selection change to its first day, keeping a single date, unless that day
        ' lies past MaxDate.
        If e.Start <= CType(sender, MonthCalendar).MaxDate Then CType(sender, MonthCalendar).SelectionEnd = e.Start
    End Sub

    Private Sub Calendar_ButtonClic(ByVal sender As Object, ByVal e As EventArgs)
        ' Setting SelectionStart before OK makes ShowDialog return the button's date, looked up by
        ' its Tag index.
        _oCalendar.SelectionStart = _BtnDate(Val(CType(sender, Button).Tag))
        _frmCalendar.DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
