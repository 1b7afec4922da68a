''' <summary>
''' The WPF application class, with no members or handlers of its own.
''' </summary>
Class Application

End Class
