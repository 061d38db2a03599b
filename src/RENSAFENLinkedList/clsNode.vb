''' <summary>
''' One link of a singly linked list: the item it carries and the next link (Nothing at the end).
''' </summary>
Public Class clsNode

    Private m_oDataItem As Object = Nothing
    Private m_oNextNode As clsNode = Nothing

    Public Property DataItem() As Object
        Get
            DataItem = m_oDataItem
        End Get
        Set(ByVal Value As Object)
            m_oDataItem = Value
        End Set
    End Property

    Public Property NextNode() As clsNode
        Get
            NextNode = m_oNextNode
        End Get
        Set(ByVal Value As clsNode)
            m_oNextNode = Value
        End Set
    End Property

End Class
