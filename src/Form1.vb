''' <summary>
''' Declares an empty form class named Form1 that has no members.
''' </summary>
Public Class Form1

End Class
