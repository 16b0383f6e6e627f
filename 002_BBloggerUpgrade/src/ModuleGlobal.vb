Imports System.Net.NetworkInformation

Module ModuleGlobal

    Private Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String,
         ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String,
         ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String,
                                       ByVal lpKeyName As String, ByVal lpString As String,
                                       ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' Returns an empty string when the key is missing or any error occurs.
    ''' </summary>
    Public Function LeggeFileIniBBLogger(LpAppName As String, LpKeyName As String) As String
        Dim res As String = String.Empty
        Try
            Dim Temp As String = Space(65525)
            Dim ByResult As Short
            Dim Path As String = Application.StartupPath & "\BBLconfig.ini"
            ' The return value counts the characters copied, without the terminator; a missing key
            ' gives 0, so the result stays empty.
            ByResult = GetPrivateProfileString(LpAppName, LpKeyName, "", Temp, Temp.Length, Path)
            If ByResult > 0 Then
                res = Temp.Substring(0, ByResult)
            End If
        Catch ex As Exception

        End Try

        Return res
    End Function

    Public Sub ScriviFileIniBBlogger(LpAppName As String, LpKeyName As String, Value As String)
        Try
            Dim Path As String = Application.StartupPath & "\BBLconfig.ini"
            WritePrivateProfileString(LpAppName, LpKeyName, Value, Path)
        Catch ex As Exception

        End Try
    End Sub

    Public Function ReteDisponibile() As Boolean
        Dim esito As Boolean = False
        Try
            '   IL METODO ISAVAILABLE CONTROLLA LO STATO DEL PC VISTO COME CLIENT
            '   QUESTO NELLE SCHEDE LAN o WIFI
            '   SEMBRA IL PIÙ AFFIDABILE GIACHè LEGGE ANCHE I RICEVITORI COME IL
            '   MODEM. NON RIESCO A COMPRENDERE IL RITORNO DEL METODO PUBLIC PING
            '   NOTE: 27/05/2019 
            '   AGGIUNTO CONTROLLO PUBBLICO PER PAESI EXTRA SERVIZIO
            '   (CINA) CHE IMPEDISSE PER MOTIVI DI SICUREZZA L'ACCESSO
            '   A SITI INTERNAZIONALI TIPO GOOGLE
            esito = My.Computer.Network.IsAvailable
            If esito = False Then
                Using rete As New Ping
                    Dim resp As PingReply = rete.Send("www.google.com")
                    ' A ping exception also leaves the result False.
                    If resp.Status = IPStatus.Success Then esito = True
                End Using
            End If
        Catch ex As Exception

        End Try

        Return esito
    End Function

    Public Function CTsql(value As String) As String
        If value Is Nothing Then
            CTsql = ""
        Else
            ' Doubling each single quote keeps the text inside one SQL literal, so it's becomes
            ' 'it''s'. Nothing yields an empty string, not NULL.
            CTsql = "'" & value.Replace("'", "''") & "'"
        End If
    End Function

    Public Function DTsql(value As Date) As String
        If Not IsDate(value) Then
            DTsql = ""
        Else
            ' Spaces are swapped for "/" after formatting so the literal always has slashes in
            ' month/day/year order; a "/" inside the format string would follow the current
            ' culture's date separator.
            DTsql = "#" & value.ToString("MM dd yyyy").Replace(" ", "/") & " " & value.ToString("HH:mm:ss") & "#"
        End If
    End Function

End Module
