' Holds the national annex enumeration and structures grouping the result values of slab shear
' checks (vertical, punching and longitudinal), which rslt_int gathers into one value.
Imports pelnoRo.lorvaraEurocodeSupportCalcs

Namespace lorvaraEurocodeTypes.common
    Public Class types
        ''' <summary>
        ''' Unlike the beam enums there is no none member, so GenericEC = 0 is the default of any
        ''' uninitialised en_EC_NADs.
        ''' </summary>
        Public Enum en_EC_NADs
            GenericEC
            NAD_UK
            NAD_Ireland
            NAD_Holland
        End Enum

        Structure rslt_PunchShear

            Public nu_Rdmax As Double
            Public ShearA_conc As Double
            Public nu_Rdc As Double
            Public ShearA_control As Double


        End Structure
        Structure rslt_LongShear
            Public P_pbRd As Double
        End Structure
        ''' <summary>
        ''' The _mesh fields repeat the same set of quantities as the plain fields, so the two sets
        ''' are stored side by side.
        ''' </summary>
        Structure rslt_VertShear
            Public nu_min As Double
            Public bw As Double
            Public C_Rdc As Double
            Public k As Double
            Public rho_l As Double
            Public dp_mm As Double
            Public V_Rdc As Double
            Public UseDutchVericalShearModel As Boolean
            Public nu_min_mesh As Double
            Public bw_mesh As Double
            Public C_Rdc_mesh As Double
            Public k_mesh As Double
            Public rho_l_mesh As Double
            Public dp_mm_mesh As Double
            Public V_Rdc_mesh As Double
            Public Vlu As Double
            Public a As Double
            Public VRd_p As Double
        End Structure

        ''' <summary>
        ''' A structure, so assigning an rslt_int copies its three nested result structures too, and
        ''' changes to the copy do not reach the original.
        ''' </summary>
        Public Structure rslt_int

            Public EC_NS_slab_Shear_resist_Cross_section As rslt_VertShear
            Public EC_NS_slab_Punch_shear As rslt_PunchShear
            Public EC_NS_slab_Longitudinal_shear As rslt_LongShear

        End Structure

    End Class
End Namespace
