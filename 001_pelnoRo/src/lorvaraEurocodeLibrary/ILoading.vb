Imports pelnoRo.lorvaraEurocodeTypes.beam.types
Imports pelnoRo.lorvaraEurocodeTypes.common.types

Namespace lorvaraEurocodeLibrary
    ''' <summary>
    ''' Represents loading (from summing action to combining actions to calculating LMAX).
    ''' </summary>
    Public Interface ILoading
        ''' <summary>
        ''' Gets reduction factors for the given building category according to Eurocode 1991-0.
        ''' </summary>
        ''' <param name="BuildingCat">The building category.</param>
        ''' <param name="psi0"></param>
        ''' <param name="psi1"></param>
        ''' <param name="psi2"></param>
        ''' <remarks>Values from UK NA.</remarks>
        Sub getLoadCombinationFactors(ByVal BuildingCat As en_EC_BuildingCategory, ByRef psi0 As Double, ByRef psi1 As Double, ByRef psi2 As Double)
        ''' <summary>
        ''' Gets partial safety factors according to Eurocode 1990-0.
        ''' </summary>
        ''' <param name="NAD">The national annex document.</param>
        ''' <param name="gamma_G">Partial factor for permanent actions.</param>
        ''' <param name="gamma_Q">Partial factor for variable actions.</param>
        ''' <param name="gamma_M0">Partial factor for resistance of cross-sections in all material due to imperfections from production and erection.</param>
        ''' <param name="gamma_M1">Partial factor for resistance of members to instability.</param>
        ''' <param name="gamma_C">Partial factor for concrete.</param>
        ''' <param name="gamma_S">Partial factor for steel.</param>
        ''' <param name="gamma_VS">Partial factor for vibration serviceability.</param>
        Sub getPartialSafetyFactors(ByVal NAD As en_EC_NADs, ByRef gamma_G As Double, ByRef gamma_Q As Double, ByRef gamma_M0 As Double, ByRef gamma_M1 As Double, ByRef gamma_C As Double, ByRef gamma_S As Double, ByRef gamma_VS As Double)
    End Interface
End Namespace
