''' <summary>
''' Provides the editor panel for an upload task that has no settings of its own. TaskData and
''' TaskSubData always read as empty, and any value assigned to them is discarded. GuiError is
''' always empty, so the panel is valid as soon as it exists. Only the description text box and the
''' host-assigned TaskID hold state, and ID is a new Guid for each instance.
''' </summary>
Public Class ucTaskUpload
    Implements iGuiInterface
#Region "IGuiInterface"
    Private m_TaskID As Guid
    Private ReadOnly m_ID As Guid = Guid.NewGuid

    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property
    Public Property TaskData As String Implements iGuiInterface.TaskData
        Get
            Return String.Empty
        End Get
        Set(value As String)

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
            ' The text is fixed because the task carries no data to include.
            Return "Upload collection"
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
