' Progress reporter built on the DevExpress wait form. Initwork shows the form, sets the step
' range and starts a background thread. The caller then calls DoWork once per unit of work, and
' FinalWork ends the thread loop and closes the form. DoWork updates the caption and description
' only when the rounded percentage changes. The thread rewrites the description about once a
' second, so elapsed and remaining time keep moving between steps. Both read the same step,
' percent and start-time fields.
Imports Microsoft.VisualBasic
Imports System
Imports System.Threading
Imports DevExpress.XtraSplashScreen

Public Class WaitFormClass

    Private _WaitForm_Minimum As Long = -1
    Private _WaitForm_Maximum As Long = -1
    Private _WaitForm_Step As Long = -1

    Private _Current_Step As Long = -1
    Private _Current_Percent As Double = 0
    Private _Last_Percent As Double = 0

    Private _Act_Displayed_Time As DateTime
    Private _Prev_Displayed_Time As DateTime

    Private _StartTime As DateTime

    Private _Caption As String

    Private _DoThread As Boolean = False

    Private _ThreadHandler As Thread

    Property Caption As Object
        Set(value As Object)
            _Caption = value
        End Set
        Get
            Return _Caption
        End Get
    End Property

    Sub Initwork(_Minimum As Long, _Step As Long, _Maximum As Long)
        _WaitForm_Minimum = _Minimum
        _WaitForm_Maximum = _Maximum
        _WaitForm_Step = _Step
        _Current_Step = 0
        _Current_Percent = 0
        _Last_Percent = 0

        _Act_Displayed_Time = Now
        _Prev_Displayed_Time = Nothing

        _StartTime = Now()
        SplashScreenManager.ShowForm(Nothing, GetType(WaitForm), True, False, False)
        System.Windows.Forms.Application.DoEvents()

        _DoThread = True
        _ThreadHandler = New Thread(AddressOf ThreadTask)
        ' As a background thread, it does not keep the process alive if FinalWork is never called.
        _ThreadHandler.IsBackground = True
        _ThreadHandler.Start()
    End Sub

    Sub DoWork()
        Dim _reminder_time As Long = 0
        Dim _offset_time As Long = 0
        _Current_Step += _WaitForm_Step

        ' The percentage is measured against the maximum alone: step 10 of maximum 40 gives 25.
        _Current_Percent = Math.Round((_Current_Step / _WaitForm_Maximum) * 100, 0, MidpointRounding.AwayFromZero)

        If _Last_Percent <> _Current_Percent Then
            Try

                If Me.Caption = "" Then
                    SplashScreenManager.Default.SetWaitFormCaption(String.Format("Kérem várjon, dolgozom ... {0}", _
                                                                               Format(_StartTime, "hh:mm:ss")))

                Else
                    SplashScreenManager.Default.SetWaitFormCaption(Me.Caption)
                End If

                _offset_time = DateDiff(DateInterval.Second, _StartTime, Now(), , )
                ' Remaining seconds equal the average seconds per step times the steps left, plus
                ' one. For example, 30 seconds after 10 of 40 steps gives 3 × 30 + 1 = 91, shown
                ' as 0:1:31.
                _reminder_time = (_offset_time / _Current_Step) * (_WaitForm_Maximum - _Current_Step) + 1

                Dim reminder = TimeSpan.FromSeconds(_reminder_time)


                SplashScreenManager.Default.SetWaitFormDescription(String.Format("{0}% ,{1}/{2}, eltelt idő: {3}, becsült hátralévő : {4}:{5}:{6}", _Current_Percent, _Current_Step, _WaitForm_Maximum, FormatEllapsedTime(), reminder.Hours.ToString, reminder.Minutes.ToString, reminder.Seconds.ToString))
            Catch ex As Exception

            End Try

            _Last_Percent = _Current_Percent

        End If

        ' DoEvents processes pending window messages on the calling thread, so the form can
        ' repaint while the caller keeps working.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Sub FinalWork()
        ' Clearing the flag ends the thread loop after its current one-second sleep; the thread is
        ' not joined.
        _DoThread = False
        _ThreadHandler = Nothing
        SplashScreenManager.CloseForm(False)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Function FormatEllapsedTime() As String
        ' Uses whole seconds since the start, formatted without zero padding, so 65 seconds gives
        ' "0:1:5".
        Dim _temp As TimeSpan = TimeSpan.FromSeconds(DateDiff(DateInterval.Second, _StartTime, Now()).ToString())

        Return String.Format("{0}:{1}:{2}", _temp.Hours.ToString, _temp.Minutes.ToString, _temp.Seconds.ToString)
    End Function

    Private Sub ThreadTask()
        Dim _reminder_time As Long = 0
        Dim _offset_time As Long = 0

        Do While _DoThread = True

            _Act_Displayed_Time = Now()

            Try
                ' _Prev_Displayed_Time starts as the default DateTime, so the first pass always
                ' refreshes. After that, updates are at least one second apart.
                If _Act_Displayed_Time <> _Prev_Displayed_Time Then

                    If DateDiff(DateInterval.Second, _Prev_Displayed_Time, _Act_Displayed_Time) >= 1 Then

                        _offset_time = DateDiff(DateInterval.Second, _StartTime, Now(), , )
                        _reminder_time = (_offset_time / _Current_Step) * (_WaitForm_Maximum - _Current_Step) + 1

                        Dim reminder = TimeSpan.FromSeconds(_reminder_time)


                        SplashScreenManager.Default.SetWaitFormDescription(String.Format("{0}% ,{1}/{2}, eltelt idő: {3}, becsült hátralévő : {4}:{5}:{6}", _Current_Percent, _Current_Step, _WaitForm_Maximum, FormatEllapsedTime(), reminder.Hours.ToString, reminder.Minutes.ToString, reminder.Seconds.ToString))


                        _Prev_Displayed_Time = Now()

                    End If
                End If
            Catch ex As Exception

            End Try

            Thread.Sleep(1000)
        Loop

    End Sub

End Class
