' Stand-in for the feed-message library: a working replacement with only the members that
' wcMostActiveByPeriod calls, written from its callers. A feed line is one message whose fields
' are separated by "|", the message type first.
Public Class Message
    ''' <summary>
    ''' Places of the "LE" fields the control reads by name. Ceiling, floor, board lot and IPO
    ''' price are read by place from the end of the message.
    ''' </summary>
    Public Enum SET_LE
        ID = 1
        Last = 2
        Prev = 3
        Change = 4
        TradeVolume = 5
    End Enum

    Private m_Fields As String() = New String() {}

    Public Sub DataInMsg(ByVal Text As String)
        Me.m_Fields = Text.Split("|"c)
    End Sub

    Public ReadOnly Property MsgType() As String
        Get
            Return Me.GetValue(0)
        End Get
    End Property

    ''' <summary>
    ''' Field Index of the message, or "" where the message has no such field.
    ''' </summary>
    Public Function GetValue(ByVal Index As Integer) As String
        If Index < 0 OrElse Index >= Me.m_Fields.Length Then
            Return ""
        End If

        Return Me.m_Fields(Index)
    End Function

    Public Function GetFieldCount() As Integer
        Return Me.m_Fields.Length
    End Function
End Class
