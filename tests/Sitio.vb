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

    ''' <summary>A browser session logged in through the start page as that user.</summary>
    Public Shared Function f_nav_sesion(ByVal p_int_usuario As Integer) As Navegador
        Dim nav As New Navegador
        nav.f_str_abrir("inicio.aspx?usuario=" & p_int_usuario)
        Return nav
    End Function

    Public Shared Function f_str_post(ByVal p_str_ruta As String) As String
        Using wc As New WebClient
            Return wc.UploadString(Url & p_str_ruta, "")
        End Using
    End Function
End Class

''' <summary>A WebClient that keeps its cookies, and so its ASP.NET session.</summary>
Public Class Navegador
    Inherits WebClient
    Private ReadOnly m_ckc As New CookieContainer
    Public Pagina As String

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim req As HttpWebRequest = MyBase.GetWebRequest(address)
        req.CookieContainer = m_ckc
        Return req
    End Function

    Public Function f_str_abrir(ByVal p_str_ruta As String) As String
        Encoding = Text.Encoding.UTF8
        Pagina = DownloadString(Sitio.Url & p_str_ruta)
        Return Pagina
    End Function
End Class
