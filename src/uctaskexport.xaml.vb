' Provides the editor panel for an export task. TaskData is the target XML file path, typed or
' chosen in a save dialog; TaskSubData is the collection name held in m_Collection. When the
' control loads, InitializeCombo queries clsJolie.GetResult for the custom collections and fills
' the combo box: first Owned, Ordered and Wishlist, then the returned names, then Flagged,
' Filtered and All. Selecting an entry writes m_Collection, and InitializeCombo reads m_Collection
' only at load. For that reason, TaskSubData must be assigned before Loaded for the stored
' collection to be preselected. GuiError holds a message until a non-empty file name is set.
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.IO
Imports System.Windows

Public Class ucTaskExport
    Implements iGuiInterface
#Region "IGuiInterface"
    Private m_TaskID As Guid
    Private ReadOnly m_ID As Guid = Guid.NewGuid
    Private m_Error As String = "Export file name not specified!"
    ''' <summary>
    ''' Shared by TaskSubData, the selection handler and InitializeCombo; it stays Nothing until one
    ''' of them assigns it.
    ''' </summary>
    Public m_Collection As String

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
            If Not (value = String.Empty) Then
                m_Error = String.Empty
            End If
        End Set
    End Property

    Public Property TaskSubData As String Implements iGuiInterface.TaskSubData
        Get
            Return m_Collection
        End Get
        Set(value As String)
            m_Collection = value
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
            Dim strFileName As String = Path.GetFileName(Me.TaskData)
            ' For example, collection "Owned" and path D:\out\owned.xml give "Export Owned to
            ' owned.xml".
            Return String.Format("Export {0} to {1}", TaskSubData, strFileName)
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
            Dim FileDialog = New SaveFileDialog()
            ' With the prompt off, choosing an existing file raises no overwrite confirmation.
            FileDialog.OverwritePrompt = False
            FileDialog.DefaultExt = ".xml"
            FileDialog.Filter = "xml files (*.xml)|*.xml"
            FileDialog.FilterIndex = 0
            FileDialog.Title = "Select file for saving the export"
            Dim dr = FileDialog.ShowDialog()
            If dr = Forms.DialogResult.OK Then
                txtFileName.Text = FileDialog.FileName
                m_Error = String.Empty
            End If
            FileDialog = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cboCollection_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles cboCollection.SelectionChanged
        ' AddedItems(0) is the entry that has just become selected.
        m_Collection = CStr(e.AddedItems(0))

    End Sub

    Private Sub InitializeCombo()
        Try
            ' Only an HTTPResult of "200" is treated as success; any other result goes to the Else
            ' branch.
            Dim tcpres As TCPResult = clsJolie.GetResult("?cmd=""getdata""&item=""customcollections""")
            If tcpres.HTTPResult = "200" Then
                Dim xml = New Xml.XmlDocument
                xml.LoadXml(tcpres.RawData)
                ' The reply must have a CustomCollections root with Collection children, and each
                ' child's inner text becomes one entry. If the root is absent, SelectSingleNode
                ' returns Nothing and the call throws into the Catch.
                Dim collections = xml.SelectSingleNode("CustomCollections").SelectNodes("Collection")
                cboCollection.Items.Add("Owned")
                cboCollection.Items.Add("Ordered")
                cboCollection.Items.Add("Wishlist")
                For Each coll As Xml.XmlNode In collections
                    cboCollection.Items.Add(coll.InnerText)
                Next
                cboCollection.Items.Add("Flagged")
                cboCollection.Items.Add("Filtered")
                cboCollection.Items.Add("All")
                If Not (m_Collection = String.Empty) Then
                    cboCollection.Text = m_Collection
                Else
                    ' Setting the index raises SelectionChanged, which stores "Owned" in
                    ' m_Collection, so TaskSubData does not stay Nothing.
                    cboCollection.SelectedIndex = 0
                End If
            Else
                ' The Catch reports the plugin's error text.
                Throw New Exception(tcpres.Description)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucTaskExport_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        InitializeCombo()
    End Sub
End Class
