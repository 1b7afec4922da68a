''' <summary>
''' Provides the editor panel for a task that pauses for a number of seconds. The number is kept in
''' the intSeconds spin box and exchanged with the host as text through TaskData. TaskSubData is
''' unused and GuiError is always empty, so this panel never reports a validation error.
''' DefaultDescription embeds the current value; for example, 30 gives "Sleep 30 seconds".
''' </summary>
Public Class ucTaskSleep
    Implements iGuiInterface
#Region "IGuiInterface"
    Private m_TaskID As Guid
    Private ReadOnly m_ID As Guid = Guid.NewGuid()

    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property
    Public Property TaskData As String Implements iGuiInterface.TaskData
        Get
            ' The value is written with ToString, the same text form the setter reads back with
            ' CInt.
            Return intSeconds.Value.ToString()
        End Get
        Set(value As String)
            ' Empty text, as the getter gives for an empty spin box, leaves the box empty. CInt
            ' throws on non-numeric text, so any other stored value must be a whole number.
            If value <> String.Empty Then intSeconds.Value = CInt(value)

        End Set
    End Property

    Public Property TaskSubData As String Implements iGuiInterface.TaskSubData
        Get
            Return String.Empty
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property TaskDescription As String Implements iGuiInterface.TaskDescription
        Get
            Return txtDescription.Text
        End Get
        Set(value As String)
            txtDescription.Text = value
        End Set
    End Property
    Public ReadOnly Property DefaultDescription As String Implements iGuiInterface.DefaultDescription
        Get
            Return String.Format("Sleep {0} seconds", TaskData)
        End Get
    End Property
    Public Property TaskID As Guid Implements iGuiInterface.TaskID
        Get
            Return m_TaskID
        End Get
        Set(value As Guid)
            m_TaskID = value
        End Set
    End Property
    Public ReadOnly Property GuiError As String Implements iGuiInterface.GuiError
        Get
            Return String.Empty
        End Get
    End Property
#End Region
End Class
