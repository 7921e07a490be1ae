''' <summary>
''' What the interop controls need to behave as ActiveX controls in a COM host: OLE colours, and
''' the Leave and Validating events that the host does not drive for a composite control.
''' </summary>
Friend Module ActiveXControlHelpers

    Public Function GetOleColorFromColor(ByVal color As Color) As Integer
        Return ColorTranslator.ToOle(color)
    End Function

    Public Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        Return ColorTranslator.FromOle(oleColor)
    End Function

    ''' <summary>
    ''' When the focus has left the control and all its children, its children are validated, as a
    ''' form would do when the focus moves on.
    ''' </summary>
    Public Sub HandleFocus(ByVal control As ContainerControl)
        If Not control.ContainsFocus Then control.ValidateChildren()
    End Sub

    ''' <summary>
    ''' Gives the control, its children and the children added later the handler for Leave, so
    ''' that leaving any of them runs the composite control's validation.
    ''' </summary>
    Public Sub WireUpHandlers(ByVal control As Control, ByVal validationHandler As EventHandler)
        AddHandler control.Leave, validationHandler
        AddHandler control.ControlAdded, Sub(sender As Object, e As ControlEventArgs) WireUpHandlers(e.Control, validationHandler)
        For Each child As Control In control.Controls
            WireUpHandlers(child, validationHandler)
        Next
    End Sub

End Module
