Namespace TORTERIOTools
    ''' <summary>
    ''' Meldungsprotokoll: sammelt Fehler und Hinweise mit fortlaufender ID und gibt sie auf der
    ''' Befehlszeile aus.
    ''' </summary>
    Public Class TORTERIOMessaging

        ''' <summary>
        ''' Meldungsarten als Bitmaske. Eine Meldung mit dem Bit FatalError gilt als Fehler; All
        ''' enthält jedes Bit.
        ''' </summary>
        <Flags>
        Public Enum MsgTypes
            Warning = 16
            FatalError = 32
            DevelopInfo = 128
            All = 255
        End Enum

        Private Class Message
            Public ID As Long
            Public Text As String
            Public Source As String
            Public Ex As Exception
            Public Type As MsgTypes
        End Class

        Private Shared ReadOnly pMessages As New List(Of Message)

        ''' <summary>
        ''' Nimmt eine Meldung ins Protokoll auf und schreibt sie auf die Befehlszeile.
        ''' </summary>
        Public Shared Sub MessageAdd(ByVal Msg As String, ByVal Source As String, Optional ByVal Ex As Exception = Nothing,
                                     Optional ByVal MsgType As MsgTypes = MsgTypes.All, Optional ByVal ShowDialog As Boolean = False,
                                     Optional ByVal Owner As Object = Nothing)
            Dim NewMsg As New Message With {.ID = pMessages.Count + 1, .Text = Msg, .Source = Source, .Ex = Ex, .Type = MsgType}
            pMessages.Add(NewMsg)
            Debug.Print(FormatMessage(NewMsg, True, True))
            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(FormatMessage(NewMsg, False, True), True, False, False)
        End Sub

        ''' <summary>
        ''' Wie MessageAdd, ohne Angabe der Quelle.
        ''' </summary>
        Public Shared Sub MessageAdd2(ByVal Msg As String, ByVal Ex As Exception, ByVal MsgType As MsgTypes,
                                      ByVal ShowDialog As Boolean, ByVal Owner As Object)
            MessageAdd(Msg, "", Ex, MsgType, ShowDialog, Owner)
        End Sub

        ''' <summary>
        ''' ID der letzten Meldung, die eine der Arten in MsgType hat; 0, wenn es keine gibt.
        ''' </summary>
        Public Shared Function MessagesLastID(ByVal MsgType As MsgTypes) As Long
            For i As Integer = pMessages.Count - 1 To 0 Step -1
                If (pMessages(i).Type And MsgType) <> 0 Then Return pMessages(i).ID
            Next
            Return 0
        End Function

        ''' <summary>
        ''' True, wenn nach der Meldung LastID ein Fehler aufgenommen wurde.
        ''' </summary>
        Public Shared Function MessagesErrOccured(ByVal LastID As Long) As Boolean
            Return pMessages.Any(Function(m) m.ID > LastID AndAlso (m.Type And MsgTypes.FatalError) <> 0)
        End Function

        ''' <summary>
        ''' Schreibt die Meldungen nach LastID, die eine der Arten in MsgType haben, auf die
        ''' Befehlszeile.
        ''' </summary>
        Public Shared Sub MessagesShow(ByVal LastID As Long, ByVal MsgType As MsgTypes, ByVal Owner As Object,
                                       ByVal ShowDialog As Boolean, ByVal ShowSource As Boolean, ByVal ShowException As Boolean)
            For Each m As Message In pMessages.Where(Function(x) x.ID > LastID AndAlso (x.Type And MsgType) <> 0)
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(FormatMessage(m, ShowSource, ShowException), True, False, False)
            Next
        End Sub

        Private Shared Function FormatMessage(ByVal m As Message, ByVal WithSource As Boolean, ByVal WithException As Boolean) As String
            Dim txt As String = m.Text
            If WithException AndAlso m.Ex IsNot Nothing Then txt &= ": " & m.Ex.Message
            If WithSource AndAlso m.Source <> "" Then txt &= " (" & m.Source & ")"
            Return txt
        End Function
    End Class
End Namespace
