' Stand-in for the host's web helpers (Fennoren.Web, Fennoren.Web.Help): app settings in place of
' the host's web.config, the page clock, options by key name and the stored-procedure call.
Namespace Fennoren.Web
    Public Module WebConfig
        Public Function GetWebConfigValue(ByVal Key As String) As String
            Return ConfigurationManager.AppSettings(Key)
        End Function
    End Module

    Public Class UtilPage
        ''' <summary>Now, shifted by the TimeDiff setting in signed minutes.</summary>
        Public Function GetDateTime() As DateTime
            Return DateAdd(DateInterval.Minute, Val(GetWebConfigValue("TimeDiff")), Date.Now)
        End Function
    End Class
End Namespace

Namespace Fennoren.Web.Help
    Public Class Helper
        ''' <summary>The option's value by its key name for a store (KeyValue), or Nothing.</summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal Key As String, ByVal KeyValue As Integer, ByVal Connection As DbConnection) As Object
            Return ExecuteScalar(Connection, "SELECT OptionValue FROM Options WHERE KeyName = @Key AND KeyValue = @KeyValue",
                                 New Hashtable From {{"Key", Key}, {"KeyValue", KeyValue}})
        End Function

        ''' <summary>Runs the procedure on its own connection; its XML text, or the error's text.</summary>
        Public Shared Function GetResult4StoredProcedure(ByVal ProcedureName As String, ByVal Parameter As String) As String
            Try
                Using Connection = GetConnection()
                    Connection.Open()
                    Using Cmd = CreateCommand(Connection, ProcedureName, New Hashtable From {{"", Parameter}})
                        Cmd.CommandType = CommandType.StoredProcedure
                        Return CStr(Cmd.ExecuteScalar())
                    End Using
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class
End Namespace
