''' <summary>
''' Declares a class with no members, state or behavior.
''' </summary>
Public Class DocumentXmlCleaner

End Class
