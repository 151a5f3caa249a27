' Counts tool starts per user in the registry and checks for updates over HTTP, but only when two
' domain environment variables match fixed values. CheckUpdate first calls NextStart, which
' creates or reads a per-tool key under the current user, keeps a generated GUID and increments a
' start counter. CheckUpdate then sends the GUID, version, count and short tool name in a GET
' request. On a reply it resets the counter to 0 and returns the reply text. addBinPath stores the
' executing assembly's location under the same per-tool key.
Imports Microsoft.Win32
Imports System.Web.HttpUtility
''' <summary>
''' Usage counting and update check. Registry and network access happen only inside the ZALLEVIA
''' domain.
''' </summary>
Public Class cUpdate
    Private Const regPath As String = "SOFTWARE\Zallevia"

    ''' <summary>
    ''' Checks if there is a newer version available.
    ''' </summary>
    ''' <param name="usedVersion">FileVersionInfo.ProductVersion.ToString</param>
    ''' <param name="ToolName">Name of Tool</param>
    Public Shared Function CheckUpdate(ByVal usedVersion As String, ByVal ToolName As String, ByVal ToolnameShort As String) As String
        Dim CurStart As Int32
        Dim GUID As String = ""

        NextStart(ToolName, CurStart, GUID)

        If ZalleviaContext() Then
            Try
                ' The request has a two-second timeout, and any failure during the request or read
                ' returns an empty string; the current time is appended URL-encoded as an extra
                ' query part.
                Dim request As Net.WebRequest = Net.WebRequest.Create("http://updates.example/statistic/updatecheck.php?guid=" & UrlEncode(GUID) & "&version=" & usedVersion & "&curstart=" & CurStart & "&toolname=" & ToolnameShort & "&" & UrlEncode(Now))
                request.Method = "GET"
                request.Timeout = 2000 '2 seconds
                Dim response As Net.WebResponse = request.GetResponse()
                Dim reader As New IO.StreamReader(response.GetResponseStream())
                Dim responseFromServer As String = reader.ReadToEnd
                reader.Close()
                response.Close()
                Try
                    Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(regPath & "\" & ToolName, True)
                    ' The counter is reset only after a successful response, so starts keep
                    ' accumulating while checks fail.
                    rk.SetValue("CurStart", "0")
                    rk.Close()
                Catch
                End Try
                Return responseFromServer
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Increments CurStart and returns it and GUID by Reference
    ''' </summary>
    ''' <param name="CurStart">Running time of tool within a day</param>
    ''' <param name="GUID">Globally unique identifier</param>
    Public Shared Sub NextStart(ByVal ToolName As String, Optional ByRef CurStart As Int32 = 1, Optional ByRef GUID As String = "")
        If ZalleviaContext() Then
            Dim rk As RegistryKey = Registry.CurrentUser.CreateSubKey(regPath)
            ' The subkey is created if missing and then reopened read-only for reading its values.
            If rk.OpenSubKey(ToolName) Is Nothing Then
                rk.CreateSubKey(ToolName)
            End If
            rk = rk.OpenSubKey(ToolName)

            If rk.GetValue("GUID") Is Nothing Then
                ' A first start generates a braced, upper-case GUID and counts from 1; later
                ' starts read the stored count and add one.
                GUID = "{" & System.Guid.NewGuid.ToString.ToUpper & "}"
                CurStart = 1
            Else
                GUID = rk.GetValue("GUID")
                CurStart = rk.GetValue("CurStart") + 1
            End If

            Try
                ' The values are written through a second, writable handle.
                rk = Registry.CurrentUser.OpenSubKey(regPath).OpenSubKey(ToolName, True)
                rk.SetValue("GUID", GUID)
                rk.SetValue("CurStart", CStr(CurStart))
                rk.Close()
            Catch ex As Exception
                rk.Close()
            End Try
        End If
    End Sub

    Public Shared Sub addBinPath(ByRef toolName As String)
        Try
            Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(regPath, True)
            If rk.OpenSubKey(toolName) Is Nothing Then
                rk.CreateSubKey(toolName)
            End If
            rk = rk.OpenSubKey(toolName)

            ' Bin is rewritten only when it is missing or differs from the running assembly's
            ' path, and any error is swallowed.
            If rk.GetValue("Bin") Is Nothing OrElse rk.GetValue("Bin") <> System.Reflection.Assembly.GetExecutingAssembly.Location Then
                rk = Registry.CurrentUser.OpenSubKey(regPath).OpenSubKey(toolName, True)
                rk.SetValue("Bin", System.Reflection.Assembly.GetExecutingAssembly.Location)
            End If
            rk.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function ZalleviaContext() As Boolean
        ' Both variables must match exactly; otherwise the update check and start counting are
        ' skipped.
        If Environment.GetEnvironmentVariable("USERDOMAIN") = "ZALLEVIA" And Environment.GetEnvironmentVariable("USERDNSDOMAIN") = "ZALLEVIA.NET" Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
