''' <summary>
''' Reaches the open drawing's Civil document through the AutoCAD COM application.
''' </summary>
Public Class Civil3dConnect

    Public Function ConnectCivDoc() As Autodesk.AECC.Interop.UiLand.IAeccDocument
        Return Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.GetInterfaceObject("AeccXUiLand.AeccApplication.13.3").ActiveDocument
    End Function

End Class
