' WPF control for a command-file task: TaskData is the file path held in txtFileName and
' TaskDescription sits in txtDescription. TaskSubData has no backing store. GuiError starts as a
' message and is cleared once a non-empty path arrives through TaskData or the file dialog, and
' nothing sets the message again.
Imports System.IO
Imports System.Windows

Public Class ucTaskCommandFile
    Implements iGuiInterface

    Private m_Error As String = "File name not specified!"
    Private m_ID As Guid = Guid.NewGuid
    Private m_TaskID As Guid


    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property


    Public Property TaskData As String Implements iGuiInterface.TaskData
        Set(value As String)
            txtFileName.Text = value        'Set on the Gui
            ' An empty value leaves m_Error unchanged, so the message stays until a file is given.
            If value <> String.Empty Then m_Error = String.Empty        ' Reset on success
        End Set
        Get
            Return txtFileName.Text         'Read from the Gui
        End Get
    End Property


    ''' <summary>
    ''' No sub data is kept here: writes are dropped and reads always return an empty string.
    ''' </summary>
    Public Property TaskSubData As String Implements iGuiInterface.TaskSubData
        Set(value As String)
        End Set
        Get
            Return String.Empty
        End Get
    End Property


    Public Property TaskDescription As String Implements iGuiInterface.TaskDescription
        Set(value As String)
            txtDescription.Text = value
        End Set
        Get
            Return txtDescription.Text
        End Get
    End Property


    Public ReadOnly Property DefaultDescription As String Implements iGuiInterface.DefaultDescription
        Get
            ' GetFileName keeps only the part after the last directory separator, so a TaskData of
            ' "C:\Cmds\run.txt" gives "Run command file run.txt".
            Dim FileName = Path.GetFileName(TaskData)
            Return $"Run command file {FileName}"
        End Get
    End Property


    Public Property TaskID As Guid Implements iGuiInterface.TaskID
        Set(value As Guid)
            m_TaskID = value
        End Set
        Get
            Return m_TaskID
        End Get
    End Property


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public ReadOnly Property GuiError As String Implements iGuiInterface.GuiError
        Get
            Return m_Error
        End Get
    End Property


    Private Sub btnFileName_Click(sender As Object, e As RoutedEventArgs) Handles btnFileName.Click

        Try
            Dim dlg As New Forms.OpenFileDialog With {.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*", .FilterIndex = 0, .Title = "Select a Profiler command file"}
            ' Cancelling the dialog keeps the previous file name and error state.
            If dlg.ShowDialog() = Forms.DialogResult.OK Then
                txtFileName.Text = dlg.FileName
                m_Error = String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


End Class
