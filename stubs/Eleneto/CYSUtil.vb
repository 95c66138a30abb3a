' Stand-in for the maker's shared library (ElnetoShared): the utility module every file calls
' unqualified (a Module, so its members reach the namespace), and the log. Only the members called.
Imports System.IO

Namespace ElnetoShared

    Public Module CYSUtil

        Private Const AppTitle As String = "Elneto"

        ''' <summary>
        ''' Shows a message box and logs the message. Every caller wants a plain OK box: they pass
        ''' the button as MsgBoxResult.Ok (or 0, OkOnly, Nothing), so the box always has OK alone.
        ''' It never throws, because it is called from error handlers.
        ''' </summary>
        Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxResult = MsgBoxResult.Ok,
                                      Optional ByVal title As String = "") As MsgBoxResult
            Dim log As New CLog
            log.SaveMessage("MsgBox", title, prompt)
            Try
                Return MsgBox(prompt, MsgBoxStyle.OkOnly, title)
            Catch ex As Exception
                log.SaveMessage("MsgBox", title, "could not be shown: " & ex.Message)
                Return MsgBoxResult.Ok
            End Try
        End Function

        ''' <summary>The title the engine's modules keep their settings under (GetSetting's AppName).</summary>
        Public Function YSUtil_GetAppTitle() As String
            Return AppTitle
        End Function

        ''' <summary>The engine's theme: the stand-in keeps the system's Windows Forms look.</summary>
        Public Sub YSUtil_SetTheme(ByVal form As Form)
        End Sub

        ''' <summary>
        ''' The engine's application data folder (the user's, or all users' when allUsers is True),
        ''' created if missing, with a trailing separator.
        ''' </summary>
        Public Function YSUtil_GetAppDataFolder(Optional ByVal allUsers As Boolean = False) As String
            Dim root As Environment.SpecialFolder = If(allUsers, Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.ApplicationData)
            Return ExistingFolder(Path.Combine(Environment.GetFolderPath(root), AppTitle))
        End Function

        ''' <summary>
        ''' The user's documents folder (all users' when allUsers is True), with a trailing separator.
        ''' </summary>
        Public Function YSUtil_GetUserDefaultFolder(ByVal allUsers As Boolean) As String
            Return ExistingFolder(Environment.GetFolderPath(If(allUsers, Environment.SpecialFolder.CommonDocuments, Environment.SpecialFolder.MyDocuments)))
        End Function

        ''' <summary>
        ''' A new unique file path ending in ".tmp" in the folder named by the environment variable
        ''' (the system's temp folder when the variable is not set). The file is not created.
        ''' </summary>
        Public Function YSUtil_GetTempFileNameGUID(ByVal environmentVariable As String) As String
            Dim folder As String = Environment.GetEnvironmentVariable(environmentVariable)
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then folder = Path.GetTempPath()
            Return Path.Combine(folder, Guid.NewGuid().ToString() & ".tmp")
        End Function

        ''' <summary>
        ''' Stands for the engine's volume licence service, which is not here: it refuses every
        ''' request, so there is never a licensed user.
        ''' </summary>
        Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function

        Private Function ExistingFolder(ByVal folder As String) As String
            Directory.CreateDirectory(folder)
            If Not folder.EndsWith(Path.DirectorySeparatorChar) Then folder &= Path.DirectorySeparatorChar
            Return folder
        End Function

    End Module

    ''' <summary>The engine's log: one timestamped line per message in the app data folder.</summary>
    Public Class CLog

        Private Shared ReadOnly s_lock As New Object

        ''' <summary>The file the lines go to.</summary>
        Public Shared ReadOnly Property LogFile() As String
            Get
                Return YSUtil_GetAppDataFolder() & "Log.txt"
            End Get
        End Property

        ''' <summary>
        ''' Appends "time section/title: msg" to the log. It never throws. The meaning of the last
        ''' argument is not known (False at shutdown, omitted elsewhere); it is ignored.
        ''' </summary>
        Public Sub SaveMessage(ByVal section As String, ByVal title As String, ByVal msg As String, Optional ByVal flag As Boolean = False)
            Try
                SyncLock s_lock
                    File.AppendAllText(LogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & section & "/" & title & ": " & msg & Environment.NewLine)
                End SyncLock
            Catch
            End Try
        End Sub

    End Class

    ''' <summary>The identity of an Outlook folder.</summary>
    Public Class CFolder
        Public Property Name As String
        Public Property EntryId As String
        Public Property StoreId As String
    End Class

End Namespace
