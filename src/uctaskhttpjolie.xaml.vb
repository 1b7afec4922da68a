' Provides the editor panel for a task that runs one command string, kept in txtCommand and
' exposed as TaskData; TaskSubData is unused. GuiError is set from the command text: the
' TextChanged handler checks it again on every change, including changes made through the TaskData
' setter.
Imports System.Windows.Controls

Public Class ucTaskHTTPJolie
    Implements iGuiInterface
#Region "IGuiInterface"
    Private m_TaskID As Guid
    Private ReadOnly m_ID As Guid = Guid.NewGuid
    ''' <summary>
    ''' Starts with the message, so a new, empty panel is invalid.
    ''' </summary>
    Private m_Error As String = cErrNoCommand
    Private Const cErrNoCommand As String = "Command not specified!"

    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property
    Public Property TaskData As String Implements iGuiInterface.TaskData
        Get
            Return txtCommand.Text
        End Get
        Set(value As String)
            txtCommand.Text = value
            If Not (value = String.Empty) Then
                m_Error = String.Empty
            End If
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
            Return "Run a HTTPJolie command"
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
            Return m_Error
        End Get
    End Property
#End Region

    Private Sub txtCommand_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtCommand.TextChanged
        ' Trimming makes a command of only spaces count as missing.
        If txtCommand.Text.Trim = String.Empty Then
            m_Error = cErrNoCommand
        Else
            m_Error = String.Empty
        End If

    End Sub
End Class
