''' <summary>
''' Values shared by every form: the text of the last message shown, the SFTP timeout, and the
''' backup server and status page addresses read from the program's App.config.
''' </summary>
Module mCommon

    Public strMsg As String

    ''' <summary>SFTP connection timeout in milliseconds.</summary>
    Public Timeout As Integer = 30000

    Public ServerAddress As String = ConfigurationManager.AppSettings("ServerAddress")
    Public ServerPort As Integer = Integer.Parse(ConfigurationManager.AppSettings("ServerPort"))
    Public StatusAddress As String = ConfigurationManager.AppSettings("StatusAddress")

End Module
