''' <summary>
''' The data side of the business validations; the screens only create it.
''' </summary>
Public Class clsDALBusnValidation
End Class
