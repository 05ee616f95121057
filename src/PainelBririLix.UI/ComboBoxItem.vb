''' <summary>
''' Item genérico para ComboBoxes: separa o texto exibido do valor interno.
''' </summary>
Public Class ComboBoxItem
    Public Property DisplayText As String
    Public Property Value As Object

    Public Sub New(text As String, value As Object)
        Me.DisplayText = text
        Me.Value = value
    End Sub

    ''' <summary>
    ''' The combo box shows an item through ToString, so users see DisplayText while Value stays
    ''' internal.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DisplayText
    End Function
End Class
