''' <summary>
''' Declares the application class without adding any members or behavior.
''' </summary>
Class Application

End Class
