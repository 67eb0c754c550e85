' Checks whether a newer version of a program is listed in a remote text file. Each CheckUpdate
' overload reduces its input to a name and a major.minor.build string, and the string-based
' overload does the work. That overload downloads the list into the shared dict through
' BuildDictionary, then compares versions with NewExists, which reads dict and so must run after
' BuildDictionary. It returns the listed newer version, or an empty string when offline, unlisted,
' equal, older or on error. Exceptions are shown through clsError instead of reaching the caller.
Imports System.Net
Imports System.Net.NetworkInformation.NetworkInterface
Imports System.Reflection
Imports System.Windows

Public Class clsUpdate
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.example/Versions.txt"

    Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String
        Try
            If Not GetIsNetworkAvailable() Then Return String.Empty

            If Not BuildDictionary() Then Return String.Empty
            If Not dict.ContainsKey(ProgName) Then Return String.Empty
            ' An identical string means no update; otherwise NewExists decides, so a listed
            ' version older than the current one also yields empty.
            If dict(ProgName) = CurrentVersion Then Return String.Empty

            Dim LatestVersion As String = dict(ProgName)

            If NewExists(ProgName, CurrentVersion) Then
                Return LatestVersion
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)

            Return String.Empty
        End Try
    End Function

    Shared Function CheckUpdate(ByVal assembly As Assembly) As String
        Dim an As String() = assembly.FullName.Split(",")
        Dim ProgName As String = an(0)
        Dim vers As String() = an(1).Split("=")(1).Split(".")
        Dim CurrentVersion As String = String.Join(".", {vers(0), vers(1), vers(2)})

        Return CheckUpdate(ProgName, CurrentVersion)
    End Function

    Shared Function CheckUpdate() As String

        Dim v As Version = My.Application.Info.Version
        Dim CurrentVersion As String = $"{v.Major}.{v.Minor}.{v.Build}"
        v = Nothing

        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)
    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim ReturnValue As Boolean = False

        Try
            ' dict is rebuilt on each call, so entries from an earlier download never linger.
            dict = New Dictionary(Of String, String)

            Dim wc As New WebClient
            Dim s As IO.Stream
            Try
                wc.Headers.Add("User-Agent: Other")
                ' A failed download returns False without showing an error, so the caller simply
                ' reports no update.
                s = wc.OpenRead(VersionFile)
            Catch ex As Exception
                Return False
            End Try

            ' Closing the reader also closes the response stream, even when the read throws.
            Using sr As New IO.StreamReader(s)

                While sr.Peek >= 0
                    ' Split with no arguments splits on whitespace; only lines with exactly two
                    ' fields, name then version, are stored, and a repeated name makes Add throw
                    ' into the outer catch.
                    Dim line As String() = sr.ReadLine.Split
                    If line.Count = 2 Then
                        dict.Add(line(0), line(1))
                        ReturnValue = True
                    End If
                End While
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return ReturnValue
    End Function

    Private Shared Function NewExists(ByVal ProgName As String, ByVal CurrentVersion As String) As Boolean
        Try
            Dim c As String() = CurrentVersion.Split(".")
            Dim v As String() = dict(ProgName).Split(".")

            ' Compares major, then minor, then build as integers, e.g. current 1.9.0 against
            ' listed 1.10.0: majors tie, 9 < 10, so True.
            If CInt(c(0)) > CInt(v(0)) Then Return False
            If CInt(c(0)) < CInt(v(0)) Then Return True

            If CInt(c(1)) > CInt(v(1)) Then Return False
            If CInt(c(1)) < CInt(v(1)) Then Return True

            If CInt(c(2)) > CInt(v(2)) Then Return False
            If CInt(c(2)) < CInt(v(2)) Then Return True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' Reached when all three parts tie or a part fails to convert.
        Return False
    End Function
End Class
