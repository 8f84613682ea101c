' Declares the enumerations for slab design: concrete type and grades, span arrangement, sheet
' stiffening at supports, longitudinal shear method and load combination.
Namespace lorvaraEurocodeTypes.slab
    Public Class types

        ''' <summary>
        ''' No enum here has a none member except en_longShearMeth, so a default value is the first
        ''' member, such as NWC, C2025 or single_span.
        ''' </summary>
        Public Enum en_EC_concrete_type
            NWC
            LWC
        End Enum

        Public Enum en_EC_concrete_grades_NWC
            C2025
            C2530
            C3037
            C3545
            C4050
            C4555
        End Enum

        Public Enum en_EC_concrete_grades_LWC
            C2528
            C3033
            C3538
            C4044
            C4550
            C5055
        End Enum

        Public Enum en_EC_span_type
            single_span
            double_span
            multi_span
        End Enum


        Public Enum en_EC_metal_sheet_stiffening_at_support
            web_without_stiffening
            web_with_stiffening_at_support
        End Enum
        ''' <summary>
        ''' The only enum in this class with explicit numbers; none = 0 marks that no method was
        ''' chosen.
        ''' </summary>
        Public Enum en_longShearMeth
            none = 0
            mk = 1
            PartialInteraction = 2
        End Enum

        Public Enum en_load_combination
            EC_lc1
            EC_lc2
            sls_deflection_imposed_occupancy_partitions
            sls_deflection_imposed_additional_services_screeds_finishes
            sls_deflection_dynamic
            fire
        End Enum

    End Class
End Namespace
