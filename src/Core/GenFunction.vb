Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        ''' <summary>
        ''' A request counts as signed in only when Session("HoCode") holds a value; otherwise it is
        ''' sent to the configured LoginUrl, with the current raw URL encoded as ReturnUrl so the
        ''' sign-in page can send the user back. Redirect without a second argument also ends the
        ''' request.
        ''' </summary>
        Public Sub CheckSession()
            Dim Context As HttpContext = HttpContext.Current
            If IsNothing(Context.Session("HoCode")) Then
                Context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(Context.Request.RawUrl))
            End If
        End Sub

        ''' <summary>
        ''' Fills the [HospitalName] and [HospitalAddress] placeholders in the caller's string
        ''' through ByRef. An empty HoCode falls back to the session's hospital. With no hospital
        ''' row, the string keeps its placeholders.
        ''' </summary>
        Public Sub HospitalInformation(ByRef strHtml As String, ByVal HoCode As String)
            If HoCode = "" Then HoCode = HttpContext.Current.Session("HoCode")
            Dim dt As DataTable = New LaundryBLL().GetHospital(HoCode)
            If dt.Rows.Count > 0 Then
                strHtml = strHtml.Replace("[HospitalName]", dt.Rows(0)("HO_NAME")).Replace("[HospitalAddress]", dt.Rows(0)("HO_ADDRESS"))
            End If
        End Sub

        Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal UserName As String, ByVal PageName As String)
            ' The log path is relative to the site root, and each call appends one timestamped
            ' line followed by the full exception text.
            Dim LogFile As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            File.AppendAllText(LogFile, Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & UserName & " " & PageName & " " & Message & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        Public Function ConvertToDate(ByVal strDate As String, ByRef dtDate As Date, ByVal Format As String) As Boolean
            ' The parse is exact and uses the invariant culture: "01/12/2026" with "dd/MM/yyyy"
            ' gives 1 December and True, while "2026-12-01" gives False.
            Return Date.TryParseExact(strDate, Format, CultureInfo.InvariantCulture, DateTimeStyles.None, dtDate)
        End Function

        Public Sub RunScript(ByVal page As Page, ByVal Script As String, ByVal IsStartup As Boolean)
            If IsStartup Then
                ' The script text is also the registration key, so the same script registered
                ' twice on a page appears once.
                page.ClientScript.RegisterStartupScript(page.GetType(), Script, Script, True)
            Else
                page.ClientScript.RegisterClientScriptBlock(page.GetType(), Script, Script, True)
            End If
        End Sub

    End Class

End Namespace
