Imports System.Diagnostics
Imports System.Net

''' <summary>
''' The site that ./samm.sh test starts for the tests (SAMM_SITE, SAMM_PORT), and its SQLite database.
''' </summary>
<SetUpFixture>
Public Class Sitio
    Public Shared ReadOnly Url As String = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("SAMM_PORT") & "/"
    Public Shared ReadOnly BaseDatos As String = Environment.GetEnvironmentVariable("SAMM_SITE") & "/App_Data/samm.db"

    <OneTimeSetUp>
    Public Sub s_preparar()
        AppDomain.CurrentDomain.SetData("DataDirectory", Environment.GetEnvironmentVariable("SAMM_SITE") & "/App_Data")
    End Sub

    ''' <summary>Runs SQL on the site's database through sqlite3 and returns what it prints.</summary>
    Public Shared Function f_str_sql(ByVal p_str_sql As String) As String
        Dim psi As New ProcessStartInfo("sqlite3", BaseDatos) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Using prc As Process = Process.Start(psi)
            prc.StandardInput.WriteLine(p_str_sql)
            prc.StandardInput.Close()
            Dim str_salida As String = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
            Return str_salida.Trim()
        End Using
    End Function

    Public Shared Function f_str_post(ByVal p_str_ruta As String) As String
        Using wc As New WebClient
            Return wc.UploadString(Url & p_str_ruta, "")
        End Using
    End Function
End Class
