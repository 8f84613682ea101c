' Declares the enumerations that the beam routines take as arguments: steel strength tables,
' grades and standards, section shapes, building categories, classification parts and classes,
' buckling curves, critical moment formula types and load arrangements. They are nested in a class
' named types, so callers import lorvaraEurocodeTypes.beam.types to use the short names. Each enum
' here begins with none = 0, so a variable left at its default reads as none rather than as a real
' choice.
Namespace lorvaraEurocodeTypes.beam
    Public Class types

        Public Enum en_EC_SectionTypeForStrength
            none = 0
            hot_rolled_structural_steel = 1
            structural_hollow_sections = 2
        End Enum

        ''' <summary>
        ''' Members after none take consecutive values, so S235 = 1 and S275_H = 10; inserting a
        ''' member shifts the numbers of those after it.
        ''' </summary>
        Public Enum en_EC_steelGrades
            none = 0
            S235
            S275
            S355
            S450
            S275N_NL
            S355N_NL
            S275_M_ML
            S355_M_ML
            S235_H
            S275_H
        End Enum
        Public Enum en_EC_SectionShape
            none = 0
            IorH
            RHS
            SHS
            TopTEE
            BtmTEE
            SFB
        End Enum

        Public Enum en_EC_BuildingCategory
            none = 0
            CatA_Residential
            CatB_Office
            CatC_Congregation
            CatD_Shopping
            CatE_Storage
        End Enum

        Public Enum en_EC_Country
            none = 0
            UnitedKingdom
            France
        End Enum
        Public Enum en_ENStandard
            none = 0
            EN10025_2
            EN10025_3
            EN10025_4
            EN10210_1
            EN10219_1
        End Enum
        Public Enum en_EC_SectClassification_SectPartType
            none = 0
            Internal_compression_parts
            Outstand_Flanges
        End Enum
        Public Enum en_EC_SectClassification_Part
            none = 0
            Part_subject_to_bending
            Part_subject_to_compression
            Part_subject_to_bending_and_compression
            Part_subject_to_bending_and_compression_tip_in_compression
            Part_subject_to_bending_and_compression_tip_in_tension
        End Enum

        ''' <summary>
        ''' CLASS1 to CLASS4 are 1 to 4, so the numeric value equals the class number and 0 stands
        ''' for no class.
        ''' </summary>
        Public Enum en_EC_SectClassification_Class
            none = 0
            CLASS1
            CLASS2
            CLASS3
            CLASS4
        End Enum

        Public Enum en_EC_BucklingCurve
            none = 0
            Curve_A
            Curve_B
            Curve_C
            Curve_D
        End Enum

        Public Enum en_EC_Mcr_section_type
            none = 0
            general_formula
            closed_section
        End Enum

        ''' <summary>
        ''' Passed as LTB_coeff or load_type to the IMember buckling routines to select the load
        ''' arrangement.
        ''' </summary>
        Public Enum en_EC_LoadType
            none = 0
            PointLoadAtMidSpan
            TwoSymmetricalPointLoads
            UDL_only
            OnePointLoadSomewhere
            OnePatchLoadSomewhere
            morePatchLoadsSomewhere
            UDL_plus_PL

        End Enum


    End Class
End Namespace
