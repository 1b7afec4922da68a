' Provides the editor panel for a task that runs an executable file. The program path is held in
' the txtFileName text box and exposed as TaskData, and the command-line arguments are exposed as
' TaskSubData. GuiError reports a message until a path is supplied, either by the host assigning a
' non-empty TaskData or by the user picking a file in the browse dialog. Both routes clear the
' message, and nothing in this class sets it again, so emptying the text box later leaves GuiError
' empty.
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.IO

Public Class ucTaskExecutable
    Implements iGuiInterface
#Region "IGuiInterface"
    Private m_TaskID As Guid
    ''' <summary>
    ''' Starts non-empty, so a freshly created panel counts as invalid until a path arrives.
    ''' </summary>
    Private m_Error As String = "Executable file not specified!"
    ''' <summary>
    ''' A new Guid is made for each panel instance; it is separate from TaskID, which the host
    ''' assigns.
    ''' </summary>
    Private ReadOnly m_ID As Guid = Guid.NewGuid

    Public ReadOnly Property ID As Guid Implements iGuiInterface.ID
        Get
            Return m_ID
        End Get
    End Property
    Public Property TaskData As String Implements iGuiInterface.TaskData
        Get
            Return txtFileName.Text
        End Get
        Set(value As String)
            txtFileName.Text = value
            ' Assigning an empty path keeps the message, so loading a blank task still flags it.
            If Not (value = String.Empty) Then
                m_Error = String.Empty
            End If
        End Set
    End Property

    Public Property TaskSubData As String Implements iGuiInterface.TaskSubData
        Get
            Return txtArguments.Text
        End Get
        Set(value As String)
            txtArguments.Text = value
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
            ' For example, a path of C:\Tools\run.exe gives "Run executable run.exe"; an empty
            ' path leaves only "Run executable ".
            Dim strFileName As String = Path.GetFileName(Me.TaskData)
            Return String.Format("Run executable {0}", strFileName)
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
    Private Sub btnFileName_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnFileName.Click
        Try
            Dim FileDialog = New OpenFileDialog()
            FileDialog.Filter = "Executable files (*.exe)|*.exe"
            FileDialog.FilterIndex = 0
            FileDialog.Title = "Select .exe file to run"
            Dim dr = FileDialog.ShowDialog()
            ' Cancelling the dialog keeps both the previous path and the current error state.
            If dr = DialogResult.OK Then
                txtFileName.Text = FileDialog.FileName
                m_Error = String.Empty
            End If
            FileDialog = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
