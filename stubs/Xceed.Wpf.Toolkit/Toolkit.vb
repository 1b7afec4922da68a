' Stand-in for the Extended WPF Toolkit (Xceed.Wpf.Toolkit), which no registry here serves. It holds
' only the controls and members that DvdpScheduler3's views use, written for this project.
<Assembly: Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit

    ''' <summary>
    ''' A TextBox that shows its Watermark in grey while it is empty.
    ''' </summary>
    Public Class WatermarkTextBox
        Inherits TextBox
        Private m_Watermark As Object

        Public Property Watermark As Object
            Get
                Return m_Watermark
            End Get
            Set(value As Object)
                m_Watermark = value
                ShowWatermark()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            ShowWatermark()
        End Sub

        Private Sub ShowWatermark()
            If Text = String.Empty AndAlso m_Watermark IsNot Nothing Then
                Dim Hint As New TextBlock With {.Text = m_Watermark.ToString, .Foreground = Brushes.Gray, .Margin = New Thickness(3, 0, 0, 0)}
                Background = New VisualBrush(Hint) With {.Stretch = Stretch.None, .AlignmentX = AlignmentX.Left}
            Else
                ClearValue(BackgroundProperty)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A text box with up and down buttons. Typed text is parsed on every change; a button steps the
    ''' value.
    ''' </summary>
    Public MustInherit Class UpDownBase
        Inherits DockPanel
        Private ReadOnly m_Box As New TextBox With {.VerticalContentAlignment = VerticalAlignment.Center}
        Private m_Showing As Boolean

        Sub New()
            Dim Buttons As New UniformGrid With {.Columns = 1}
            For Each Steps In {1, -1}
                Dim Button As New RepeatButton With {.Content = If(Steps > 0, "▲", "▼"), .FontSize = 7, .Padding = New Thickness(3, 0, 3, 0)}
                AddHandler Button.Click, Sub() Spin(Steps)
                Buttons.Children.Add(Button)
            Next
            SetDock(Buttons, Dock.Right)
            Children.Add(Buttons)
            Children.Add(m_Box)
            AddHandler m_Box.TextChanged, Sub() If Not m_Showing Then Parse(m_Box.Text)
        End Sub

        ''' <summary>
        ''' Puts the value's text in the box without parsing it again.
        ''' </summary>
        Protected Sub Show(Text As String)
            m_Showing = True
            m_Box.Text = Text
            m_Showing = False
        End Sub

        Protected MustOverride Sub Spin(Steps As Integer)
        Protected MustOverride Sub Parse(Text As String)
    End Class

    Public Class IntegerUpDown
        Inherits UpDownBase
        Private m_Value As Integer?

        Public Property Value As Integer?
            Get
                Return m_Value
            End Get
            Set(value As Integer?)
                m_Value = value
                Show(If(value.HasValue, value.Value.ToString, String.Empty))
            End Set
        End Property

        Protected Overrides Sub Spin(Steps As Integer)
            Value = m_Value.GetValueOrDefault + Steps
        End Sub

        Protected Overrides Sub Parse(Text As String)
            Dim Number As Integer
            If Integer.TryParse(Text, Number) Then
                m_Value = Number
            ElseIf Text.Trim = String.Empty Then
                m_Value = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Edits the time of day (HH:mm) of Value; the date part of Value stays. A step is one minute and
    ''' wraps within the day.
    ''' </summary>
    Public Class DateTimeUpDown
        Inherits UpDownBase
        Private m_Value As Date?

        Public Property Value As Date?
            Get
                Return m_Value
            End Get
            Set(value As Date?)
                m_Value = value
                Show(If(value.HasValue, value.Value.ToString("HH:mm"), String.Empty))
            End Set
        End Property

        Protected Overrides Sub Spin(Steps As Integer)
            Dim Current = m_Value.GetValueOrDefault
            Dim Minutes = (CInt(Math.Floor(Current.TimeOfDay.TotalMinutes)) + Steps + 1440) Mod 1440
            Value = Current.Date.AddMinutes(Minutes)
        End Sub

        Protected Overrides Sub Parse(Text As String)
            Dim Time As TimeSpan
            If TimeSpan.TryParse(Text, Time) AndAlso Time >= TimeSpan.Zero AndAlso Time.Days = 0 Then
                m_Value = m_Value.GetValueOrDefault.Date.Add(Time)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A date chooser: WPF's DatePicker with the toolkit's Value.
    ''' </summary>
    Public Class DateTimePicker
        Inherits DatePicker

        Public Property Value As Date?
            Get
                Return SelectedDate
            End Get
            Set(value As Date?)
                SelectedDate = value
            End Set
        End Property
    End Class

End Namespace
