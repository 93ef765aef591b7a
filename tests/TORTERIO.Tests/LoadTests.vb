Imports Autodesk.AutoCAD.ApplicationServices

Public Class LoadTests

    <Fact>
    Public Sub HostLoadsPlugin_SetsAppsPathThreeLevelsUp_AndAnnounces()
        ' Opening the host with no layer arguments gives each test a fresh drawing with an active
        ' document before the plugin loads.
        Host.Open({})
        Dim dll As String = GetType(TORTERIOFdoConn).Assembly.Location
        ' The empty input string means no prompt gets an answer, and the return value is
        ' everything the load printed to the console.
        Dim out As String = Run("", Sub() Host.LoadPlugin(dll))
        Assert.Contains("Loading TORTERIO_FdoLink-Modules:", out)
        ' Three GetDirectoryName calls climb from the dll file up three folders, and a trailing
        ' separator is added; for C:\a\b\c\x.dll the expected setting is "C:\a\".
        Dim expected As String = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(dll))) & Path.DirectorySeparatorChar
        Assert.Equal(expected, TORTERIO.My.MySettings.Default.TORTERIOAcadAppsPath)
    End Sub

    <Fact>
    Public Sub Initialize_WithoutDocument_ShowsMessagesAndTerminates()
        Host.Open({})
        ' With no active document, Initialize must stop before it announces the modules.
        Application.DocumentManager.MdiActiveDocument = Nothing
        Dim out As String = Run("", Sub() Call New ObleTia.FdoLinkLoad.FdoLinkInitialize().Initialize())
        Assert.Contains("Could not initialize TORTERIO_FdoLink", out)
        Assert.DoesNotContain("Loading TORTERIO_FdoLink-Modules:", out)
        ' The host is reopened so later tests start with an active document again.
        Host.Open({})
    End Sub

    <Fact>
    Public Sub Messaging_OnlyErrorsAfterTheGivenIdCount()
        ' lastId marks where the message list stands, so only messages added after it are checked.
        Dim lastId As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Run("", Sub() TORTERIOTools.TORTERIOMessaging.MessageAdd("w", "test", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning))
        ' A warning added after lastId does not count as an error.
        Assert.False(TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(lastId))
        ' MessageAdd called without a type argument counts as an error.
        Run("", Sub() TORTERIOTools.TORTERIOMessaging.MessageAdd("e", "test"))
        Assert.True(TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(lastId))
        ' Passing the current last id excludes every earlier error, so the check is False again.
        Assert.False(TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)))
    End Sub
End Class
