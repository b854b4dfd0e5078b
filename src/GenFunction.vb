Namespace CommonLibrary
    ''' <summary>
    ''' Throws unless the session holds a hospital code, so callers stop before any work that needs
    ''' one.
    ''' </summary>
    Public Class GenFunction
        Public Sub CheckSession()
            If HttpContext.Current.Session("HoCode") Is Nothing Then
                Throw New Exception("Session has no hospital code")
            End If
        End Sub
        Public Sub RunScript(ByVal page As System.Web.UI.Page, ByVal script As String, ByVal onReady As Boolean)
            If onReady Then
                script = "$(function(){" + script + "});"
            End If
            ' A new GUID key on each call stops a later script from being dropped as a duplicate
            ' of one already registered on the page, and True adds the script tags.
            System.Web.UI.ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString, script, True)
        End Sub
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal info1 As String, ByVal info2 As String)
            ' Reads ex.StackTrace, so ex must not be Nothing.
            IO.File.AppendAllText(HttpContext.Current.Server.MapPath("~/App_Data/ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message + " " + info1 + " " + info2 + vbCrLf + ex.StackTrace + vbCrLf)
        End Sub
    End Class
End Namespace
