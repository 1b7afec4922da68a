' Looks up the newest listed version of a program in a text file of "name version" lines fetched
' over HTTP, and returns it only when it is numerically newer than the running version. The three
' CheckUpdate overloads differ only in where the name and the major.minor.build version come from.
' The first overload rebuilds the shared dict through BuildDictionary on every call, and NewExists
' then reads that same dict, so the two must run in that order.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Reflection

Public Class clsUpdate


    ''' <summary>
    ''' Maps each program name to its listed version text; a new empty instance replaces it on each
    ''' BuildDictionary call.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.example/Versions.txt"



    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String

        Try
            If Not NetworkInterface.GetIsNetworkAvailable() Then Return String.Empty

            If Not BuildDictionary() Then Return String.Empty

            If Not dict.ContainsKey(ProgName) Then Return String.Empty

            ' This is a plain string compare; versions written differently but equal in number,
            ' such as 1.02.0 and 1.2.0, get past it and are settled by NewExists.
            If dict(ProgName) = CurrentVersion Then Return String.Empty

            Dim NewVersion = dict(ProgName)

            If Not NewExists(ProgName, CurrentVersion) Then
                Return String.Empty
            End If

            Return NewVersion

        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try

    End Function


    Public Shared Function CheckUpdate(assembly As Assembly) As String

        Dim AssemblyParts = assembly.FullName.Split(","c)
        Dim ProgName = AssemblyParts(0)
        Dim VersionParts = AssemblyParts(1).Split("="c)(1).Split("."c)
        Dim CurrentVersion = String.Join(".", {VersionParts(0), VersionParts(1), VersionParts(2)})
        Return CheckUpdate(ProgName, CurrentVersion)

    End Function


    Public Shared Function CheckUpdate() As String

        Dim CurrentVersion As String
        With My.Application.Info.Version
            CurrentVersion = $"{ .Major}.{ .Minor}.{ .Build}"
        End With
        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)

    End Function


    Private Shared Function BuildDictionary() As Boolean
        Dim Exists = False

        Try
            dict = New Dictionary(Of String, String)

            Dim wc As New WebClient()
            Dim VersionStream As Stream

            Try
                wc.Headers.Add("User-Agent: Other")
                VersionStream = wc.OpenRead(VersionFile)
            Catch ex As Exception
                Return False
            End Try

            ' Closing the reader at End Using, also when Add throws, frees the connection for the
            ' next check.
            Using sr As New StreamReader(VersionStream)
                Do While sr.Peek() >= 0
                    ' Split with no arguments splits on whitespace, so "Name 1.2.3" gives two
                    ' fields; blank lines and lines with runs of spaces give other counts and are
                    ' skipped.
                    Dim Fields = sr.ReadLine.Split
                    If Fields.Count = 2 Then
                        ' A name listed twice makes Add throw; the outer Catch shows it, the
                        ' entries read so far stay, and Exists still tells whether any were added.
                        dict.Add(Fields(0), Fields(1))
                        Exists = True
                    End If
                Loop
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return Exists

    End Function


    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean

        Try

            ' Major, minor and build are compared as integers, so current 1.2.3 against listed
            ' 1.10.0 returns True at the minor step because 2 < 10. Equal parts fall through to
            ' False, and a non-numeric part or fewer than three parts throws and also gives False.
            Dim CurrentParts = CurrentVersion.Split(".")
            Dim NewParts = dict(ProgName).Split(".")

            If CInt(CurrentParts(0)) > CInt(NewParts(0)) Then Return False
            If CInt(CurrentParts(0)) < CInt(NewParts(0)) Then Return True

            If CInt(CurrentParts(1)) > CInt(NewParts(1)) Then Return False
            If CInt(CurrentParts(1)) < CInt(NewParts(1)) Then Return True

            If CInt(CurrentParts(2)) > CInt(NewParts(2)) Then Return False
            If CInt(CurrentParts(2)) < CInt(NewParts(2)) Then Return True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return False

    End Function

End Class
