''' <summary>
''' Declares the MassSoundcardChanger class with an empty body, adding no fields or methods here.
''' </summary>
Public Class MassSoundcardChanger
End Class
