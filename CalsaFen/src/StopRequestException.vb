''' <summary>
''' Raised to stop a designer operation that runs over several components; handlers pass it on
''' unchanged so that the whole operation ends.
''' </summary>
Friend Class StopRequestException
    Inherits ApplicationException
End Class
