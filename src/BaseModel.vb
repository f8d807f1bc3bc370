''' <summary>
''' Common base of the models.
''' </summary>
Public Class BaseModel

End Class
