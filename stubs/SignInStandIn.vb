' Stand-in for the hospital application's sign-in, which is another part of the application and is not rebuilt here.
' When the session holds no user, it fills the session keys the page reads from the "Session.<key>" app settings.
Public Class SignInStandIn
    Implements IHttpModule

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PostAcquireRequestState,
            Sub(sender, e)
                Dim session As SessionState.HttpSessionState = app.Context.Session
                If session Is Nothing OrElse session("UserCode") IsNot Nothing Then
                    Return
                End If
                For Each key As String In ConfigurationManager.AppSettings.AllKeys
                    If key.StartsWith("Session.") Then
                        session(key.Substring(8)) = ConfigurationManager.AppSettings(key)
                    End If
                Next
            End Sub
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
