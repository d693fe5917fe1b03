''' <summary>
''' An entry of a catalog group of the control name assistant (CatalogGroup.Items).
''' </summary>
Friend Class CatalogEntry
End Class
