''' <summary>
''' Implementers draw onto the Graphics object that the caller passes to Render.
''' </summary>
Public Interface IAdditionalRenderer
    Sub Render(ByVal g As Graphics)
End Interface
