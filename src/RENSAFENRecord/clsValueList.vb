''' <summary>
''' The values of one field (clsValue items), kept in insertion order.
''' </summary>
Public Class clsValueList

    Private m_oHead As clsNode = Nothing
    Private m_oTail As clsNode = Nothing

    Public ReadOnly Property Head() As clsNode
        Get
            Head = m_oHead
        End Get
    End Property

    Public Sub AddNode(ByVal oValue As clsValue)
        Dim oNode As New clsNode

        oNode.DataItem = oValue
        If m_oHead Is Nothing Then
            m_oHead = oNode
        Else
            m_oTail.NextNode = oNode
        End If
        m_oTail = oNode
    End Sub

    ''' <summary>
    ''' The first value with this Code, or Nothing.
    ''' </summary>
    Public Function FindNode(ByVal sCode As String) As clsValue
        Dim oNode As clsNode = m_oHead
        Dim oValue As clsValue

        Do While Not oNode Is Nothing
            oValue = oNode.DataItem
            If oValue.Code = sCode Then
                Return oValue
            End If
            oNode = oNode.NextNode
        Loop
        Return Nothing
    End Function

End Class
