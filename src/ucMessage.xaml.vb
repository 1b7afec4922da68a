''' <summary>
''' Interaction logic for ucMessage.xaml
''' </summary>
Partial Public Class ucMessage

End Class
