Public Class CollectGUID
    Private allVisited As SList

    Public Sub New()
        allVisited = New SList
    End Sub

    ''' <summary>
    ''' Returns True for a GUID already seen; otherwise records it and returns False. The lookup is
    ''' linear.
    ''' </summary>
    Public Function elementVisited(ByVal GUID As String) As Boolean
        If (allVisited.Contains(GUID)) Then
            Return True
        End If

        allVisited.AddLast(GUID)
        Return False
    End Function

    Private Class SList
        Inherits LinkedList(Of String) 'No more than this; new functions can be implemented to this LinkedList but they'll do me no good.
    End Class
End Class
