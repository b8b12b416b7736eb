' Small working replacement of the maker's TORTERIOTools library, which can't be had here: only the
' members that HMapVerkDB calls, written from its callers. Messages go to the console, which stands
' for HMap's command line.

Namespace TORTERIO.TORTERIOTools

    Public Module TORTERIOMessaging

        Public Enum MsgTypes
            Err
            All
        End Enum

        Public Sub MessageAdd(ByVal Text As String, ByVal Source As String, ByVal Ex As Exception, ByVal MsgType As MsgTypes)
            Console.WriteLine(MsgType.ToString & ": " & Text & If(Ex IsNot Nothing, " (" & Ex.Message & ")", ""))
        End Sub

        ''' <summary>
        ''' The last two arguments are taken as the callers pass them; this replacement has no use for them.
        ''' </summary>
        Public Sub MessageAdd2(ByVal Text As String, ByVal Ex As Exception, ByVal MsgType As MsgTypes,
                               Optional ByVal Flag As Boolean = False, Optional ByVal Context As Object = Nothing)
            MessageAdd(Text, "", Ex, MsgType)
        End Sub

    End Module

    Public Module TORTERIOString

        ''' <summary>
        ''' The Index-th part of Text split at Separator: 0 the first, -1 the last, "" where there is no such part.
        ''' </summary>
        Public Function TORTERIO_StringPart(ByVal Text As String, ByVal Index As Integer, ByVal Separator As String) As String
            Dim Parts() As String = Split(Text, Separator)
            If Index = -1 Then Index = Parts.GetUpperBound(0)
            If Index < 0 OrElse Index > Parts.GetUpperBound(0) Then Return ""
            Return Parts(Index)
        End Function

    End Module

End Namespace
