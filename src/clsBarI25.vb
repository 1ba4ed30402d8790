''' <summary>
''' Declares no members, so instances carry no state or behavior.
''' </summary>
Public Class clsBarI25
End Class
