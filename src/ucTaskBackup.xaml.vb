' WPF control for a backup task that keeps its data in its text boxes: TaskData is the directory
' in txtDirectory, TaskSubData the file name in txtFileName, and TaskDescription sits in
' txtDescription. GuiError starts as a message and becomes empty once a non-empty directory is set
' through TaskData or picked in the folder dialog; nothing sets the message again.
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32


Public Class ucTaskBackup
    Implements iGuiInterface

    Private m_Error As String = "Backup directory not specified!"
    ''' <summary>
    ''' Each control instance gets a fresh ID of its own, unlike m_TaskID, which is assigned from
    ''' outside through TaskID.
    ''' </summary>
    Private m_ID As Guid = Guid.NewGuid
    Private m_TaskID As Guid


    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property


    Public Property TaskData As String Implements iGuiInterface.TaskData
        Set(value As String)
            txtDirectory.Text = value       'Set on the Gui
            ' An empty value leaves m_Error unchanged, so the message stays until a directory is
            ' given, and clearing a directory given earlier does not bring it back.
            If value <> String.Empty Then m_Error = String.Empty        ' Reset on success
        End Set
        Get
            Return txtDirectory.Text        'Read from the Gui
        End Get
    End Property


    Public Property TaskSubData As String Implements iGuiInterface.TaskSubData
        Set(value As String)
            txtFileName.Text = value
        End Set
        Get
            Return txtFileName.Text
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
            Return "Backup collection"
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


    Private Sub btnDirectory_Click(sender As Object, e As RoutedEventArgs) Handles btnDirectory.Click

        Try
            ' Show the browse directory dialog.
            Dim dlg As New Forms.FolderBrowserDialog
            With dlg
                .Description = "Select backup folder"
                ' Cancelling the dialog keeps the previous directory and error state.
                If .ShowDialog() = Forms.DialogResult.OK Then
                    txtDirectory.Text = .SelectedPath
                    m_Error = String.Empty
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


End Class
