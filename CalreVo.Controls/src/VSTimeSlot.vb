' Holds a time-of-day range as two TimeSpans; both constructors keep each end below 24 hours,
' capping larger values at 23:59.
Imports System.ComponentModel.Design
Imports System.Drawing.Design

Public Class VSTimeSlot

    Private _FromTime As TimeSpan
    Private _ToTime As TimeSpan

    Public Property FromTime As TimeSpan
        Get
            Return _FromTime
        End Get
        Set(ByVal value As TimeSpan)
            ' Stored as given with no cap, unlike the constructor path.
            _FromTime = value
        End Set
    End Property

    Public Property ToTime As TimeSpan
        Get
            Return _ToTime
        End Get
        Set(ByVal value As TimeSpan)
            _ToTime = value
        End Set
    End Property

    ''' <summary>
    ''' The default slot: the whole day, from 00:00 to the 23:59 cap.
    ''' </summary>
    Public Sub New()
        _FromTime = TimeSpan.Zero
        _ToTime = f_GetMaxTime()
    End Sub

    Public Sub New(ByVal p_FromTime As TimeSpan,
                   ByVal p_ToTime As TimeSpan)

        ' Only the upper bound is checked, so negative spans pass. Example: 25 hours gives
        ' TotalHours 25, which is not below 24, so 23:59 is stored; 23:30 is kept as is.
        If p_FromTime.TotalHours < 24 Then
            _FromTime = p_FromTime
        Else
            _FromTime = f_GetMaxTime()
        End If

        If p_ToTime.TotalHours < 24 Then
            _ToTime = p_ToTime
        Else
            _ToTime = f_GetMaxTime()
        End If

    End Sub

    ''' <summary>
    ''' Built fresh on each call as 23:59:00, which is one minute short of a full day.
    ''' </summary>
    Private Function f_GetMaxTime() As TimeSpan
        f_GetMaxTime = New TimeSpan(23, 59, 0)
    End Function


End Class
