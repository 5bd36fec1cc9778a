''' <summary>
''' Maps the Environment.OSVersion platform and the major and minor version numbers to a readable
''' Windows name, returning an empty string for any combination not listed.
''' </summary>
Friend Class SysInfo
    ''' <summary>
    ''' Ermittelt das aktuell betriebene Betriebssystems
    ''' </summary>
    ''' <returns>String Sytem ("Windows XP")</returns>
    Friend Function getOS() As String
        Dim vOperatingSystem As OperatingSystem = Environment.OSVersion
        Dim vText As String = ""

        Select Case vOperatingSystem.Platform
            Case PlatformID.Win32Windows
                ' Betriebssystem Windows 9x
                vText = "Windows 9x"
            Case PlatformID.Win32NT
                ' Betriebssystem Windows NT
                Select Case vOperatingSystem.Version.Major
                    Case 4
                        vText = "Windows NT 4.0"

                    Case 5
                        Select Case vOperatingSystem.Version.Minor
                            Case 0
                                vText = "Windows 2000"

                            Case 1
                                ' unterschiedliche XP versionen erkennen
                                If My.Computer.Info.OSFullName.Contains("Home") Then
                                    vText = "Windows XP Home"
                                Else
                                    vText = "Windows XP Professional"
                                End If
                            Case 2
                                vText = "Windows Server 2003"
                        End Select

                    Case 6
                        ' For example, major 6 with minor 1 gives "Windows 7"; minors above 2
                        ' match no case, so the text stays empty.
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                vText = "Windows Vista"
                            Case 1
                                vText = "Windows 7"
                            Case 2
                                vText = "Windows 8"
                        End Select

                End Select
            Case PlatformID.WinCE
                ' Betriebssystem Windows CE
                vText = "Win CE"
        End Select

        ' Empty when nothing matched, for example on a non-Windows platform or an unlisted major
        ' version.
        Return vText
    End Function
End Class
