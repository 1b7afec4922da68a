' Keeps four user settings in shared fields and stores them under a per-user registry key, which
' is opened or created once when the class is first used. Load fills the fields from stored values
' or defaults. Save writes them back, together with the install folder and version.
Imports System.Net.Sockets
Imports Microsoft.Win32

Public Class clsSettings
   Private Const cAutoStart As String = "AutoStart"
   Private Const cIpAddress As String = "IpAddress"
   Private Const cPortNum As String = "PortNum"
   Private Const cInstallVersion As String = "InstallVersion"
   Private Const cInstalledPath As String = "InstalledPath"
   Private Const cMinimizeToSystray As String = "MinimizeToSystray"
   Private Const cRouteProbe As String = "RouteProbe"
   Public Shared AutoStart As Boolean
   Public Shared IpAddress As String
   Public Shared PortNum As Integer
   Public Shared MinimizeToSystray As Boolean
   Private Shared RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey($"Software\Solnovia Ixvaza\{My.Application.Info.ProductName}")

   Public Shared Sub Load()
      Try
         With RegKey
            ' Booleans are stored as the strings True and False and converted on assignment. The
            ' defaults use the same form that Save writes.
            AutoStart = .GetValue(cAutoStart, "False")
            ' The GetIpAddress default is computed on every Load, even when an address is already
            ' stored.
            IpAddress = .GetValue(cIpAddress, GetIpAddress)
            PortNum = .GetValue(cPortNum, 41415)
            MinimizeToSystray = .GetValue(cMinimizeToSystray, "True")
         End With
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Public Shared Sub Save()
      Try
         Dim InstallPath, InstallVersion As String
         InstallPath = My.Application.Info.DirectoryPath
         InstallVersion = My.Application.Info.Version.ToString()
         With RegKey
            .SetValue(cAutoStart, AutoStart.ToString, RegistryValueKind.String)
            .SetValue(cIpAddress, IpAddress, RegistryValueKind.String)
            ' The port is the only value stored as a DWord. The install path and version are
            ' written here but never read back by Load.
            .SetValue(cPortNum, PortNum, RegistryValueKind.DWord)
            .SetValue(cMinimizeToSystray, MinimizeToSystray.ToString, RegistryValueKind.String)
            .SetValue(cInstalledPath, InstallPath, RegistryValueKind.String)
            .SetValue(cInstallVersion, InstallVersion, RegistryValueKind.String)
         End With
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Shared Function GetIpAddress() As String
      Dim IP As String = String.Empty

      Try
         ' Only an IPv4 address can result, because the socket is created for InterNetwork.
         Using Sock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.IP)
            ' Connecting a UDP socket sends no packet. It only makes the OS pick the local
            ' interface routed toward that address, which is then read. If this fails, an empty
            ' string is returned. A stored RouteProbe address replaces the default.
            Sock.Connect(RegKey.GetValue(cRouteProbe, "8.8.8.8"), 65530)
            Dim EndPoint As Net.IPEndPoint = Sock.LocalEndPoint
            IP = EndPoint.Address.ToString()
         End Using
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

      Return IP
   End Function
End Class
