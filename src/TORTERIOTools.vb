Namespace TORTERIOTools
    Public Class TORTERIOMessaging
        ''' <summary>
        ''' Which messages a tool function passes on to the user.
        ''' </summary>
        Public Enum MsgTypes
            All
        End Enum
    End Class
End Namespace
