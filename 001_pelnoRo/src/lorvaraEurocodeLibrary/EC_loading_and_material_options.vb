Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports pelnoRo.lorvaraEurocodeTypes.common.types
Imports pelnoRo.lorvaraEurocodeTypes.slab.types

Namespace lorvaraEurocodeLibrary
Public Class EC_loading_and_material_options

    ''' <summary>
    ''' Cube strength fcu (N/mm²) from fck by EN 1992-1-1 Table 3.1 (NWC) or Table 11.3.1 (LWC),
    ''' interpolated and clamped at the table ends, and the secant modulus Ecm = 22000(fcm/10)^0.3
    ''' (N/mm²), reduced for LWC by (rho/2200)² where rho, the dry density in kg/m³, is given. fck
    ''' is left unchanged; the NAD does not alter these values.
    ''' </summary>
    Public Sub getConcreteStrength(ByVal NAD As en_EC_NADs, ByVal concreteType As en_EC_concrete_type, ByVal rho As Double, _
                                   ByRef fck As Double, ByRef fcu As Double, ByRef Ecm As Double)
        Dim utils As New lorvara_cls_utils
        Ecm = 22000 * ((fck + 8) / 10) ^ 0.3
        If concreteType = en_EC_concrete_type.LWC Then
            If rho > 0 Then Ecm = Ecm * Math.Min(1, (rho / 2200) ^ 2)
            utils.SimpleInterpolation(fck, New Double() {12, 16, 20, 25, 30, 35, 40, 45, 50, 55, 60, 70, 80}, _
                                      New Double() {13, 18, 22, 28, 33, 38, 44, 50, 55, 60, 66, 77, 88}, fcu)
        Else
            utils.SimpleInterpolation(fck, New Double() {12, 16, 20, 25, 30, 35, 40, 45, 50, 55, 60, 70, 80, 90}, _
                                      New Double() {15, 20, 25, 30, 37, 45, 50, 55, 60, 67, 75, 85, 95, 105}, fcu)
        End If
    End Sub

End Class
End Namespace
