' Registers an AutoCAD extension that, when loaded, connects through TORTERIOAcConn, stores an
' installation root derived from the executing assembly's location in the settings, and reports
' any errors raised during that startup. If errors occur, it shows them and disconnects again
' through the same path used on unload. The file also defines two commands. LoadShp hands off to
' AcadVersionSpecific. A test command locks the active document and reads shape geometries within
' a large fixed extent.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace ObleTia

    Public Class FdoLinkLoad

        Const AutoLoad = True

        Public Class FdoLinkInitialize
            Implements IExtensionApplication

            Public Sub Initialize() Implements IExtensionApplication.Initialize
                ' Snapshot of the last message ID, so the later checks and the display only
                ' consider messages added during this initialization.
                Dim LastID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

                If TORTERIOAcadConn.TORTERIOAcConn.AcConnect Then
                    'Diverse standard Properties einstellen
                    Dim tLocation As String = Reflection.Assembly.GetExecutingAssembly.Location
                    ' Strips the file name and then two folder levels: "C:\Apps\FdoLink\Bin\x.dll"
                    ' becomes "C:\Apps\FdoLink\Bin", then "C:\Apps\FdoLink", then "C:\Apps". The
                    ' path must contain at least three separators of this system, otherwise
                    ' LastIndexOf returns -1 and Left throws.
                    Dim tInstDir As String = Left(tLocation, tLocation.LastIndexOf(IO.Path.DirectorySeparatorChar))
                    tInstDir = Left(tInstDir, tInstDir.LastIndexOf(IO.Path.DirectorySeparatorChar))
                    tInstDir = Left(tInstDir, tInstDir.LastIndexOf(IO.Path.DirectorySeparatorChar))

                    ' Stored with a trailing separator so file names can be appended directly.
                    My.Settings.TORTERIOAcadAppsPath = tInstDir & IO.Path.DirectorySeparatorChar

                    ' The loading notice is sent only if the connect and path setup recorded no
                    ' new error.
                    If Not TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(LastID) Then
                        TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Loading TORTERIO_FdoLink-Modules:", True, False, True)
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Could not initialize TORTERIO_FdoLink", "TORTERIO.TORTERIO_FdoLink.FdoLinkLoad.FdoLinkInitialize.Initialize", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If

                ' Covers both branches: the failure message added on a refused connection, or
                ' errors logged while connecting or setting up. These are shown, and then the
                ' connection is torn down.
                If TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(LastID) Then
                    TORTERIOTools.TORTERIOMessaging.MessagesShow(LastID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
                    Terminate()
                End If
            End Sub

            ''' <summary>
            ''' Called by AutoCAD on unload and also directly from Initialize after a startup error,
            ''' so disconnecting must tolerate a connection that never fully came up.
            ''' </summary>
            Public Sub Terminate() Implements IExtensionApplication.Terminate
                myFinalize()
            End Sub

            Public Shared Sub myFinalize()
                ' Any error from AcDisConnect is swallowed, so shutdown continues regardless of
                ' the connection state.
                On Error Resume Next
                TORTERIOAcadConn.TORTERIOAcConn.AcDisConnect()
                On Error GoTo 0
            End Sub
        End Class

        Public Class FdoLinkCommands
            <CommandMethod("LoadShp")>
            Public Shared Sub LoadShp()
                ' All work is delegated to the implementation for the running AutoCAD version.
                AcadVersionSpecific.LoadShp()
            End Sub

            <CommandMethod("XXX_TestFdoLink_01")>
            Public Shared Sub XXX_TestFdoLink_01()
                ' Square of 10,000,000 units per side, centred on the origin at z = 0, used to
                ' bound the geometry query.
                Dim tExt3D As Extents3d = New Extents3d(New Point3d(-5000000.0, -5000000.0, 0), New Point3d(5000000.0, 5000000.0, 0))

                Dim tDocLock As DocumentLock = Nothing
                Dim xDebug As String = ""
                Try
                    Try
                        Debug.Print(xDebug)
                        ' The lock is held for the whole query. The outer Finally disposes it even
                        ' when the inner Catch has logged an exception, since that exception is
                        ' recorded as a message and not rethrown.
                        tDocLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
                        Dim acMap As Autodesk.Gis.Map.Platform.AcMapMap = getCurrentMapMap()
                        Debug.Print(xDebug)
                        Dim teste0 As Data.DataTable
                        teste0 = TORTERIOFdoConn.getShapeGeoms("FLWI_WIDMUNGEN_F.SHP", "WID_", False, True, "", True, GetType(Polyline2d), tExt3D)
                        Debug.Print(xDebug)

                    Catch ex As System.Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Laden der Shape-Geometrien", "TORTERIO.ObleTia.FdoLinkLoad.FdoLinkCommands.XXX_TestFdoLink_01", ex)
                    End Try
                Finally
                    If tDocLock IsNot Nothing Then
                        tDocLock.Dispose()
                        tDocLock = Nothing
                    End If
                End Try

            End Sub

            ''' <summary>
            ''' Thin wrapper that returns whatever AcMapMap.GetCurrentMap yields for the active
            ''' session.
            ''' </summary>
            Private Shared Function getCurrentMapMap() As Autodesk.Gis.Map.Platform.AcMapMap
                Dim rVal As Autodesk.Gis.Map.Platform.AcMapMap = Nothing

                rVal = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap
                Return rVal
            End Function
        End Class
    End Class

End Namespace
