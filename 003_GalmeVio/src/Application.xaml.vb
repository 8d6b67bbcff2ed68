''' <summary>
''' Empty application class that adds no members or behavior.
''' </summary>
Class Application

End Class
