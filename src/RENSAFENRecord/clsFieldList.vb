''' <summary>
''' The fields of a record (clsField items), kept in insertion order.
''' </summary>
Public Class clsFieldList

    Private m_oHead As clsNode = Nothing
    Private m_oTail As clsNode = Nothing

    Public ReadOnly Property Head() As clsNode
        Get
            Head = m_oHead
        End Get
    End Property

    Public Sub AddNode(ByVal oField As clsField)
        Dim oNode As New clsNode

        oNode.DataItem = oField
        If m_oHead Is Nothing Then
            m_oHead = oNode
        Else
            m_oTail.NextNode = oNode
        End If
        m_oTail = oNode
    End Sub

    ''' <summary>
    ''' The first field with this Tag, or Nothing.
    ''' </summary>
    Public Function FindNode(ByVal sTag As String) As clsField
        Dim oNode As clsNode = m_oHead
        Dim oField As clsField

        Do While Not oNode Is Nothing
            oField = oNode.DataItem
            If oField.Tag = sTag Then
                Return oField
            End If
            oNode = oNode.NextNode
        Loop
        Return Nothing
    End Function

End Class
